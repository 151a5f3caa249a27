' Holds one cylinder selection over data tables loaded from an XML string. The selection is type,
' diameter, pressure, stroke, position and mass, and every setter recomputes the derived maximum
' mass, minimum runtime and stroke limits. The constructor fills the formula, variant and
' max-stroke tables and builds the first choice lists. Setting Type picks the variant row, narrows
' the diameter list and recomputes the stroke limits; setting Diameter recomputes only the stroke
' limits. Every setter ends in RefreshCurrentValues, which filters the formula view and either
' takes coefficients from one matching row or interpolates the runtime. Type should be set before
' Diameter, because the stroke refreshes filter by the stored type and variant IDs.
Imports System.IO
Imports System.Web.HttpUtility
Imports PrivaLor._dsVELLABEX_Data
Public Class cPPSdata

    Private m_Position As Int16
    Private m_TypeID As Byte
    Private m_Load As Single
    Private m_TypeName As String
    Private m_Diameter As Byte
    Private m_Pressure As Byte
    ''' <summary>
    ''' -1 means no stroke chosen: GetFilterText leaves Stroke out of the filter, and GetDkiUrl
    ''' falls back to the UI string.
    ''' </summary>
    Private m_Stroke As Short = -1
    ''' <summary>
    ''' -1 means no mass is set; both runtime calculations then return -1.
    ''' </summary>
    Private m_Mass As Double = -1

    ''' <summary>
    ''' Choice lists of distinct values as strings, filled by GetUniqueEntries; numeric lists are
    ''' sorted ascending, which RefreshStrokeArr relies on to find the minimum stroke.
    ''' </summary>
    Private m_ArrDiameter, m_ArrPressure, m_ArrStroke, m_ArrADN, m_ArrDSBF, m_ArrDSNU As String()

    Private dtFormulas As tbl_formulasDataTable
    Private dtVariants As tbl_VariantsDataTable
    Private dtVariantsMaxStroke As tbl_VariantsMaxStrokeDataTable

    ''' <summary>
    ''' Default view of dtFormulas whose RowFilter is rewritten by RefreshCurrentValues and
    ''' InterpolateRuntime, so dtFilteredFormulas reflects whichever of the two ran last.
    ''' </summary>
    Private dvFormulas As DataView
    Private m_FormulasCount As Integer


    'Attention: units are mm,...
    Private m_MaxMass As Double = -1
    ''' <summary>
    ''' -1 means no runtime could be computed; MinRuntime then returns the text "-1".
    ''' </summary>
    Private m_MinRuntime As Double = -1
    ''' <summary>
    ''' Taken from the chosen variant row; RefreshMaxStroke looks up the maximum stroke by this ID
    ''' together with the diameter.
    ''' </summary>
    Private m_VariantID As Int16 = -1
    ''' <summary>
    ''' -1 when no max-stroke row matches the variant and diameter; otherwise capped at 500 by
    ''' RefreshMaxStroke.
    ''' </summary>
    Private m_MaxStroke As Integer = -1
    Private m_MinStroke As Integer = -1

    ''' <summary>
    ''' Template from the variant row whose [STROKE] and [DIAMETER] placeholders GetDkiUrl fills in.
    ''' </summary>
    Private m_SearchQuerry As String = ""

    'only for refreshcurrentValues (inside only, so we won't accidentely throw exceptions)
    Private C1, C2, C3, C4 As Double

#Region "Constructor"

    Public Sub New(ByVal XMLstr As String)
        Dim ds As New _dsVELLABEX_Data

        ' The XML text is turned into UTF-8 bytes so that ReadXml can read it from a stream into
        ' the typed dataset.
        Dim bytes As Byte() = System.Text.Encoding.UTF8.GetBytes(XMLstr)
        Dim MemStream As MemoryStream = New MemoryStream(bytes)
        ds.ReadXml(MemStream)

        dtFormulas = ds.tbl_formulas
        dtVariants = ds.tbl_Variants
        dtVariantsMaxStroke = ds.tbl_VariantsMaxStroke

        dvFormulas = dtFormulas.DefaultView

        'create the variable items in the datatables
        m_ArrDiameter = GetUniqueEntries(dtFormulas, "Diameter")
        ' These first lists span all cylinder types; the Type and Diameter setters later replace
        ' the diameter and stroke lists with filtered ones.
        m_ArrPressure = GetUniqueEntries(dtFormulas, "Pressure")
        m_ArrStroke = GetUniqueEntries(dtFormulas, "Stroke")

        ' CopyToDataTable throws when a Select returns no rows, so the XML must contain variants
        ' with each of the CylinderIDs 1, 2 and 3.
        m_ArrADN = GetUniqueEntries(dtVariants.Select("CylinderID = 1").CopyToDataTable, "VariantName")
        m_ArrDSBF = GetUniqueEntries(dtVariants.Select("CylinderID = 2").CopyToDataTable, "VariantName")
        m_ArrDSNU = GetUniqueEntries(dtVariants.Select("CylinderID = 3").CopyToDataTable, "VariantName")

        MemStream.Close()
        MemStream = Nothing
    End Sub

#End Region


#Region "properties"


    Public Property Position As Int16
        Get
            Return m_Position
        End Get
        Set(ByVal value As Int16)
            m_Position = value
            RefreshCurrentValues()
        End Set
    End Property


    Public Property Type As String
        Get
            Return m_TypeName
        End Get
        Set(ByVal value As String)
            m_TypeName = value

            Try
                Dim [variant] As tbl_VariantsRow
                ' Single quotes are doubled so the name stays a valid string literal in the
                ' expression; if no variant matches, indexing (0) throws and the catch keeps the
                ' previous type ID, variant ID, search query and load.
                [variant] = dtVariants.Select("VariantName = '" & Replace(value, "'", "''") & "'")(0)
                m_TypeID = [variant].CylinderID
                m_VariantID = [variant].VariantID
                m_SearchQuerry = [variant].SearchQuerry
                m_Load = [variant].Load
            Catch
            End Try

            ' CopyToDataTable throws here if no formula row has the chosen cylinder type, and that
            ' exception leaves the setter.
            m_ArrDiameter = GetUniqueEntries(dtFormulas.Select("CylinderID = " & m_TypeID).CopyToDataTable, "Diameter")
            ' Order matters: RefreshStrokeArr filters strokes by the m_MaxStroke computed here.
            RefreshMaxStroke()
            RefreshStrokeArr()

            RefreshCurrentValues()
        End Set
    End Property

    'greift auf formulas zu.
    Public Property Diameter As Byte
        Get
            Return m_Diameter
        End Get
        Set(ByVal value As Byte)
            m_Diameter = value
            ' The maximum stroke depends on both variant and diameter, so both stroke limits are
            ' recomputed before the current values.
            RefreshMaxStroke()
            RefreshStrokeArr()
            RefreshCurrentValues()
        End Set
    End Property

    Public Property Pressure As Byte
        Get
            Return m_Pressure
        End Get
        Set(ByVal value As Byte)
            m_Pressure = value
            RefreshCurrentValues()
        End Set
    End Property

    Public Property Stroke As Int16
        Get
            Return m_Stroke
        End Get
        Set(ByVal value As Short)
            m_Stroke = value
            RefreshCurrentValues()
        End Set
    End Property

    Public Property Mass As Double
        Get
            Return m_Mass
        End Get
        Set(ByVal value As Double)
            ' A mass at or above the maximum is stored as -1; with MaxMass 18.85, a value of 20
            ' clears the mass. m_MaxMass starts at -1, so every positive mass is rejected until a
            ' refresh has computed it.
            If value < m_MaxMass Then
                m_Mass = value
            Else
                m_Mass = -1
            End If
            RefreshCurrentValues()
        End Set
    End Property

    Public ReadOnly Property IsStickSlip As Boolean
        Get
            ' Uses the same expression that CalculateRuntime treats as speed, with the
            ' coefficients set by RefreshCurrentValues; a result below 0.1 counts as stick-slip.
            Return (C1 / (m_Mass + C2) + C3) ^ C4 < 0.1
        End Get
    End Property

    Public ReadOnly Property ArrDiameter As String()
        Get
            Return m_ArrDiameter
        End Get
    End Property

    Public ReadOnly Property ArrPressure As String()
        Get
            Return m_ArrPressure
        End Get
    End Property
    Public ReadOnly Property ArrStroke As String()
        Get
            Return m_ArrStroke
        End Get
    End Property

    'Return all Names of cylinder variants
    Public ReadOnly Property ArrADN As String()
        Get
            Return m_ArrADN
        End Get
    End Property

    'Return all Names of cylinder variants
    Public ReadOnly Property ArrDSBF As String()
        Get
            Return m_ArrDSBF
        End Get
    End Property

    'Return all Names of cylinder variants
    Public ReadOnly Property ArrDSNU As String()
        Get
            Return m_ArrDSNU
        End Get
    End Property

    Public ReadOnly Property dtFilteredFormulas As DataTable
        Get
            ' ToTable builds a new table from the rows that pass the view's current filter.
            Return dvFormulas.ToTable
        End Get
    End Property

    Public ReadOnly Property FormulasCount As Integer
        Get
            Return m_FormulasCount
        End Get
    End Property

    Public Property MaxMass As Double
        Get
            Return m_MaxMass
        End Get
        Private Set(ByVal value As Double)
            m_MaxMass = value
        End Set
    End Property

    Public ReadOnly Property MinRuntime As String
        Get
            ' Examples: 1234 gives "1.2 s"; 234 gives Round(23.4)*10 = "230 ms"; 60 falls into the
            ' band " < 75 ms". Values below 100 are reported only as coarse bands.
            If Not m_MinRuntime = -1 And IsNumeric(m_MinRuntime) Then
                Dim time As String = m_MinRuntime

                If m_MinRuntime >= 1000 Then
                    time = Math.Round(m_MinRuntime / 1000, 1) & " s"
                ElseIf m_MinRuntime >= 100 Then
                    time = Math.Round(m_MinRuntime / 10, 0) * 10 & " ms"
                Else
                    Select Case m_MinRuntime
                        Case Is < 50
                            time = " < 50 ms"
                        Case Is < 75
                            time = " < 75 ms"
                        Case Is < 100
                            time = " < 100 ms"
                    End Select
                End If

                Return time
            Else
                Return "-1"
            End If

        End Get
    End Property

    Public ReadOnly Property MaxStroke As Integer
        Get
            Return m_MaxStroke
        End Get
    End Property
    Public ReadOnly Property MinStroke As Integer
        Get
            Return m_MinStroke
        End Get
    End Property
#End Region

    Public Function GetStrokeRange() As String
        ' Empty when no maximum stroke is known; a minimum of 10 and a maximum of 320 give
        ' "10...320".
        If m_MaxStroke = -1 Then
            Return ""
        ElseIf m_MaxStroke > 500 Then
            Return m_MinStroke & "...500"
        Else
            Return m_MinStroke & "..." & m_MaxStroke
        End If
    End Function
#Region "refresh"

    ''' <summary>
    ''' With exactly one matching row, the coefficients come straight from it. A stroke inside the
    ''' range but not tabulated gets a runtime interpolated from the neighbouring tabulated strokes
    ''' and no coefficients. Anything else clears the runtime and the coefficients.
    ''' </summary>
    Private Sub RefreshCurrentValues()
        ' The filter combines the current type, diameter, stroke, pressure and position.
        dvFormulas.RowFilter = GetFilterText()
        m_FormulasCount = dvFormulas.Count

        If dvFormulas.Count = 1 Then
            C1 = dvFormulas.Item(0).Item("C1")
            C2 = dvFormulas.Item(0).Item("C2")
            C3 = dvFormulas.Item(0).Item("C3")
            C4 = dvFormulas.Item(0).Item("C4")
            m_MaxMass = CalculateMaxMass()
            m_MinRuntime = CalculateRuntime()
        ElseIf Stroke >= m_MinStroke And Stroke <= m_MaxStroke And Not m_ArrStroke.Contains(Stroke) Then
            m_MaxMass = CalculateMaxMass()
            InterpolateRuntime()
            C1 = Nothing
            C2 = Nothing
            C3 = Nothing
            C4 = Nothing
        Else
            ' m_MaxMass keeps its previous value in this branch.
            m_MinRuntime = -1
            C1 = Nothing
            C2 = Nothing
            C3 = Nothing
            C4 = Nothing
        End If
    End Sub

    Private Sub RefreshMaxStroke()
        Try
            Dim dr As tbl_VariantsMaxStrokeRow
            ' Indexing throws when no row matches, and the catch then sets -1, which
            ' GetStrokeRange reports as an empty range.
            dr = dtVariantsMaxStroke.Select("VariantID = " & m_VariantID & " AND DIAMETER_ = " & m_Diameter)(0)

            m_MaxStroke = dr.MAXSTROKE_

            ' A tabulated maximum of 800 becomes 500, so strokes up to 500 are offered.
            If m_MaxStroke > 500 Then
                m_MaxStroke = 500
            End If
        Catch ex As Exception
            m_MaxStroke = -1
        End Try
    End Sub

    Private Sub RefreshStrokeArr()
        Try
            ' Only strokes up to the capped maximum are listed; with m_MaxStroke at -1 no row
            ' passes, CopyToDataTable throws, and the catch keeps the previous list and minimum.
            m_ArrStroke = GetUniqueEntries(dtFormulas.Select("CylinderID = " & m_TypeID & " AND DIAMETER = " & m_Diameter & " And STROKE <= " & m_MaxStroke).CopyToDataTable, "Stroke")

            If m_ArrStroke.Length > 0 Then
                ' GetUniqueEntries sorts numeric columns ascending, so the first entry is the
                ' smallest stroke.
                m_MinStroke = m_ArrStroke(0)
            Else
                m_MinStroke = -1
            End If
        Catch
        End Try
    End Sub
#End Region
#Region "Private functions"

    ''' <summary>
    ''' Each set field adds an AND clause, and a leading " AND" is stripped if the type clause is
    ''' absent. For example, type 1, diameter 20, pressure 6, position 0 and no stroke give
    ''' "CylinderId = 1 AND Diameter = 20 AND Pressure = 6 AND Position = 0".
    ''' </summary>
    Private Function GetFilterText() As String
        Dim Filter As String = ""

        If m_TypeID <> -1 Then
            Filter = Filter & "CylinderId = " & m_TypeID
        End If

        If m_Diameter <> -1 Then
            Filter = Filter & " AND Diameter = " & m_Diameter
        End If
        If m_Stroke <> -1 Then
            Filter = Filter & " AND Stroke = " & m_Stroke
        End If
        If m_Pressure <> -1 Then
            Filter = Filter & " AND Pressure = " & m_Pressure
        End If
        If m_Position <> -1 Then
            Filter = Filter & " AND Position = " & m_Position
        End If
        If Filter.Substring(0, 4) = " AND" Then
            Filter = Filter.Remove(0, 4).Trim
        End If
        Return Filter
    End Function

    Private Function CalculateMaxMass() As Double
        ' Example: diameter 20, pressure 6 and load 1 give π·400·6·1/400 ≈ 18.85.
        Return Math.PI * m_Diameter ^ 2 * m_Pressure * m_Load / 400
    End Function

    ''' <summary>
    ''' Overload used by InterpolateRuntime that reads the coefficients and stroke from a given
    ''' formula row instead of C1..C4. It has no upper speed limit or minimum stroke, and returns -1
    ''' when no mass is set or the speed is 0.1 or less. Stroke 100 at speed 0.5 gives 100/500·1000
    ''' = 200.
    ''' </summary>
    Private Function CalculateRuntime(ByVal drv As DataRowView) As Double
        If Mass <> -1 Then
            Dim speed As Double = CDbl(drv("C1") / (m_Mass + drv("C2")) + drv("C3")) ^ CDbl(drv("C4"))

            If speed > 0.1 Then
                speed = drv("Stroke") / (1000 * speed)
                Return Math.Round(speed * 1000, 2)
            Else
                Return -1
            End If
        Else
            Return -1
        End If
    End Function

    Private Function CalculateRuntime() As Double
        ' Needs a stroke above 10 and a set mass, and speeds outside 0.1..1.5 give -1. Stroke 200
        ' at speed 0.8 gives 200/800 = 0.25, times 1000 = 250.
        If Stroke > 10 And Not Mass = -1 Then
            Dim speed As Double = (C1 / (m_Mass + C2) + C3) ^ C4

            If speed > 0.1 And speed < 1.5 Then
                speed = Stroke / (1000 * speed)
                Return Math.Round(speed * 1000, 2)
            Else
                Return -1
            End If
        Else
            Return -1
        End If
    End Function

    Public Function GetDkiUrl(Optional ByVal strokeUI As String = "", Optional ByVal diameterUI As String = "") As String
        ' Stored stroke and diameter take priority over the UI strings; a diameter of 0 is none
        ' stored. A placeholder left unreplaced, or any exception, gives the general catalogue page
        ' instead of a search link.
        Try
            Dim querry As String = m_SearchQuerry

            If m_Stroke <> -1 Then
                querry = querry.Replace("[STROKE]", m_Stroke)
            ElseIf Not strokeUI = "" Then
                querry = querry.Replace("[STROKE]", strokeUI)
            End If

            If m_Diameter <> 0 Then
                querry = querry.Replace("[DIAMETER]", m_Diameter)
            ElseIf Not diameterUI = "" Then
                querry = querry.Replace("[DIAMETER]", diameterUI)
            End If

            If querry.Contains("[") Then
                Return "http://www.catalogue.example/catalogue/"
            Else
                ' The whole query is URL-encoded so it travels as the single value of the qry
                ' parameter.
                querry = System.Web.HttpUtility.UrlEncode(querry)
                Return "http://xdki.catalogue.example/xdki/DKI3PortSearch.asp?qry=" & querry
            End If

        Catch ex As Exception
            Return "http://www.catalogue.example/catalogue/"
        End Try
    End Function

    Private Sub InterpolateRuntime()
        ' The stroke is cleared only while the filter is built, which leaves the stroke clause out
        ' so every tabulated stroke for the other settings is listed; it is restored right after.
        Dim stroke_buf As Integer = m_Stroke
        m_Stroke = -1
        dvFormulas.RowFilter = GetFilterText()
        m_Stroke = stroke_buf

        Dim preRuntime As Double
        Dim preStroke As Integer
        Dim postRuntime As Double
        Dim postStroke As Integer

        Dim i As Integer
        ' The first row with a larger stroke is the upper neighbour and the row before it is the
        ' lower one; this relies on the view's row order being ascending by stroke.
        For i = 0 To dvFormulas.Count - 1
            If dvFormulas.Item(i).Item("Stroke") > stroke_buf Then
                postRuntime = CalculateRuntime(dvFormulas.Item(i))
                postStroke = dvFormulas.Item(i).Item("Stroke")
                If i > 0 Then
                    Try
                        preRuntime = CalculateRuntime(dvFormulas.Item(i - 1))
                        preStroke = dvFormulas.Item(i - 1).Item("Stroke")
                    Catch
                    End Try
                End If
                Exit For
            End If
        Next

        ' A neighbour that was never found stays 0, and a failed calculation gives -1; either case
        ' leaves the runtime at -1.
        If Not preRuntime = -1 And Not postRuntime = -1 And Not preRuntime = 0 And Not postRuntime = 0 Then
            ' Linear interpolation: strokes 100 and 200 with runtimes 200 and 300 give 200 +
            ' 50·(100/100) = 250 for a stroke of 150.
            m_MinRuntime = preRuntime + (stroke_buf - preStroke) * ((postRuntime - preRuntime) / (postStroke - preStroke))
        Else
            m_MinRuntime = -1
        End If

    End Sub
#End Region
    Public Shared Function GetUniqueEntries(ByVal dt As DataTable, ByVal cName As String) As String()

        ' Numeric columns are deduplicated and sorted as numbers before conversion to strings, so
        ' "8" comes before "12". String columns keep first-seen order, and any other column type
        ' gives a one-element array holding an empty string.
        Select Case dt.Columns(cName).DataType.Name
            Case "String"
                Return (From row As DataRow In dt Select row.Field(Of String)(cName)).Distinct.ToArray
            Case "Int32"
                Dim values As IEnumerable(Of Integer) = (From row As DataRow In dt Select row.Field(Of Integer)(cName)).Distinct
                Dim valuesList As New List(Of Integer)
                valuesList.AddRange(values.ToArray)
                valuesList.Sort()
                Return valuesList.ConvertAll(Function(x) x.ToString).ToArray()
            Case "Int16"
                Dim values As IEnumerable(Of Int16) = (From row As DataRow In dt Select row.Field(Of Int16)(cName)).Distinct
                Dim valuesList As New List(Of Int16)
                valuesList.AddRange(values.ToArray)
                valuesList.Sort()
                Return valuesList.ConvertAll(Function(x) x.ToString).ToArray()
            Case "Byte"
                Dim values As IEnumerable(Of Byte) = (From row As DataRow In dt Select row.Field(Of Byte)(cName)).Distinct
                Dim valuesList As New List(Of Byte)
                valuesList.AddRange(values.ToArray)
                valuesList.Sort()
                Return valuesList.ConvertAll(Function(x) x.ToString).ToArray()
            Case "Double"
                Dim values As IEnumerable(Of Double) = (From row As DataRow In dt Select row.Field(Of Double)(cName)).Distinct
                Dim valuesList As New List(Of Double)
                valuesList.AddRange(values.ToArray)
                valuesList.Sort()
                Return valuesList.ConvertAll(Function(x) x.ToString).ToArray()
            Case Else
                Return {""}
        End Select
    End Function

    Public Function ShowValues() As String
        ' Produces a multi-line text dump of the inputs, derived values and coefficients; the
        ' speed line uses the same expression as IsStickSlip.
        Return vbTab & m_TypeName & vbTab & m_Position.ToString & "; " & m_Pressure.ToString & "; " & m_Diameter & "; " & m_Stroke & "; " & m_Mass & vbNewLine & _
            "MaxMass:" & vbTab & m_MaxMass & vbNewLine & _
            "Runtime:" & vbTab & vbTab & m_MinRuntime & vbNewLine & _
            "average speed:" & vbTab & (C1 / (m_Mass + C2) + C3) ^ C4 & vbNewLine & _
            "datarow(s):" & vbTab & m_FormulasCount & vbNewLine & _
            "MaxStroke:" & vbTab & m_MaxStroke & vbNewLine & _
            "MinStroke:" & vbTab & m_MinStroke & vbNewLine & _
            "C1:" & vbTab & vbTab & C1 & vbNewLine & _
            "C2:" & vbTab & vbTab & C2 & vbNewLine & _
            "C3:" & vbTab & vbTab & C3 & vbNewLine & _
            "C4:" & vbTab & vbTab & C4
    End Function

End Class
