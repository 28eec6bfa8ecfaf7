' Cash disbursements and cash flows of panel 1 (branch 1, warehouse 10), and the data download at login.
Public Class CashAndLoginDataTests
    ''' <summary>
    ''' Every date field takes cddate, so one out-of-range date reaches each date parameter.
    ''' cashdisamount 75.5 and mstatus 2 are what the download test reads back as amount and status.
    ''' </summary>
    Public Shared Function Disbursement(comment As String, cddate As String) As String
        Return Record("cashdisid", "0", "cashdisdate", cddate, "cashvendorid", "1", "cashexpenseid", "1", "cashvat", "False",
            "cashrefinvoice", "R-1", "cashdisamount", "75.5", "cashdispanelid", "1", "cashdiscomment", comment, "cashdisactualdate", cddate,
            "mstatus", "2", "cashdiscreatedbyid", "100", "cashdisdatecreated", cddate, "cashdisapprovedby", "1", "cashdisdateapproved", cddate,
            "cashdisupdatedbyid", "100", "cashdisdateupdated", cddate)
    End Function

    <Fact>
    Public Sub JUploadCashDisbursmentStoresWhatJDownloadCashDisbursementReturns()
        Assert.Equal("Yes", PaymentTests.Upload("JUploadCashDisbursment", Disbursement("Fuel DEV1", "2026-12-12")))
        Dim answer As JsonElement = PostJson("JDownloadCashDisbursement", "companycode", "TESTCO", "hardware", "DEV1", "empid", "100",
                                             "branchid", "1", "warehouseid", "10", "dbname", "ece")
        ' Single fails unless exactly one downloaded disbursement carries the comment, so the
        ' comment text identifies the uploaded record.
        Dim stored As JsonElement = answer.GetProperty("DLCashDisbursement").EnumerateArray().Single(Function(d) d.GetProperty("comment").GetString() = "Fuel DEV1")
        Assert.Equal(75.5D, stored.GetProperty("amount").GetDecimal())
        Assert.Equal(2, stored.GetProperty("status").GetInt32())
        ' Assert.Equal compares whole sequences, so the cash flows must be exactly the one with
        ' transno CF-1.
        Assert.Equal({"CF-1"}, answer.GetProperty("DLCashFlow").EnumerateArray().Select(Function(f) f.GetProperty("transno").GetString()))
    End Sub

    <Fact>
    Public Sub JUploadCashDisbursmentOfARecordTheDatabaseRefusesAnswersNo()
        ' 1700-01-01 is before 1753, the earliest year ToDeclaredType accepts for a date, datetime
        ' or timestamp parameter. The test expects the upload to answer No.
        Assert.Equal("No", PaymentTests.Upload("JUploadCashDisbursment", Disbursement("Too old", "1700-01-01")))
    End Sub

    <Fact>
    Public Sub JDownloadDataOnLogInAnswersEveryListOfTheBranchAndWarehouse()
        ' For a date-typed parameter, an empty dateupdated becomes 1900-01-01 in ToDeclaredType.
        Dim answer As JsonElement = PostJson("JDownloadDataOnLogIn", "companycode", "TESTCO", "hardware", "DEV1", "branchid", "1",
                                             "warehouseid", "10", "dateupdated", "", "dbname", "ece", "empid", "100")
        For Each list As String In {"DLEmp", "DLWar", "DLbank", "DLtax", "DLdiscount", "DLCMType", "DLArea", "DLEmpT", "DLBusinessStyle",
                                    "DLVendor", "DLCashFlow", "DLCashDisbursement", "DLExpenseType", "DLPaymentMode", "DLPayment",
                                    "DLPaymentCheck", "DLPaymentDetails", "DLCust", "DLProd", "DLInv"}
            ' Passing the list name as the message makes a failure name the empty list.
            Assert.True(answer.GetProperty(list).GetArrayLength() > 0, list)
        Next
        ' Each of these three lists must hold exactly the one value shown, in that order.
        Assert.Equal({100}, answer.GetProperty("DLEmp").EnumerateArray().Select(Function(e) e.GetProperty("employeeid").GetInt32()))
        Assert.Equal({"Gas Station"}, answer.GetProperty("DLVendor").EnumerateArray().Select(Function(v) v.GetProperty("vendorname").GetString()))
        Assert.Equal({"North"}, answer.GetProperty("DLArea").EnumerateArray().Select(Function(a) a.GetProperty("areaname").GetString()))
        Assert.Contains(answer.GetProperty("DLPayment").EnumerateArray(), Function(p) p.GetProperty("paymentbranchid").GetString() = "PAY-OFFICE-1")
    End Sub
End Class
