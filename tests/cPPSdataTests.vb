''' <summary>
''' The sizing logic as the window drives it: cPPSdata built from the data XML, then the values set
''' in the window's order (Type, Pressure, Diameter, Stroke, Mass).
''' </summary>
Public Class cPPSdataTests

    ' DSBF-A, the first DSBF variant, has the load factor 0.8. Its rows at 0° for 6 bar and 32 mm
    ' have C1 3.4133, C2 2 and C3 0; C4 is 1.02 at stroke 100, 1.04 at 200 and 1.1 at 500.
    Private Const C1 As Double = 3.4133
    Private Const C2 As Double = 2

    Private Shared Function LoadData(Optional ByVal firstDsbfName As String = "DSBF-A") As cPPSdata
        Return New cPPSdata(File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "vellabex-data.xml")).Replace("DSBF-A", firstDsbfName))
    End Function

    Private Shared Function WindowDefaults() As cPPSdata
        Dim data As cPPSdata = LoadData()
        data.Type = data.ArrDSBF(0)
        data.Pressure = 6
        data.Diameter = 32
        data.Stroke = 100
        data.Mass = 6
        Return data
    End Function

    Private Shared Function Speed(ByVal mass As Double, ByVal c4 As Double) As Double
        Return (C1 / (mass + C2)) ^ c4
    End Function

    <Fact>
    Public Sub DefaultsGiveTheRuntimeOfTheirRow()
        Dim data As cPPSdata = WindowDefaults()

        Assert.Equal(Math.PI * 32 ^ 2 * 6 * CSng(0.8) / 400, data.MaxMass, 10)
        ' 100 mm at about 0.42 m/s take about 238 ms, shown in tens.
        Assert.InRange(100 / Speed(6, 1.02), 235, 245)
        Assert.Equal("240 ms", data.MinRuntime)
    End Sub

    <Fact>
    Public Sub StrokeBetweenTabulatedStrokesIsInterpolated()
        Dim data As cPPSdata = WindowDefaults()
        data.Stroke = 300

        Dim pre As Double = 200 / Speed(6, 1.04)
        Dim post As Double = 500 / Speed(6, 1.1)
        ' The line from 200 mm to 500 mm gives about 749 ms at 300 mm, where the 200 mm row alone
        ' would give about 728 ms.
        Assert.InRange(pre + (300 - 200) * (post - pre) / (500 - 200), 745, 755)
        Assert.Equal("750 ms", data.MinRuntime)
    End Sub

    <Fact>
    Public Sub LoadsOutOfRangeGiveNoRuntime()
        Dim data As cPPSdata = WindowDefaults()

        data.Mass = data.MaxMass
        Assert.Equal(-1, data.Mass)
        Assert.Equal("-1", data.MinRuntime)

        data.Mass = 34
        Assert.True(Speed(34, 1.02) < 0.1)
        Assert.True(data.IsStickSlip)
        Assert.Equal("-1", data.MinRuntime)
    End Sub

    <Fact>
    Public Sub SwitchingTheTypeGivesItsDiametersAndStrokeRange()
        Dim data As cPPSdata = WindowDefaults()
        Assert.Equal({"32", "50"}, data.ArrDiameter)
        Assert.Equal("50...400", data.GetStrokeRange)

        data.Type = data.ArrDSNU(0)
        data.Diameter = 25
        Assert.Equal({"25", "32"}, data.ArrDiameter)
        Assert.Equal("50...300", data.GetStrokeRange)

        ' DSBF-B reaches 800 mm at 32 mm, which is cut to 500.
        data.Type = data.ArrDSBF(1)
        data.Diameter = 32
        Assert.Equal(500, data.MaxStroke)
        Assert.Equal("50...500", data.GetStrokeRange)

        ' A name with an umlaut reads back as it is written.
        Assert.Equal("DSBF-Ä", LoadData("DSBF-Ä").ArrDSBF(0))
    End Sub

    <Fact>
    Public Sub CatalogueLinkFillsTheVariantsQuery()
        Dim data As cPPSdata = WindowDefaults()
        Assert.Equal("http://xdki.catalogue.example/xdki/DKI3PortSearch.asp?qry=DSBF-A+32-100", data.GetDkiUrl("100", "32"))

        ' Without a stored stroke the text of the stroke box fills the query, and an empty box
        ' leaves the placeholder, which gives the general catalogue page.
        data.Stroke = -1
        Assert.Equal("http://xdki.catalogue.example/xdki/DKI3PortSearch.asp?qry=DSBF-A+32-120", data.GetDkiUrl("120", "32"))
        Assert.Equal("http://www.catalogue.example/catalogue/", data.GetDkiUrl("", "32"))

        ' Before a diameter is stored, the selected diameter fills the query.
        data = LoadData()
        data.Type = data.ArrDSBF(0)
        Assert.Equal("http://xdki.catalogue.example/xdki/DKI3PortSearch.asp?qry=DSBF-A+32-120", data.GetDkiUrl("120", "32"))
    End Sub

    <Fact>
    Public Sub UniqueEntriesSortNumbersAndKeepStringOrder()
        Dim dt As New DataTable
        dt.Columns.Add("Stroke", GetType(Int16))
        dt.Columns.Add("Name", GetType(String))
        dt.Columns.Add("Date", GetType(Date))
        dt.Columns.Add("Diameter", GetType(Integer))
        dt.Rows.Add(100, "b", Date.Today, 40)
        dt.Rows.Add(20, "a", Date.Today, 32)
        dt.Rows.Add(100, "b", Date.Today, 40)
        dt.Rows.Add(5, "c", Date.Today, 125)

        Assert.Equal({"5", "20", "100"}, cPPSdata.GetUniqueEntries(dt, "Stroke"))
        Assert.Equal({"32", "40", "125"}, cPPSdata.GetUniqueEntries(dt, "Diameter"))
        Assert.Equal({"b", "a", "c"}, cPPSdata.GetUniqueEntries(dt, "Name"))
        Assert.Equal({""}, cPPSdata.GetUniqueEntries(dt, "Date"))
    End Sub

    ''' <summary>
    ''' Data with one variant for each cylinder, which the constructor needs, and the given rows:
    ''' maximum strokes, or formula rows for cylinder 1 at 32 mm and 6 bar whose speed is C3.
    ''' </summary>
    Private Shared Function SmallData(ParamArray rows As XElement()) As cPPSdata
        Dim xml As XElement = <_dsVELLABEX_Data>
                                  <%= rows %>
                                  <%= From id In {1, 2, 3} Select <tbl_Variants><VariantID><%= id %></VariantID><CylinderID><%= id %></CylinderID><VariantName>V<%= id %></VariantName><SearchQuerry>Q</SearchQuerry><Load>1</Load></tbl_Variants> %>
                              </_dsVELLABEX_Data>
        Dim data As New cPPSdata(xml.ToString)
        data.Type = "V1"
        data.Pressure = 6
        data.Diameter = 32
        Return data
    End Function

    Private Shared Function Row(ByVal stroke As Int16, ByVal position As Int16, ByVal speed As Double) As XElement
        Return <tbl_formulas><CylinderID>1</CylinderID><Diameter>32</Diameter><Pressure>6</Pressure><Stroke><%= stroke %></Stroke><Position><%= position %></Position><C1>0</C1><C2>1</C2><C3><%= speed %></C3><C4>1</C4></tbl_formulas>
    End Function

    Private Shared Function RuntimeAt(ByVal data As cPPSdata, ByVal stroke As Int16, ByVal position As Int16) As String
        data.Position = position
        data.Stroke = stroke
        data.Mass = 1
        Return data.MinRuntime
    End Function

    <Fact>
    Public Sub RuntimeIsShownInBands()
        Dim data As cPPSdata = SmallData(Row(49, 0, 1), Row(74, 0, 1), Row(99, 0, 1), Row(234, 0, 1), Row(1234, 0, 1))

        Assert.Equal(" < 50 ms", RuntimeAt(data, 49, 0))
        Assert.Equal(" < 75 ms", RuntimeAt(data, 74, 0))
        Assert.Equal(" < 100 ms", RuntimeAt(data, 99, 0))
        Assert.Equal("230 ms", RuntimeAt(data, 234, 0))
        Assert.Equal(1.2 & " s", RuntimeAt(data, 1234, 0))
    End Sub

    <Fact>
    Public Sub RuntimeNeedsAStrokeOver10AndASpeedInsideItsBounds()
        Dim data As cPPSdata = SmallData(Row(10, 0, 1), Row(100, 0, 1), Row(100, 90, 1.5), Row(100, -90, 0.1))

        Assert.Equal("-1", RuntimeAt(data, 10, 0))
        Assert.Equal("100 ms", RuntimeAt(data, 100, 0))
        Assert.Equal("-1", RuntimeAt(data, 100, 90))
        Assert.Equal("-1", RuntimeAt(data, 100, -90))
        Assert.False(data.IsStickSlip)
    End Sub

    <Fact>
    Public Sub InterpolationKeepsNoCoefficientsOfAnEarlierRow()
        Dim maxStroke As XElement = <tbl_VariantsMaxStroke><VariantID>1</VariantID><DIAMETER_>32</DIAMETER_><MAXSTROKE_>200</MAXSTROKE_></tbl_VariantsMaxStroke>
        Dim data As cPPSdata = SmallData(maxStroke, Row(100, 90, 0.05), Row(100, 0, 1), Row(200, 0, 1))
        Assert.Equal("-1", RuntimeAt(data, 100, 90))
        Assert.True(data.IsStickSlip)

        ' 150 mm lies between the tabulated strokes, first at 90° with no neighbour above, then at 0°.
        data.Stroke = 150
        data.Position = 0
        Assert.Equal("150 ms", data.MinRuntime)
        Assert.False(data.IsStickSlip)
    End Sub

End Class
