' Login, products, inventory and customers, for the seeded device DEV1 of company TESTCO.
Public Class LoginAndMasterDataTests
    ''' <summary>
    ''' The company, device and user stay fixed, so only the password and dbname vary between the
    ''' login tests. The result is the ValReturn array, which is empty when nobody is logged in.
    ''' </summary>
    Public Shared Function Login(userpass As String, Optional dbname As String = "ece") As JsonElement
        Return PostJson("JAuthentication", "companycode", "TESTCO", "hardware", "DEV1", "username", "juan", "userpass", userpass,
                        "dbname", dbname, "terminalid", "", "hardware1", "DEV1", "hardware2", "DEV1-B").GetProperty("ValReturn")
    End Function

    ''' <summary>
    ''' mdateupdated is later than the 2026-06-01 that the follow-up JDownloadCustomers call sends,
    ''' so the saved customer is expected among the changed ones. birthdate is the one field the
    ''' refusal test varies.
    ''' </summary>
    Public Shared Function Customer(customerid As String, birthdate As String) As String
        Return Record("mcustomerid", customerid, "mbranchid", "1", "mcompanyname", "New Store", "mcreditlimit", "1500", "mblocked", "0",
            "mpricereferenceid", "1", "mpaymentmodeid", "1", "mtinno", "TIN-9", "moscapwdno", "SC-9", "mlastname", "Lim", "mfirstname", "Lea",
            "mmiddlename", "", "mgender", "F", "mbirthdate", birthdate, "maddress", "Town", "mareaid", "1", "memail", "lea@test", "mfax", "",
            "mtelephone2", "0917", "mtelephone1", "555-0400", "mzipcode", "1000", "mcity", "City", "misactive", "1", "mupdatedbyid", "100",
            "mdateupdated", "2026-12-01 08:00:00", "msyncstatus", "1", "mbusinesstypeid", "1")
    End Function

    <Fact>
    Public Sub JAuthenticationLogsTheUserInAndRecordsTheTerminalOnline()
        ' The first element of ValReturn is the logged-in user's row.
        Dim user As JsonElement = Login("secret1")(0)
        Assert.Equal(100, user.GetProperty("employeeid").GetInt32())
        Assert.Equal(10, user.GetProperty("warehouseid").GetInt32())
        Assert.Equal("Main Branch", user.GetProperty("branchname").GetString())
        Assert.Equal(5, user.GetProperty("DocnoSO").GetInt32())
        ' Scalar runs mysql with -N -B, which prints no header and separates columns with a tab.
        ' Two columns therefore read back as "juan", a tab, then "1".
        Assert.Equal("juan" & vbTab & "1", Scalar("SELECT username, isonline FROM ece.terminal WHERE terminalid = 1"))
    End Sub

    <Fact>
    Public Sub JAuthenticationReadsTheDevicesOwnDatabaseWhateverDbnameItSends()
        ' The test sends ece_old as dbname but still expects employee 100 from the seeded data.
        Assert.Equal(100, Login("secret1", "ece_old")(0).GetProperty("employeeid").GetInt32())
    End Sub

    <Fact>
    Public Sub JAuthenticationWithAWrongPasswordLogsNobodyIn()
        Assert.Empty(Login("wrong").EnumerateArray())
    End Sub

    <Fact>
    Public Sub JDownloadProductsAnswersTheBranchsProducts()
        ' The order matters: Assert.Equal needs ITEM1 then ITEM2, and the price check reads the
        ' first element.
        Dim products As JsonElement = PostJson("JDownloadProducts", "companycode", "TESTCO", "hardware", "DEV1", "branchid", "1").GetProperty("DLProd")
        Assert.Equal({"ITEM1", "ITEM2"}, products.EnumerateArray().Select(Function(p) p.GetProperty("itemcode").GetString()))
        Assert.Equal(12.5D, products(0).GetProperty("price1").GetDecimal())
    End Sub

    <Fact>
    Public Sub JDownloadInventoryAnswersTheWarehousesStockByLot()
        ' Warehouse 20 is used here, not the 10 of the other tests.
        Dim stock As JsonElement = PostJson("JDownloadInventory", "companycode", "TESTCO", "hardware", "DEV1", "branchid", "1", "warehouseid", "20").GetProperty("DLInv")
        Dim lot As JsonElement = stock.EnumerateArray().Single(Function(s) s.GetProperty("lotno").GetString() = "LOT1")
        Assert.Equal("ITEM1", lot.GetProperty("itemcode").GetString())
        Assert.Equal(30D, lot.GetProperty("balance").GetDecimal())
    End Sub

    <Fact>
    Public Sub JDownloadProdAndInventoryRefreshesTheWarehouseFirst()
        ' The receipt goes straight into the table. The download must then already show lot LOT7
        ' with a balance of 8, which only holds if the warehouse is refreshed before it is read.
        ' Tests share this database and do not run in parallel, per the assembly attribute in
        ' Database.vb.
        Scalar("INSERT INTO ece.stockreceipt (warehouseid, itemcode, lotno, qty) VALUES (20, 'ITEM2', 'LOT7', 8)")
        Dim answer As JsonElement = PostJson("JDownloadProdAndInventory", "companycode", "TESTCO", "hardware", "DEV1", "branchid", "1", "warehouseid", "20", "dateupdated", "", "dbname", "ece")
        Assert.Equal(2, answer.GetProperty("DLProd").GetArrayLength())
        Dim received As JsonElement = answer.GetProperty("DLInv").EnumerateArray().Single(Function(s) s.GetProperty("lotno").GetString() = "LOT7")
        Assert.Equal(8D, received.GetProperty("balance").GetDecimal())
    End Sub

    <Fact>
    Public Sub JGetInventoryFindsTheWarehousesItemsByBarcode()
        Dim found As JsonElement = PostJson("JGetInventory", "companycode", "TESTCO", "hardware", "DEV1", "branchid", "1", "warehouseid", "10", "search", "4800002", "dbname", "ece").GetProperty("GetInv")
        Assert.Equal("ITEM2", found(0).GetProperty("itemcode").GetString())
        Assert.Equal(45D, found(0).GetProperty("qtyonhand").GetDecimal())
        ' The barcode search must match exactly one item.
        Assert.Equal(1, found.GetArrayLength())
    End Sub

    <Fact>
    Public Sub JDownloadCustomersAnswersTheCustomersOfTheEmployeesAreas()
        Dim customers As JsonElement = PostJson("JDownloadCustomers", "companycode", "TESTCO", "hardware", "DEV1", "dateupdated", "", "empid", "100", "dbname", "ece").GetProperty("DLCust")
        ' Customer 500 must be in the download and 501 must not be, so the test checks both
        ' inclusion and exclusion.
        Assert.Contains(customers.EnumerateArray(), Function(c) c.GetProperty("customerid").GetInt32() = 500)
        Assert.DoesNotContain(customers.EnumerateArray(), Function(c) c.GetProperty("customerid").GetInt32() = 501)
    End Sub

    <Fact>
    Public Sub JUploadCustomerSavesANewCustomerThatJDownloadCustomersThenReturns()
        ' A customerid of "0" is sent for the new customer, and the first ULCustomer element
        ' carries the answer.
        Dim answer As JsonElement = PostJson("JUploadCustomer", "companycode", "TESTCO", "hardware", "DEV1", "alist", Customer("0", "1985-03-04"))
        Assert.Equal("Yes", answer.GetProperty("ULCustomer")(0).GetProperty("value").GetString())
        ' Single expects the new customer to be the only one changed since 2026-06-01. The next
        ' checks show that mtelephone2 comes back as mobileno and misactive as the text "1" in
        ' isactive.
        Dim changed As JsonElement = PostJson("JDownloadCustomers", "companycode", "TESTCO", "hardware", "DEV1", "dateupdated", "2026-06-01", "empid", "100", "dbname", "ece").GetProperty("DLCust")
        Assert.Equal("New Store", changed.EnumerateArray().Single().GetProperty("companyname").GetString())
        Assert.Equal("0917", changed(0).GetProperty("mobileno").GetString())
        Assert.Equal("1", changed(0).GetProperty("isactive").GetString())
    End Sub

    <Fact>
    Public Sub JUploadCustomerOfARecordTheDatabaseRefusesAnswersNo()
        ' The birthdate is moved before 1753, the earliest year ToDeclaredType accepts for a date,
        ' so the upload is expected to answer No.
        Dim answer As JsonElement = PostJson("JUploadCustomer", "companycode", "TESTCO", "hardware", "DEV1", "alist", Customer("0", "1700-01-01"))
        Assert.Equal("No", answer.GetProperty("ULCustomer")(0).GetProperty("value").GetString())
    End Sub
End Class
