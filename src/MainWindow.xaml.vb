' Main window of a WPF tool that collects a type, mounting position, pressure, diameter, stroke
' and mass, and shows an estimated result for them. Each input handler writes its value into the
' single shared curData object, then calls the refresh routines that read it back: RefreshMass for
' the slider limit, SetStrokeRange for the stroke bounds, refreshBitmap for the preview image and
' refreshFeedbackDisplay for the result. A weekly update check reads a version number from a web
' endpoint and keeps its outcome in My.Settings, which RefreshUpdateDisplay turns into an icon, a
' text and a button mode. Labels switch between English and German according to
' My.Settings.UILanguage. Two helpers export the three database tables, one as DataSet XML and one
' as a set of JSON files.
Imports System.Net
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

Public Class MainWindow

    ''' <summary>
    ''' Built once from an embedded resource and shared by every handler; all derived values such as
    ''' MaxMass, MinStroke and MinRuntime are read back from it after an input is stored.
    ''' </summary>
    Private curData As New cPPSdata(My.Resources.vellabex_data)
    ''' <summary>
    ''' Stays Nothing unless the program was started with the "info" argument, so every use checks
    ''' for Nothing first.
    ''' </summary>
    Private debugLog As DebugLOG


    ''' <summary>
    ''' Fills the three tables through their table adapters and writes them as one DataSet XML to
    ''' "vellabex-data.XML" in the current directory.
    ''' </summary>
    Private Sub SaveMDBtoXML()
        Dim data As New _dsVELLABEX_Data
        Dim ad1 As New _dsVELLABEX_DataTableAdapters.tbl_formulasTableAdapter
        Dim ad2 As New _dsVELLABEX_DataTableAdapters.tbl_VariantsTableAdapter
        Dim ad3 As New _dsVELLABEX_DataTableAdapters.tbl_VariantsMaxStrokeTableAdapter
        ad1.Fill(data.tbl_formulas)
        ad2.Fill(data.tbl_Variants)
        ad3.Fill(data.tbl_VariantsMaxStroke)
        ' The path is relative, so the file lands in the process's current working directory; an
        ' existing file is overwritten.
        data.WriteXml("vellabex-data.XML")
    End Sub

    ''' <summary>
    ''' Fills the same three tables as SaveMDBtoXML, then writes each table as a JSON array of row
    ''' objects, built by string concatenation, to its own file.
    ''' </summary>
    Private Sub CreateJsonFiles()
        Dim data As New _dsVELLABEX_Data
        ' Fixed to False, so the output is compact; with True each row and each property would
        ' start on a new line with tab indentation.
        Dim pretty As Boolean = False
        Dim ad1 As New _dsVELLABEX_DataTableAdapters.tbl_formulasTableAdapter
        Dim ad2 As New _dsVELLABEX_DataTableAdapters.tbl_VariantsTableAdapter
        Dim ad3 As New _dsVELLABEX_DataTableAdapters.tbl_VariantsMaxStrokeTableAdapter
        ad1.Fill(data.tbl_formulas)
        ad2.Fill(data.tbl_Variants)
        ad3.Fill(data.tbl_VariantsMaxStroke)

        ' CreateDirectory does nothing if the folder already exists, so repeated exports are fine.
        IO.Directory.CreateDirectory("JSON")
        For Each tab As DataTable In data.Tables

            ' The array is opened before the row loop, so a table with no rows still produces a
            ' valid "[]".
            Dim content As String = "["

            For Each row As DataRow In tab.Rows
                If pretty Then content += vbCrLf & vbTab
                content += "{"
                For Each col As DataColumn In tab.Columns
                    If pretty Then content += vbCrLf & vbTab & vbTab
                    content += """" & col.ColumnName & """:"
                    If pretty Then content += " "
                    ' Strings are escaped for JSON. Non-string values have commas replaced by dots, so
                    ' a value printed as "1,5" under a German culture is written as 1.5; an empty one
                    ' is written as null.
                    If col.DataType.Name = "String" Then content += System.Web.HttpUtility.JavaScriptStringEncode(row(col).ToString, True) Else content += If(row.IsNull(col), "null", row(col).ToString.Replace(",", "."))
                    ' Commas are placed only between properties: a column is compared by reference
                    ' with the table's last column, and no comma follows that one.
                    If col IsNot tab.Columns(tab.Columns.Count - 1) Then content += ","
                Next
                If pretty Then content += vbCrLf & vbTab
                ' Same rule for rows: the last row closes with "}" and every earlier row with
                ' "},", so the array has no trailing comma.
                If row Is tab.Rows(tab.Rows.Count - 1) Then
                    content += "}"
                Else
                    content += "},"
                End If
            Next
            If pretty Then content += vbCrLf
            content += "]"
            ' The file is named after the table with "tbl_" removed, so tbl_Variants becomes
            ' JSON/Variants.json; existing files are overwritten.
            IO.File.WriteAllText("JSON/" + tab.TableName.Replace("tbl_", "") + ".json", content)
        Next
    End Sub

    'Setting Window
    Private Sub MainWindow_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Persists the settings changed during the session, such as the language, the note flag
        ' and the update state, so the next start can read them.
        My.Settings.Save()

        If debugLog IsNot Nothing Then
            ' Closes the optional log window together with the main window.
            If debugLog.IsVisible Then debugLog.Close()
        End If
    End Sub

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        'Debug.Log Öffnen
        For Each arg In Environment.GetCommandLineArgs()
            ' Any command-line argument equal to "info" opens the log window; only one window is
            ' created because the loop exits at the first match.
            If arg = "info" Then
                debugLog = New DebugLOG
                debugLog.Show()
                Exit For
            End If
        Next

        'Save us Version
        My.Settings.usedVersion = My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Build

        'Show us Version
        Title += " - v" & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor
        ' The build part is shown in the title only when it is non-zero, so 2.3.0 shows "v2.3" and
        ' 2.3.4 shows "v2.3.4"; the version label always shows all three parts.
        If My.Application.Info.Version.Build <> 0 Then Title += "." & My.Application.Info.Version.Build
        lbVersion.Text = "Version " & My.Settings.usedVersion

        'Hide Note
        If Not My.Settings.showNote Then gdNote.Visibility = Visibility.Collapsed

        'Set Window Sizes
        Height = 480
        Width = 360
        ' In WPF a Height of NaN means automatic sizing, so both info panels size themselves to
        ' their content.
        infoAbout.Height = Double.NaN
        infoGeneral.Height = Double.NaN

        'Updatecheck
        If My.Settings.lastCheck.Year <> Now.Year Or Now.DayOfYear - My.Settings.lastCheck.DayOfYear > 7 Then
            ' Runs when the stored last check is from another year or more than seven days
            ' earlier, e.g. last check on day 40 and today day 48 gives 8 > 7. CheckUpdate sets
            ' stateCheck, and the hint dialog opens only once, because NewVersionHint stays True
            ' afterwards.
            CheckUpdate()
            If My.Settings.stateCheck = "old" And Not My.Settings.NewVersionHint Then
                Dim updateNote As New UpdateNote()
                updateNote.Owner = Me
                updateNote.ShowDialog()
                My.Settings.NewVersionHint = True
            End If
            ' Any exception from this call is swallowed, so a failed check never stops the window
            ' from loading.
            Try
                cUpdate.CheckUpdate(My.Settings.usedVersion, "VELLABEX-Check", "PPSchk")
            Catch
            End Try
        Else
            cUpdate.NextStart("VELLABEX-Check", 1, "")
        End If

        'Autostart
        cUpdate.addBinPath("VELLABEX-Check")

        'Init Drops
        cbxDiameter.ItemsSource = curData.ArrDiameter
        cbxPressure.ItemsSource = curData.ArrPressure
        ' The stroke bounds depend on the data's current type and diameter, so the range is set
        ' after the diameter list is in place.
        SetStrokeRange()

        'Init SplitButton
        sbtnADN.ItemsSource = curData.ArrADN
        sbtnDSBF.ItemsSource = curData.ArrDSBF
        sbtnDSNU.ItemsSource = curData.ArrDSNU

        'Init DefaultValues
        sbtnDSBF.IsChecked = True
        ' Setting these selections and texts fires their change handlers, so curData receives the
        ' default pressure, diameter, stroke and mass. A SelectedItem that is not in the list
        ' leaves the ComboBox with no selection.
        cbxPressure.SelectedItem = "6"
        cbxDiameter.SelectedItem = "32"
        txtStroke.Text = "100"
        txtMass.Text = "6"

        'Init Display
        RefreshUpdateDisplay()
        ' Runs after the defaults are set, so the first result shown matches them.
        RefreshMass()
        refreshBitmap()
        refreshFeedbackDisplay()

    End Sub

    Private Sub rb_Position_Checked(sender As Object, e As RoutedEventArgs) Handles rb_n90.Checked, rb_0.Checked, rb_90.Checked
        ' Checked may fire while the XAML is still being loaded; the check keeps the handler from
        ' touching the data before it exists.
        If curData IsNot Nothing Then
            Select Case DirectCast(sender, RadioButton).Name
                Case "rb_0"
                    curData.Position = 0
                Case "rb_90"
                    curData.Position = 90
                Case "rb_n90"
                    curData.Position = -90
            End Select
        End If
        ' The preview image depends on the position, so it is reloaded before the result.
        refreshBitmap()

        refreshFeedbackDisplay()
    End Sub

    Private Sub txtMass_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtMass.TextChanged

        ' Both handlers are detached first. Setting sldMass.Value would otherwise fire
        ' sldMass_ValueChanged, which writes txtMass.Text and re-enters this method; restoring the
        ' text would re-enter it as well.
        RemoveHandler sldMass.ValueChanged, AddressOf sldMass_ValueChanged
        RemoveHandler txtMass.TextChanged, AddressOf txtMass_TextChanged

        If IsNumeric(txtMass.Text) Then
            ' Numeric text is stored in the data and moved to the slider.
            curData.Mass = txtMass.Text
            sldMass.Value = txtMass.Text
        ElseIf txtMass.Text = "" Then
            sldMass.Value = 0
            ' Empty text stores -1 as the mass and moves the slider to 0; refreshFeedbackDisplay
            ' then reports that values are missing.
            curData.Mass = -1
        Else
            ' Non-numeric input is undone by writing back the last stored mass, e.g. typing "6a"
            ' after "6" restores "6".
            txtMass.Text = curData.Mass
        End If
        AddHandler sldMass.ValueChanged, AddressOf sldMass_ValueChanged
        AddHandler txtMass.TextChanged, AddressOf txtMass_TextChanged
        refreshFeedbackDisplay()
    End Sub

    Private Sub txtMass_LostFocus(sender As Object, e As RoutedEventArgs) Handles txtMass.LostFocus
        If Not IsNumeric(txtMass.Text) Then
            Try
                ' When focus leaves with non-numeric text, the slider value becomes the text and
                ' the mass; if that fails, both fall back to 0.
                txtMass.Text = sldMass.Value
                curData.Mass = sldMass.Value
            Catch ex As Exception
                sldMass.Value = 0
                curData.Mass = 0
            End Try
        End If
        ' Caps the typed mass at the same limit RefreshMass gives the slider, e.g. MaxMass 12.36
        ' gives 12.31, rounded to one decimal as 12.3.
        If txtMass.Text > curData.MaxMass Then txtMass.Text = Math.Round(curData.MaxMass - 0.05, 1)
    End Sub

    Private Sub cbxDiameter_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cbxDiameter.SelectionChanged
        ' The previous diameter is saved before the new selection is stored, so it can be passed
        ' to FindAlternativ.
        Dim alt As Integer = curData.Diameter
        curData.Diameter = cbxDiameter.SelectedItem
        RefreshMass()
        ' The allowed stroke range depends on the diameter, so the bounds are reset after the
        ' diameter changes.
        SetStrokeRange()
        FindAlternativ("Stroke", alt)
        refreshFeedbackDisplay()
    End Sub

    Private Sub sldMass_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles sldMass.ValueChanged
        ' Moving the slider writes its value as text; txtMass_TextChanged then stores the mass and
        ' refreshes the result.
        txtMass.Text = sldMass.Value
    End Sub

    Private Sub cbxPressure_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cbxPressure.SelectionChanged
        ' The maximum mass depends on the pressure, so the slider limit is recalculated before the
        ' result.
        curData.Pressure = cbxPressure.SelectedItem
        RefreshMass()
        refreshFeedbackDisplay()
    End Sub

    'Product Info
    Private Sub lbGeneral_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles lbGeneral.MouseDown
        ' The clicked label's caption becomes the window's title text while the info panel is
        ' shown.
        txTitle.Text = lbGeneral.Content
        infoGeneral.Visibility = Visibility.Visible
        infoAbout.Visibility = Visibility.Collapsed
        ShowInfo()
    End Sub

    Private Sub lbAbout_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles lbAbout.MouseDown
        txTitle.Text = lbAbout.Content
        infoAbout.Visibility = Visibility.Visible
        infoGeneral.Visibility = Visibility.Collapsed
        ShowInfo()
    End Sub

    Private Sub btnHideNote_Click(sender As Object, e As RoutedEventArgs) Handles btnHideNote.Click
        gdNote.Visibility = Visibility.Collapsed
    End Sub

    'Language
    Private Sub lb_MouseEnter(sender As Object, e As MouseEventArgs) Handles lbEnglish.MouseEnter, lbDeutsch.MouseEnter, lbClose.MouseEnter, lbGeneral.MouseEnter, lbAbout.MouseEnter, lbClose2.MouseEnter
        Dim lb As Label = CType(sender, Label)
        ' Every hooked label turns blue on hover; MouseLeave decides whether it keeps that colour.
        lb.Foreground = New SolidColorBrush(System.Windows.Media.ColorConverter.ConvertFromString("#0091DC"))
    End Sub

    Private Sub lb_MouseLeave(sender As Object, e As MouseEventArgs) Handles lbEnglish.MouseLeave, lbDeutsch.MouseLeave, lbClose.MouseLeave, lbGeneral.MouseLeave, lbAbout.MouseLeave, lbClose2.MouseLeave
        Dim lb As Label = CType(sender, Label)
        ' On leave, the label of the active language (English for 0, German for 1) stays blue as
        ' the selection marker; every other label returns to grey.
        If (lb Is lbEnglish And My.Settings.UILanguage = 0) Or (lb Is lbDeutsch And My.Settings.UILanguage = 1) Then

        Else
            lb.Foreground = New SolidColorBrush(System.Windows.Media.ColorConverter.ConvertFromString("#999999"))
        End If
    End Sub

    Private Sub lbClose_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles lbClose.MouseDown, lbClose2.MouseDown
        ' Both back labels share this handler; HideInfo also resets the title text.
        HideInfo()
    End Sub

    Private Sub lbDeutsch_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles lbDeutsch.MouseDown
        ' 1 stands for German and 0 for English; ChangeUILanguage reads this setting to relabel
        ' everything.
        My.Settings.UILanguage = 1
        ChangeUILanguage()
    End Sub

    Private Sub lbEnglish_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles lbEnglish.MouseDown
        My.Settings.UILanguage = 0
        ChangeUILanguage()
    End Sub

    'Updatecheck
    Private Sub btnCheckUpdate_Click(sender As Object, e As RoutedEventArgs) Handles btnCheckUpdate.Click
        ' RefreshUpdateDisplay sets the Tag: "Note" when a newer version is known, in which case
        ' the click opens the hint dialog, and "Check" otherwise, in which case the click runs a
        ' new check.
        If btnCheckUpdate.Tag = "Note" Then
            Dim updateNote As New UpdateNote()
            updateNote.Owner = Me
            updateNote.ShowDialog()
        Else
            CheckUpdate()
        End If
    End Sub

    'Aktualisierung des Bildes
    Private Sub refreshBitmap()
        ' The image control may not exist yet when Checked events fire during loading.
        If imPreview Is Nothing Then Exit Sub
        Dim BMI As New BitmapImage()
        BMI.BeginInit()
        ' The image is chosen by position first (90, -90, otherwise 0) and then by the checked
        ' type button, giving one of nine packed resource images.
        If rb_90.IsChecked Then
            If sbtnADN.IsChecked Then
                BMI.UriSource = New Uri("/VELLABEX-Check;component/Images/adn_90.png", UriKind.Relative)
            ElseIf sbtnDSNU.IsChecked Then
                BMI.UriSource = New Uri("/VELLABEX-Check;component/Images/dsnu_90.png", UriKind.Relative)
            ElseIf sbtnDSBF.IsChecked Then
                BMI.UriSource = New Uri("/VELLABEX-Check;component/Images/dsbf_90.png", UriKind.Relative)
            End If
        ElseIf rb_n90.IsChecked Then
            If sbtnADN.IsChecked Then
                BMI.UriSource = New Uri("/VELLABEX-Check;component/Images/adn_n90.png", UriKind.Relative)
            ElseIf sbtnDSNU.IsChecked Then
                BMI.UriSource = New Uri("/VELLABEX-Check;component/Images/dsnu_n90.png", UriKind.Relative)
            ElseIf sbtnDSBF.IsChecked Then
                BMI.UriSource = New Uri("/VELLABEX-Check;component/Images/dsbf_n90.png", UriKind.Relative)
            End If
        Else
            If sbtnADN.IsChecked Then
                BMI.UriSource = New Uri("/VELLABEX-Check;component/Images/adn_0.png", UriKind.Relative)
            ElseIf sbtnDSNU.IsChecked Then
                BMI.UriSource = New Uri("/VELLABEX-Check;component/Images/dsnu_0.png", UriKind.Relative)
            ElseIf sbtnDSBF.IsChecked Then
                BMI.UriSource = New Uri("/VELLABEX-Check;component/Images/dsbf_0.png", UriKind.Relative)
            End If
        End If
        BMI.EndInit()
        imPreview.Source = BMI
    End Sub

    'Aktuallisierung der Ergebnis-Ausgabe
    Private Sub refreshFeedbackDisplay()
        ' Returns early while the window is still loading and the result controls do not exist
        ' yet.
        If imFeedback Is Nothing Then Exit Sub
        Dim BMI As New BitmapImage()
        BMI.BeginInit()
        txMinRuntime.Text = ""
        txFeedback.Foreground = New SolidColorBrush(Colors.Black)
        txMinRuntime.Foreground = New SolidColorBrush(Colors.Black)
        ' An empty stroke or mass takes priority over the stored data, because empty fields leave
        ' placeholder values there.
        If txtStroke.Text = "" Or txtMass.Text = "" Then
            BMI.UriSource = New Uri("/VELLABEX-Check;component/Images/unknown_px24.png", UriKind.Relative)
            If My.Settings.UILanguage = 1 Then
                txFeedback.Text = "Werte fehlen."
            Else
                txFeedback.Text = "Values are missing."
            End If
        Else
            ' These two MinRuntime values mean the inputs are outside the estimate's range; the
            ' icon is removed, the text turns red and a stick-slip case is named as well.
            If curData.MinRuntime = "-1" Or curData.MinRuntime = "n. def." Then
                BMI = Nothing
                txFeedback.Foreground = New SolidColorBrush(Colors.Red)
                If My.Settings.UILanguage = 1 Then
                    txFeedback.Text = "Mit Simulation im Katalog prüfen."
                Else
                    txFeedback.Text = "Check via simulation in our catalogue."
                End If
                If curData.IsStickSlip Then
                    txMinRuntime.Foreground = New SolidColorBrush(Colors.Red)
                    txMinRuntime.Text = "Stick-Slip."
                End If
            Else
                BMI.UriSource = New Uri("/VELLABEX-Check;component/Images/ok_px24.png", UriKind.Relative)
                If My.Settings.UILanguage = 1 Then
                    txFeedback.Text = "VELLABEX funktioniert."
                Else
                    txFeedback.Text = "VELLABEX works."
                End If
                ' In the valid case the runtime text from the data is shown as it is.
                txMinRuntime.Text = curData.MinRuntime
            End If
        End If
        ' EndInit runs only when the image was kept; in the out-of-range case the unfinished image
        ' was dropped and the control gets Nothing.
        If BMI IsNot Nothing Then BMI.EndInit()
        imFeedback.Source = BMI
        ' Every refresh of the result also refreshes the log text, so the log window follows every
        ' input change.
        RefreshLOG()
    End Sub

    Private Sub RefreshLOG()
        If debugLog IsNot Nothing Then
            ' The dump from ShowValues is written only while the log window is visible.
            If debugLog.IsVisible Then debugLog.txtDebug.Text = curData.ShowValues()
        End If
    End Sub

    'Aktualisierung der maximalen Masse
    Private Sub RefreshMass()
        If sldMass IsNot Nothing Then
            ' Subtracting 0.05 before rounding to one decimal keeps the slider maximum below
            ' MaxMass, e.g. 12.36 gives 12.31 and then 12.3; txtMass.maxValue uses the same limit.
            sldMass.Maximum = Math.Round(curData.MaxMass - 0.05, 1)
            txtMass.maxValue = sldMass.Maximum
        End If
    End Sub

    'Anzeige der Produktinformationen
    Private Sub ShowInfo()
        ' Hidden keeps the language labels' layout space, while the main panel is collapsed and
        ' the info grid takes its place.
        spLanguages.Visibility = Visibility.Hidden
        spMain.Visibility = Visibility.Collapsed
        gdInfo.Visibility = Visibility.Visible
        lbClose.Visibility = Visibility.Visible
        lbClose2.Visibility = Visibility.Visible
    End Sub

    Private Sub HideInfo()
        spLanguages.Visibility = Visibility.Visible
        spMain.Visibility = Visibility.Visible
        gdInfo.Visibility = Visibility.Collapsed
        lbClose.Visibility = Visibility.Collapsed
        lbClose2.Visibility = Visibility.Collapsed
        ' Resets the title that lbGeneral_MouseDown or lbAbout_MouseDown replaced.
        txTitle.Text = "VELLABEX-Check"
    End Sub

    'Ändern der Beschriftungen zwischen Englisch und Deutsch
    Private Sub ChangeUILanguage()

        ' 1 selects German; any other value falls through to English.
        If My.Settings.UILanguage = 1 Then
            txType.Text = "Typ"
            txPosition.Text = "Einbaulage"
            txPressure.Text = "Druck"
            txDiameter.Text = "Durchmesser"
            txStroke.Text = "Hub"
            txMass.Text = "Masse"
            txRuntime.Text = "Laufzeit"
            txResult.Text = "Ergebnis"
            lbClose.Content = "<- Zurück"
            lbClose2.Content = "<- Zurück"
            lbGeneral.Content = "Rahmenbedingungen"
            lbGeneral.Content = "?"
            lbAbout.Content = "Über"
            txIG1.Text = "Mit VELLABEX Check schätzen sie ab, mit welcher Laufzeit der von ihnen gewünschte Zylinder mit VELLABEX ausfährt."
            txIG2.Text = "Geben Sie folgende Werte ein:"
            txIG3.Text = "• Zylindertyp"
            txIG4.Text = "• Einbaulage"
            txIG5.Text = "• Druck (bar)"
            txIG6.Text = "• Durchmesser (mm)"
            txIG7.Text = "• Hub (mm)"
            txIG8.Text = "• Masse (kg)"
            txIG9.Text = "Folgende Ergebnisse können angezeigt werden:"
            txIG10.Text = "VELLABEX funktioniert."
            txIG11.Text = "Der Zylinder wird bei der gewünschten Applikation mit VELLABEX in der angegebenen Zeit funktionieren"
            txIG12.Text = "Werte fehlen."
            txIG13.Text = "Bitte überprüfen sie ihre Eingabe, es fehlen Werte."
            txIG14.Text = "Mit Simulation im Katalog prüfen."
            txIG15.Text = "Sie befinden sich außerhalb des Abschätzungsbereich von VELLABEX-Check. Bitte überprüfen sie ihre gewünschte Konfiguration mit den Zallevia Engineering Tools. Klicken sie dazu auf den Button Katalog – ihre Eingaben werden automatisch übernommen. Unter Sonstiges - Engineering - Simulation starten können sie ihre Konfiguration überprüfen."
            txIG16.Text = "Bitte beachten sie,"
            txIG17.Text = "dass die Ergebnisse von VELLABEX-Check auf folgenden Annahmen basieren:"
            txIG18.Text = "• Vertikale oder horizontale Linearbewegung"
            txIG19.Text = "• Ausfahrende Bewegung"
            txIG20.Text = "• Kolbengeschwindigkeit reguliert durch Abluft-Drosselung"
            txIG21.Text = "• verwendete Drosselrückschlagventile: GRLA"
            txIG22.Text = "• verwendete Ventile: CPE (5/2) und MFH-5-1/2"
            txIG23.Text = "Schaltplan:"
            txNo1.Text = "Das Ergebnis ersetzt keine Simulation und ist eine Abschätzung mit bestimmten Voraussetzungen."
            txNo2.Text = "Weitere Informationen sind unter ""?"" zu finden."
            chkNo.Content = "Diesen Hinweis nicht mehr anzeigen."
            btnCatalogue.Content = "Katalog"
            btnSupportPortal.Content = "Mehr Infos"
            ' Marks the active language in blue and the other in grey, the same rule lb_MouseLeave
            ' keeps.
            lbEnglish.Foreground = New SolidColorBrush(System.Windows.Media.ColorConverter.ConvertFromString("#999999"))
            lbDeutsch.Foreground = New SolidColorBrush(System.Windows.Media.ColorConverter.ConvertFromString("#0091DC"))
        Else
            txType.Text = "Type"
            txPosition.Text = "Orientation"
            txPressure.Text = "Pressure"
            txDiameter.Text = "Diameter"
            txStroke.Text = "Stroke"
            txMass.Text = "Load"
            txRuntime.Text = "Runtime"
            txResult.Text = "Result"
            lbClose.Content = "<- Back"
            lbClose2.Content = "<- Back"
            lbGeneral.Content = "General Requirement"
            lbGeneral.Content = "?"
            lbAbout.Content = "About"
            txIG1.Text = "VELLABEX-Check is a tool to check the runtime of your required cylinder with VELLABEX cushioning."
            txIG2.Text = "Please enter the following values:"
            txIG3.Text = "• Type of the cylinder"
            txIG4.Text = "• Orientation"
            txIG5.Text = "• Pressure (bar)"
            txIG6.Text = "• Diameter (mm)"
            txIG7.Text = "• Stroke (mm)"
            txIG8.Text = "• Load (kg)"
            txIG9.Text = "The following results can be displayed:"
            txIG10.Text = "VELLABEX works."
            txIG11.Text = "The cylinder works with VELLABEX cushioning in your application in the displayed time."
            txIG12.Text = "Values are missing."
            txIG13.Text = "Please check your entry, values are missing."
            txIG14.Text = "Check via simulation in our catalogue."
            txIG15.Text = "You are out of the estimation range of VELLABEX-Check. Please check your configuration with Zallevia Engineering Tools (GSED). Please click the Button catalogue – your values are automatically in the catalogue. Please start the GSED-Simulation via More - Engineering - start simulation"
            txIG16.Text = "Please note,"
            txIG17.Text = "the results of VELLABEX-Check are based on the following assumptions:"
            txIG18.Text = "• vertical or horizontal linear motion"

            txIG19.Text = "• outbound moving"
            txIG20.Text = "• piston speed adjusted by exhaust air flow control"
            txIG21.Text = "• used flow control valves: GRLA"
            txIG22.Text = "• used valves: CPE (5/2) and MFH-5-1/2"
            txIG23.Text = "Circuit:"
            txNo1.Text = "The solution is a appraisement with specific conditions and doesn’t replace a simulation."
            txNo2.Text = "To get more information read ""?"""
            chkNo.Content = "Don’t show this note again."
            btnCatalogue.Content = "Catalogue"
            btnSupportPortal.Content = "More Info"
            lbDeutsch.Foreground = New SolidColorBrush(System.Windows.Media.ColorConverter.ConvertFromString("#999999"))
            lbEnglish.Foreground = New SolidColorBrush(System.Windows.Media.ColorConverter.ConvertFromString("#0091DC"))
        End If

        ' The update status and the result write their own language-dependent texts, so both are
        ' rebuilt after a switch.
        RefreshUpdateDisplay()
        refreshFeedbackDisplay()
    End Sub

    'Update Kontrolle
    Private Sub CheckUpdate()
        ' The request runs on the UI thread, so the window blocks for up to the timeout; the wait
        ' cursor and the disabled button show this and stop repeat clicks.
        Me.Cursor = Cursors.Wait
        btnCheckUpdate.IsEnabled = False
        imSwStatus.Source = Nothing
        txSwStatus.Text = ""
        Try
            Dim myRequest As WebRequest = WebRequest.Create("http://www.zallevia.example/swd/YOUR-APP-ID/version/")
            ' Timeout is in milliseconds, so an unanswered request fails after two seconds and
            ' lands in the Catch.
            myRequest.Timeout = 2000

            Dim getResponse As WebResponse = myRequest.GetResponse()
            Dim strContent As String = New StreamReader(getResponse.GetResponseStream()).ReadToEnd()
            getResponse.Close()
            ' Keeps the text between the tags; 11 is the length of "<versionId>", so
            ' "<versionId>1.2.3</versionId>" yields "1.2.3".
            strContent = strContent.Substring(strContent.IndexOf("<versionId>") + 11)
            strContent = strContent.Remove(strContent.IndexOf("</versionId>"))

            My.Settings.availableVersion = strContent

            ' The versions are compared part by part as numbers, so 1.10.0 is newer than 1.9.0. A
            ' version that does not parse throws, and the Catch sets the state to "unknown".
            If New Version(My.Settings.availableVersion) <= New Version(My.Settings.usedVersion) Then
                My.Settings.stateCheck = "actual"
            Else
                My.Settings.stateCheck = "old"
            End If
            ' The date is stored only on success, so a failed check keeps the old date and is
            ' tried again at the next start.
            My.Settings.lastCheck = Now.Date
        Catch ex As Exception
            ' Any failure, whether network, parsing or version format, clears the known version
            ' and shows the failed state.
            My.Settings.stateCheck = "unknown"
            My.Settings.availableVersion = ""
        End Try
        ' The button and the cursor are restored after the display update, on both the success and
        ' the failure path.
        RefreshUpdateDisplay()
        btnCheckUpdate.IsEnabled = True
        Me.Cursor = Cursors.Arrow
    End Sub

    ''' <summary>
    ''' Maps stateCheck ("unknown", "old" or "actual") to an icon, a status text in the current
    ''' language, and the caption and Tag of the update button.
    ''' </summary>
    Private Sub RefreshUpdateDisplay()
        imSwStatus.Source = Nothing
        Dim BMI As New BitmapImage()
        BMI.BeginInit()
        ' Only these three states are handled; CheckUpdate is the only code here that sets them.
        Select Case (My.Settings.stateCheck)
            Case "unknown"
                BMI.UriSource = New Uri("/VELLABEX-Check;component/Images/unknown_px24.png", UriKind.Relative)

                If My.Settings.UILanguage = 1 Then
                    txSwStatus.Text = "Die Überprüfung ist fehlgeschlagen."
                    btnCheckUpdate.Content = "Auf Updates prüfen."
                    btnCheckUpdate.Tag = "Check"
                Else
                    txSwStatus.Text = "The checking failed."
                    btnCheckUpdate.Content = "Check for Update"
                    btnCheckUpdate.Tag = "Check"
                End If
            Case "old"
                BMI.UriSource = New Uri("/VELLABEX-Check;component/Images/false_px24.png", UriKind.Relative)

                If My.Settings.UILanguage = 1 Then
                    txSwStatus.Text = "Eine neuere Version von VELLABEX-Check ist verfügbar (" & My.Settings.availableVersion & ")."
                    btnCheckUpdate.Content = "Was jetzt?"
                    btnCheckUpdate.Tag = "Note"
                Else
                    txSwStatus.Text = "A newer Version of VELLABEX-Check is available (" & My.Settings.availableVersion & ")."
                    btnCheckUpdate.Content = "And now?"
                    btnCheckUpdate.Tag = "Note"
                End If
            Case "actual"
                BMI.UriSource = New Uri("/VELLABEX-Check;component/Images/ok_px24.png", UriKind.Relative)

                If My.Settings.UILanguage = 1 Then
                    txSwStatus.Text = "VELLABEX-Check ist aktuell (" & My.Settings.usedVersion & ")."
                    btnCheckUpdate.Content = "Auf Updates prüfen."
                    btnCheckUpdate.Tag = "Check"
                Else
                    txSwStatus.Text = "VELLABEX-Check is up to date (" & My.Settings.usedVersion & ")."
                    btnCheckUpdate.Content = "Check for Update"
                    btnCheckUpdate.Tag = "Check"
                End If
        End Select
        BMI.EndInit()
        imSwStatus.Source = BMI
    End Sub

    'Anpassung des Masswertes, bei Änderungen im Hub Textfeld (txtStroke)
    Private Sub txtStroke_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtStroke.TextChanged
        ' AndAlso ensures both range comparisons only run on numeric text, where the string
        ' converts. Text that is non-numeric or outside MinStroke..MaxStroke stores -1 as the
        ' stroke.
        If IsNumeric(txtStroke.Text) AndAlso txtStroke.Text <= curData.MaxStroke AndAlso txtStroke.Text >= curData.MinStroke Then
            curData.Stroke = txtStroke.Text
        Else
            curData.Stroke = -1
        End If

        ' The maximum mass depends on the stroke stored above, so the slider limit is recalculated
        ' before the result.
        RefreshMass()
        refreshFeedbackDisplay()
    End Sub

    'Behandlung der Button
    Private Sub sbtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles sbtnADN.Click, sbtnDSNU.Click, sbtnDSBF.Click
        If curData IsNot Nothing Then
            Dim sb As SplitButton = DirectCast(sender, SplitButton)
            ' The clicked button is always checked, and the blocks below clear the other two, so
            ' the three buttons act as one exclusive group.
            sb.IsChecked = True
            If sbtnDSNU.IsChecked = True And sbtnDSNU Is sender Then
                sbtnADN.IsChecked = False
                sbtnDSBF.IsChecked = False
            End If
            If sbtnADN.IsChecked = True And sbtnADN Is sender Then
                sbtnDSNU.IsChecked = False
                sbtnDSBF.IsChecked = False
            End If
            If sbtnDSBF.IsChecked = True And sbtnDSBF Is sender Then
                sbtnADN.IsChecked = False
                sbtnDSNU.IsChecked = False
            End If
            ' The type is taken from the clicked button's ShowContent, which feeds the diameter
            ' list and the stroke range.
            curData.Type = sb.ShowContent
            If cbxDiameter IsNot Nothing And txtStroke IsNot Nothing Then
                ' The previous values are saved before the diameter list is replaced; a new list
                ' that lacks the old selection leaves the ComboBox with no selection for
                ' FindAlternativ.
                Dim altD As Integer = curData.Diameter
                Dim altS As Integer = curData.Diameter
                ' The diameter choices depend on the type, so the list is rebuilt from the data.
                cbxDiameter.ItemsSource = curData.ArrDiameter
                SetStrokeRange()
                FindAlternativ("Diameter", altD)
                FindAlternativ("Stroke", altS)
            End If
            RefreshMass()
            refreshBitmap()
            refreshFeedbackDisplay()
        End If
    End Sub


    Private Sub SetStrokeRange()
        ' The placeholder shows the range text from the data, and the text box bounds take the
        ' same limits that txtStroke_TextChanged checks.
        txtStroke.PlaceholderText = curData.GetStrokeRange
        txtStroke.minValue = curData.MinStroke
        txtStroke.maxValue = curData.MaxStroke
    End Sub

    ''' <summary>
    ''' For "Diameter" it acts only when no item is selected and the list is not empty: if the
    ''' largest entry is below the old value it picks the last one, otherwise the first. With old 63
    ''' and items 12..50 it picks 50; with old 10 it picks 12.
    ''' </summary>
    Private Sub FindAlternativ(na As String, oldValue As Integer)
        Select Case na
            Case "Diameter"
                With cbxDiameter
                    If .SelectedItem Is Nothing And .Items.Count <> 0 Then
                        If .Items(.Items.Count - 1) < oldValue Then .SelectedIndex = .Items.Count - 1 Else .SelectedIndex = 0
                    End If
                End With
            Case "Stroke"
        End Select
    End Sub

    Private Sub btnCatalogue_Click(sender As Object, e As RoutedEventArgs) Handles btnCatalogue.Click
        ' The URL is built from the current stroke text and diameter and opened with the system's
        ' default handler.
        Process.Start(curData.GetDkiUrl(txtStroke.Text, cbxDiameter.SelectedItem))
    End Sub

    Private Sub btnSupportPortal_Click(sender As Object, e As RoutedEventArgs) Handles btnSupportPortal.Click
        If My.Settings.UILanguage = 1 Then
            ' The support page opened depends on the interface language.
            Process.Start("http://de.zallevia.example/vellabex")
        Else
            Process.Start("http://www.zallevia.example/vellabex")
        End If
    End Sub

    Private Sub Window_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized
        ' Initialized fires before Loaded, so the saved language is applied to every label before
        ' the window is first shown.
        ChangeUILanguage()
    End Sub

    Private Sub chkNo_Checked(sender As Object, e As RoutedEventArgs) Handles chkNo.Checked
        ' In the Checked event IsChecked is True, so showNote becomes False; it is saved when the
        ' window closes and collapses the note at the next start.
        My.Settings.showNote = Not chkNo.IsChecked

    End Sub

End Class
