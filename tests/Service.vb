' Calls the running service as a device does: a form POST to /JWebService.asmx/<method>, whose
' answer is the method's string inside an XML <string> element.
Public Module Service
    Private ReadOnly client As New HttpClient() With {.BaseAddress = New Uri("http://127.0.0.1:8080/")}

    ' fields are name, value pairs.
    Public Function Post(method As String, ParamArray fields As String()) As String
        Dim form As New List(Of KeyValuePair(Of String, String))
        For i As Integer = 0 To fields.Length - 1 Step 2
            form.Add(New KeyValuePair(Of String, String)(fields(i), fields(i + 1)))
        Next
        Dim response As HttpResponseMessage = client.PostAsync("JWebService.asmx/" & method, New FormUrlEncodedContent(form)).Result
        Dim body As String = response.Content.ReadAsStringAsync().Result
        Assert.True(response.IsSuccessStatusCode, body)
        Return XDocument.Parse(body).Root.Value
    End Function

    ' The JSON array alist of one record, from name, value pairs.
    Public Function Record(ParamArray fields As String()) As String
        Dim pairs As New List(Of String)
        For i As Integer = 0 To fields.Length - 1 Step 2
            pairs.Add(JsonSerializer.Serialize(fields(i)) & ":" & JsonSerializer.Serialize(fields(i + 1)))
        Next
        Return "[{" & String.Join(",", pairs) & "}]"
    End Function

    Public Function PostJson(method As String, ParamArray fields As String()) As JsonElement
        Return JsonDocument.Parse(Post(method, fields)).RootElement
    End Function
End Module
