''' <summary>
''' The petty-cash side of the service. Each call is a stored procedure of the company database,
''' through GenericDA: retrieve runs the query that name names, insert the procedure "insert_" and
''' the table for each row, with one parameter for each column.
''' </summary>
Public Class transaction
    Public Shared Function retrieve(ByVal name As String, ByVal employeeid As String, ByVal password As String, ByVal branchid As String, ByVal warehouseid As String) As DataTable
        Dim param() As String = {"employeeid", "password", "branchid", "warehouseid"}
        Dim paramValue() As String = {employeeid, password, branchid, warehouseid}
        Return GenericDA.ManageQuery(param, paramValue, name, 0, 0)
    End Function

    Public Shared Function retrievemaxcdid(ByVal branchid As String, ByVal warehouseid As String) As DataTable
        Dim param() As String = {"branchid", "warehouseid"}
        Dim paramValue() As String = {branchid, warehouseid}
        Return GenericDA.ManageQuery(param, paramValue, "retrievemaxcdid", 0, 0)
    End Function

    Public Shared Sub insert(ByVal table As String, ByVal rows As DataTable)
        For Each row As DataRow In rows.Rows
            Dim param(rows.Columns.Count - 1) As String
            Dim paramValue(rows.Columns.Count - 1) As String
            For i As Integer = 0 To rows.Columns.Count - 1
                param(i) = rows.Columns(i).ColumnName
                paramValue(i) = row(i).ToString
            Next
            GenericDA.ManageQuery(param, paramValue, "insert_" & table, 2, 0)
        Next
    End Sub

    Public Shared Sub updatebpauap(ByVal tid As String, ByVal bpa As String, ByVal uaid As String, ByVal password As String)
        Dim param() As String = {"tid", "bpa", "uaid", "uap"}
        Dim paramValue() As String = {tid, bpa, uaid, password}
        GenericDA.ManageQuery(param, paramValue, "updatebpauap", 2, 0)
    End Sub
End Class
