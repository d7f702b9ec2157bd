' Stand-in for System.Data.OleDb.OleDbDataAdapter.Fill(DataTable, Object), which under Mono throws
' NotImplementedException. clsDataBase names it as OleDb.OleDbDataAdapter, which finds this global
' OleDb namespace; it reads the rows of the ADODB stand-in's Recordset.
Imports System.Data

Namespace OleDb

    Public Class OleDbDataAdapter
        ' Adds the recordset's columns that the table lacks, then its rows; the recordset stays open.
        Public Function Fill(ByVal dataTable As DataTable, ByVal ADODBRecordSet As Object) As Integer
            Dim rs As ADODB.Recordset = CType(ADODBRecordSet, ADODB.Recordset)
            For i As Integer = 0 To rs.mNames.Count - 1
                If Not dataTable.Columns.Contains(rs.mNames(i)) Then dataTable.Columns.Add(rs.mNames(i), rs.mTypes(i))
            Next
            For Each arrValues As Object() In rs.mRows
                Dim row As DataRow = dataTable.NewRow()
                For i As Integer = 0 To rs.mNames.Count - 1
                    row(rs.mNames(i)) = arrValues(i)
                Next
                dataTable.Rows.Add(row)
            Next
            Return rs.mRows.Count
        End Function
    End Class

End Namespace
