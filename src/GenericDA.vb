''' <summary>
''' Calls a stored procedure of the company database with parameter @name = value for each pair of
''' param and paramValue. kind 0 reads: form 1 returns an open SqlDataReader that closes its
''' connection when it is disposed, form 0 a DataTable and form 2 a DataSet. kind 2 executes and
''' returns Nothing. Errors reach the caller.
''' </summary>
Public Class GenericDA
    Public Shared Function ManageQuery(ByVal param() As String, ByVal paramValue() As String, ByVal procedure As String, ByVal kind As Integer, ByVal form As Integer) As Object
        Dim builder As New SqlClient.SqlConnectionStringBuilder(System.Configuration.ConfigurationManager.ConnectionStrings(constringmap).ConnectionString)
        If globalDB <> "" Then builder.InitialCatalog = globalDB
        Return Execute(builder.ConnectionString, param, paramValue, procedure, kind, form)
    End Function

    Friend Shared Function Execute(ByVal connectionString As String, ByVal param() As String, ByVal paramValue() As String, ByVal procedure As String, ByVal kind As Integer, ByVal form As Integer) As Object
        Dim con As New SqlClient.SqlConnection(connectionString)
        Dim cmd As New SqlClient.SqlCommand(procedure, con)
        cmd.CommandType = CommandType.StoredProcedure
        For i As Integer = 0 To param.Length - 1
            cmd.Parameters.AddWithValue("@" & param(i), paramValue(i))
        Next
        If kind = 0 And form = 1 Then
            con.Open()
            Try
                Return cmd.ExecuteReader(CommandBehavior.CloseConnection)
            Catch
                con.Close()
                Throw
            End Try
        End If
        Using con
            If kind = 2 Then
                con.Open()
                cmd.ExecuteNonQuery()
                Return Nothing
            End If
            Dim adapter As New SqlClient.SqlDataAdapter(cmd)
            If form = 2 Then
                Dim ds As New DataSet()
                adapter.Fill(ds)
                Return ds
            End If
            Dim dt As New DataTable()
            adapter.Fill(dt)
            Return dt
        End Using
    End Function
End Class
