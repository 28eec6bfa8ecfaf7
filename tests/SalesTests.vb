' Sales of the seeded device DEV1: invoices uploaded line by line, and what comes back of them.
Public Class SalesTests
    ' One item line of invoice id in warehouse 10, sold by employee 100.
    Public Shared Function Sale(id As String, transtype As String, itemcode As String, lotno As String, qty As String) As String
        ' One moment fills every date field of the line, so the dates never disagree.
        Dim moment As String = "2026-12-10 09:00:00"
        ' The price is fixed at 12.5, the unit cost at 10 and the tax at 12 percent. Only the
        ' invoice id, transaction type, item, lot and quantity vary, and the quantity can be left
        ' empty.
        Return Record("mbranchid", "1", "mwarehouseid", "10", "minvoicebranchid", id, "minvoiceid", "1", "minvoiceno", "1", "minvoicedate", moment,
            "mcustomerid", "500", "mcustomername", "Walk-in", "mterminalid", "1", "mpaymentmodeid", "1", "mpricereferenceid", "1",
            "msubtotaldiscountamt", "0", "mtotalitems", "1", "mstatus", "1", "mauthorizationid", "0", "mdateauthorized", moment,
            "mtranstype", transtype, "mmemo", "", "mcashierid", "100", "mdatecreated", moment, "mdocno", "SI-0001", "mcustrefno", "",
            "mpostingdate", moment, "mduedate", moment, "mdocdate", moment, "msalesrepid", "100", "mcollectorid", "100", "mfreightcharge", "0",
            "mfreighttaxid", "0", "mcustomershiptoid", "0", "mshippingtypeid", "0", "mforapproval", "False", "minvoiceamount", "125",
            "mallowpartialdelivery", "False", "mwithpurchaseorder", "False", "mupdatedbyid", "100", "mdateupdated", moment,
            "mitemcode", itemcode, "mlotno", lotno, "mexpiry", "2028-01-31", "mqty", qty, "munitcost", "10", "mprice", "12.5",
            "mdiscounttypeid", "0", "mdiscountpercent", "0", "mitemtaxid", "1", "mtaxpercent", "12", "misvoid", "False",
            "mdauthorizationid", "0", "msubtotaldisc", "0", "msc_pwddiscountpercent", "0", "msc_pwd", "0", "misadjusted", "False",
            "mdetailstatus", "1", "mrefinvoicedetailsid", "0", "mservedquantity", "0", "mareaid", "1", "misbadorder", "False",
            "mrefinvoiceid", "0", "mcmtypeid", "0")
    End Function

    Public Shared Function Upload(alist As String) As String
        ' Returns the "value" string of the first ULTrans element, which is "Yes" or "No".
        Return PostJson("JUploadTransaction", "companycode", "TESTCO", "hardware", "DEV1", "alist", alist, "dbname", "ece", "empid", "100",
                        "employeetyid", "1").GetProperty("ULTrans")(0).GetProperty("value").GetString()
    End Function

    Private Shared Function Lines(method As String, ParamArray more As String()) As IEnumerable(Of JsonElement)
        ' The common fields come first and the method's extra name, value pairs are appended. The
        ' extras must stay in pairs, since Post reads the fields two at a time. The result is the
        ' DLTrans array.
        Return PostJson(method, {"companycode", "TESTCO", "hardware", "DEV1", "branchid", "1", "warehouseid", "10", "dateupdated", "2026-01-01",
                                 "dbname", "ece", "empid", "100"}.Concat(more).ToArray()).GetProperty("DLTrans").EnumerateArray()
    End Function

    <Fact>
    Public Sub JUploadTransactionStoresALineThatJDownloadTransactionsReturns()
        Assert.Equal("Yes", Upload(Sale("INV-DEV1-1", "SI", "ITEM1", "LOT1", "3")))
        ' Filtering by invoice id ignores every other line that the download returns.
        Dim line As JsonElement = Lines("JDownloadTransactions").Single(Function(l) l.GetProperty("invoicebranchid").GetString() = "INV-DEV1-1")
        Assert.Equal(3D, line.GetProperty("qty").GetDecimal())
        Assert.Equal("SI-0001", line.GetProperty("docno").GetString())
        ' isvoid is sent as "False" but comes back as the string "0".
        Assert.Equal("0", line.GetProperty("isvoid").GetString())
    End Sub

    <Fact>
    Public Sub JDownloadTransactionPertypeReturnsOnlyThatTranstype()
        ' The line is stored as a CM, so it must appear when CM is asked for and not when SI is
        ' asked for.
        Assert.Equal("Yes", Upload(Sale("INV-DEV1-2", "CM", "ITEM1", "LOT1", "1")))
        Assert.Contains(Lines("JDownloadTransactionPertype", "transtype", "CM"), Function(l) l.GetProperty("invoicebranchid").GetString() = "INV-DEV1-2")
        Assert.DoesNotContain(Lines("JDownloadTransactionPertype", "transtype", "SI"), Function(l) l.GetProperty("invoicebranchid").GetString() = "INV-DEV1-2")
    End Sub

    <Fact>
    Public Sub JDownloadInvoicesHandsAPendingInvoiceOverOnce()
        Dim first As IEnumerable(Of JsonElement) = Lines("JDownloadInvoices").ToList()
        ' INV-OFFICE-1 is seeded as pending, so it must be in the first answer and absent from the
        ' second, identical request.
        Assert.Contains(first, Function(l) l.GetProperty("invoicebranchid").GetString() = "INV-OFFICE-1")
        Assert.DoesNotContain(Lines("JDownloadInvoices"), Function(l) l.GetProperty("invoicebranchid").GetString() = "INV-OFFICE-1")
    End Sub

    <Fact>
    Public Sub AnUploadedSaleLowersTheRefreshedInventory()
        ' Each call posts again and reads qtyonhand from the first GetInv row of the search.
        Dim onHand As Func(Of Decimal) = Function() PostJson("JGetInventory", "companycode", "TESTCO", "hardware", "DEV1", "branchid", "1",
            "warehouseid", "10", "search", "Paracetamol", "dbname", "ece").GetProperty("GetInv")(0).GetProperty("qtyonhand").GetDecimal()
        Dim before As Decimal = onHand()
        Assert.Equal("Yes", Upload(Sale("INV-DEV1-3", "SI", "ITEM1", "LOT1", "4")))
        ' The sale of 4 must lower the on-hand quantity by exactly 4.
        Assert.Equal(before - 4, onHand())
    End Sub

    <Fact>
    Public Sub JUploadTransactionOfALineWithoutQuantityAnswersNo()
        ' With an empty quantity the line cannot be stored, and the service answers "No".
        Assert.Equal("No", Upload(Sale("INV-DEV1-4", "SI", "ITEM1", "LOT1", "")))
    End Sub
End Class
