' Shows the installed version and the available version from the application settings, with the
' title, labels and download address in German when UILanguage is 1 and in English otherwise.
' Clicking the download text or the folder text passes that text to Process.Start, and OK closes
' the window.
Imports System.IO
Public Class UpdateNote

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

    Private Sub txTDDownload_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles txTDDownload.MouseDown
        ' The text itself is started as a shell target, so it must stay the address set in the
        ' constructor.
        System.Diagnostics.Process.Start(txTDDownload.Text)
    End Sub

    Private Sub txTDFolder_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles txTDFolder.MouseDown
        System.Diagnostics.Process.Start(txTDFolder.Text)
    End Sub

    ''' <summary>
    ''' The folder text is the directory of the running executable, so clicking it opens that
    ''' directory.
    ''' </summary>
    Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' alle Initialisierungen nach dem InitializeComponent()-Aufruf hinzufügen.
        txTDFolder.Text = Path.GetDirectoryName(Process.GetCurrentProcess().MainModule.FileName)
        ' += appends the version to the text the label already has, unlike the plain assignments
        ' below.
        txActualVersion.Text += My.Settings.usedVersion
        txActualVersion2.Text = My.Settings.usedVersion
        txAvailableVersion2.Text = My.Settings.availableVersion

        ' Any value other than 1 selects English.
        If My.Settings.UILanguage = 1 Then
            Me.Title = "Neue Version"
            txActualVersion1.Text = "Aktuelle Version"
            txAvailableVersion1.Text = "Verfügbare Version"
            txTD2.Text = "Die aktuelle Version von dieser Seite herunterladen"
            txTD3.Text = "und die alte Version in diesem Ordner ersetzen."
            txTDDownload.Text = "http://support.example/de-de/download"
        Else
            Me.Title = "New Version"
            txActualVersion1.Text = "Actual version"
            txAvailableVersion1.Text = "Available version"
            txTD2.Text = "Download actual version form"
            txTD3.Text = "and replace the old Version in this folder"
            txTDDownload.Text = "http://support.example/en-gb/download"
        End If

    End Sub
End Class
