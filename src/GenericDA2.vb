''' <summary>
''' GenericDA's call on the accounts database (company codes, devices, terminals and the database
''' name of each company's data), whose connection string Web.config names MyConnectionStringUA.
''' </summary>
Public Class GenericDA2
    Public Shared Function ManageQuery(ByVal param() As String, ByVal paramValue() As String, ByVal procedure As String, ByVal kind As Integer, ByVal form As Integer) As Object
        Return GenericDA.Execute(System.Configuration.ConfigurationManager.ConnectionStrings("MyConnectionStringUA").ConnectionString, param, paramValue, procedure, kind, form)
    End Function
End Class
