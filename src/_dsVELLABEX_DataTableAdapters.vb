Imports System.Data.OleDb

''' <summary>
''' Table adapters of _dsVELLABEX_Data: each Fill reads its whole table over OleDb from the
''' database that My.Settings.vellabex_dataConnectionString names.
''' </summary>
Namespace _dsVELLABEX_DataTableAdapters

    Public Class tbl_formulasTableAdapter
        ''' <summary>
        ''' Returns the number of rows that Fill added; the table has no primary key, so filling a
        ''' table that already holds rows appends them again instead of merging them.
        ''' </summary>
        Public Function Fill(ByVal dataTable As _dsVELLABEX_Data.tbl_formulasDataTable) As Integer
            Return TableAdapterFill.Fill(dataTable, "SELECT * FROM tbl_formulas")
        End Function
    End Class

    Public Class tbl_VariantsTableAdapter
        Public Function Fill(ByVal dataTable As _dsVELLABEX_Data.tbl_VariantsDataTable) As Integer
            Return TableAdapterFill.Fill(dataTable, "SELECT * FROM tbl_Variants")
        End Function
    End Class

    Public Class tbl_VariantsMaxStrokeTableAdapter
        Public Function Fill(ByVal dataTable As _dsVELLABEX_Data.tbl_VariantsMaxStrokeDataTable) As Integer
            Return TableAdapterFill.Fill(dataTable, "SELECT * FROM tbl_VariantsMaxStroke")
        End Function
    End Class

    Friend Module TableAdapterFill
        ''' <summary>
        ''' The adapter opens and closes its own connection within Fill, and Using disposes it once
        ''' the count is returned; the result columns map by name onto the table's predefined
        ''' columns.
        ''' </summary>
        Friend Function Fill(ByVal dataTable As DataTable, ByVal selectCommand As String) As Integer
            Using adapter As New OleDbDataAdapter(selectCommand, My.Settings.vellabex_dataConnectionString)
                Return adapter.Fill(dataTable)
            End Using
        End Function
    End Module

End Namespace
