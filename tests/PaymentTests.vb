' Payments and cheques of the seeded device DEV1, collected by employee 100 of branch 1.
Public Class PaymentTests
    ''' <summary>
    ''' Builds the alist of one payment record through Record. Only the payment id, cheque number
    ''' and paid date vary. Every other field is fixed: cash 0, cheque 250 against invoice
    ''' INV-OFFICE-1, and cheque status OnHold. So a stored payment always comes back with check
    ''' 250.
    ''' </summary>
    Public Shared Function Payment(id As String, checkno As String, datepaid As String) As String
        Return Record("mpaymentbranchid", id, "mbranchid", "1", "mterminalid", "1", "morno", "OR-1", "mdatepaid", datepaid, "mcashierid", "100",
            "mcustomerid", "500", "mcash", "0", "mcheck", "250", "mchange", "0", "mmemo", "", "mpisvoid", "0", "minvoicebranchid", "INV-OFFICE-1",
            "mpaidamount", "250", "minvoiceamount", "125", "minvoicebalance", "0", "mcheckno", checkno, "mcheckamount", "250",
            "mcheckdate", "2026-12-20", "mbankno", "1", "maccountno", "ACC-7", "mcheckmemo", "dated", "mpaymentid", "2", "mtransno", "T-2",
            "mcheckstatus", "OnHold", "mtrtype", "CR")
    End Function

    ''' <summary>
    ''' The answer's root object must hold exactly one property, because Single throws on zero or
    ''' several. Upload returns the "value" string of that property's first array element, which the
    ''' tests expect to be "Yes" or "No".
    ''' </summary>
    Public Shared Function Upload(method As String, alist As String) As String
        Return PostJson(method, "companycode", "TESTCO", "hardware", "DEV1", "alist", alist, "dbname", "ece").EnumerateObject().Single().Value(0).GetProperty("value").GetString()
    End Function

    ''' <summary>
    ''' Posts a fresh request on each call, so a test can compare the DLCheck list from before and
    ''' after an upload.
    ''' </summary>
    Private Shared Function OnHold() As IEnumerable(Of JsonElement)
        Return PostJson("JDownloadOnHoldChecks", "companycode", "TESTCO", "hardware", "DEV1", "dbname", "ece").GetProperty("DLCheck").EnumerateArray()
    End Function

    <Fact>
    Public Sub JUploadPaymentStoresThePaymentItsInvoiceAndChequeThatJDownloadPaymentReturns()
        Assert.Equal("Yes", Upload("JUploadPayment", Payment("PAY-DEV1-1", "CHK-1", "2026-12-11")))
        Dim answer As JsonElement = PostJson("JDownloadPayment", "companycode", "TESTCO", "hardware", "DEV1", "terminalid", "1", "branchid", "1",
                                             "warehouseid", "10", "dateupdated", "2026-12-01", "dbname", "ece", "empid", "100")
        ' Single needs exactly one row in each of DLPayment, DLPaymentCheck and DLPaymentDetails.
        ' Any other stored payment that passes these terminal, branch, warehouse, date and
        ' employee filters would fail the test.
        Dim paid As JsonElement = answer.GetProperty("DLPayment").EnumerateArray().Single()
        Assert.Equal("PAY-DEV1-1", paid.GetProperty("paymentbranchid").GetString())
        Assert.Equal(250D, paid.GetProperty("check").GetDecimal())
        Assert.Equal("CHK-1", answer.GetProperty("DLPaymentCheck").EnumerateArray().Single().GetProperty("checkno").GetString())
        Assert.Equal("INV-OFFICE-1", answer.GetProperty("DLPaymentDetails").EnumerateArray().Single().GetProperty("invoicebranchid").GetString())
    End Sub

    <Fact>
    Public Sub JUploadPaymentCheckSettlesAnOnHoldCheque()
        ' Checking first that seeded cheque 900 is on hold lets the later DoesNotContain prove
        ' that the upload removed it, and not that it was never there.
        Assert.Contains(OnHold(), Function(c) c.GetProperty("mpaymentcheckid").GetInt64() = 900)
        Assert.Equal("Yes", Upload("JUploadPaymentCheck", Record("mpaymentcheckid", "900")))
        Assert.DoesNotContain(OnHold(), Function(c) c.GetProperty("mpaymentcheckid").GetInt64() = 900)
    End Sub

    <Fact>
    Public Sub JUploadPaymentOfARecordTheDatabaseRefusesAnswersNo()
        ' This record has an empty cheque number and a paid date the database refuses. The service
        ' must then answer "No" instead of failing the request.
        Assert.Equal("No", Upload("JUploadPayment", Payment("PAY-DEV1-2", "", "1700-01-01")))
    End Sub
End Class
