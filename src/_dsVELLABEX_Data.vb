''' <summary>
''' Typed DataSet of the three sizing tables that cPPSdata reads from the data XML and that the
''' table adapters fill from the database. The tables clone through their parameterless
''' constructors, so CopyToDataTable keeps the typed columns.
''' </summary>
Public Class _dsVELLABEX_Data
    Inherits DataSet

    ''' <summary>
    ''' Each property is set once in the constructor to the same object that is then added to
    ''' Tables, so rows put into the DataSet's table of that name are the rows read through the
    ''' property.
    ''' </summary>
    Public ReadOnly Property tbl_formulas As tbl_formulasDataTable
    Public ReadOnly Property tbl_Variants As tbl_VariantsDataTable
    Public ReadOnly Property tbl_VariantsMaxStroke As tbl_VariantsMaxStrokeDataTable

    Public Sub New()
        ' The name matches the root element of the data XML, and each table name below matches the
        ' element name that one row of that table has in that XML.
        DataSetName = "_dsVELLABEX_Data"
        tbl_formulas = New tbl_formulasDataTable
        tbl_Variants = New tbl_VariantsDataTable
        tbl_VariantsMaxStroke = New tbl_VariantsMaxStrokeDataTable
        ' Tables keeps the Add order, so Tables(0) is tbl_formulas, Tables(1) is tbl_Variants and
        ' Tables(2) is tbl_VariantsMaxStroke.
        Tables.Add(tbl_formulas)
        Tables.Add(tbl_Variants)
        Tables.Add(tbl_VariantsMaxStroke)
    End Sub

    Public Class tbl_formulasDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("tbl_formulas")
            ' Byte columns hold only 0 to 255, so a cylinder ID, diameter or pressure above 255
            ' cannot be stored; Stroke and Position are Int16, and Position also takes negative
            ' angles such as -90.
            Columns.Add("CylinderID", GetType(Byte))
            Columns.Add("Diameter", GetType(Byte))
            Columns.Add("Pressure", GetType(Byte))
            Columns.Add("Stroke", GetType(Int16))
            Columns.Add("Position", GetType(Int16))
            Columns.Add("C1", GetType(Double))
            Columns.Add("C2", GetType(Double))
            Columns.Add("C3", GetType(Double))
            Columns.Add("C4", GetType(Double))
        End Sub
    End Class

    Public Class tbl_VariantsDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("tbl_Variants")
            Columns.Add("VariantID", GetType(Int16))
            Columns.Add("CylinderID", GetType(Byte))
            Columns.Add("VariantName", GetType(String))
            Columns.Add("SearchQuerry", GetType(String))
            Columns.Add("Load", GetType(Single))
        End Sub

        ''' <summary>
        ''' Every row this table creates, including rows added by a load or a copy, is a
        ''' tbl_VariantsRow and can be cast to it to reach the typed getters; tbl_formulasDataTable
        ''' has no such override and gives plain DataRows.
        ''' </summary>
        Protected Overrides Function NewRowFromBuilder(builder As DataRowBuilder) As DataRow
            Return New tbl_VariantsRow(builder)
        End Function
    End Class

    Public Class tbl_VariantsMaxStrokeDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("tbl_VariantsMaxStroke")
            Columns.Add("VariantID", GetType(Int16))
            Columns.Add("DIAMETER_", GetType(Byte))
            Columns.Add("MAXSTROKE_", GetType(Int16))
        End Sub

        Protected Overrides Function NewRowFromBuilder(builder As DataRowBuilder) As DataRow
            Return New tbl_VariantsMaxStrokeRow(builder)
        End Function
    End Class

    Public Class tbl_VariantsRow
        Inherits DataRow

        Friend Sub New(builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        ''' <summary>
        ''' Each getter converts the stored Object to its property type through Visual Basic's
        ''' implicit conversion, so a DBNull value throws when the property is read rather than when
        ''' the row is loaded.
        ''' </summary>
        Public ReadOnly Property CylinderID As Byte
            Get
                Return Me("CylinderID")
            End Get
        End Property

        Public ReadOnly Property VariantID As Int16
            Get
                Return Me("VariantID")
            End Get
        End Property

        Public ReadOnly Property SearchQuerry As String
            Get
                Return Me("SearchQuerry")
            End Get
        End Property

        Public ReadOnly Property Load As Single
            Get
                Return Me("Load")
            End Get
        End Property
    End Class

    Public Class tbl_VariantsMaxStrokeRow
        Inherits DataRow

        Friend Sub New(builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        Public ReadOnly Property MAXSTROKE_ As Int16
            Get
                Return Me("MAXSTROKE_")
            End Get
        End Property
    End Class

End Class
