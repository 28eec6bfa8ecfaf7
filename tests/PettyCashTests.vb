' Petty cash: PC1 is a panel account of branch 1, warehouse 10 (fund 1000); PC2 the branch's main
' account (funds 1000 + 500). Both passwords are pc123.
Public Class PettyCashTests
    ''' <summary>
    ''' The login goes in one field as account, a space, then password, and branch and warehouse are
    ''' sent empty. The raw string is returned unparsed because a failed login answers plain text,
    ''' "No record found!", and not JSON.
    ''' </summary>
    Private Shared Function Transact(loginuserpass As String, jsonstring As String) As String
        Return Post("transact", "companycode", "TESTCO", "hardware", "DEV1", "jsonstring", jsonstring, "loginuserpass", loginuserpass,
                    "branchid", "", "warehouseid", "")
    End Function

    ' Posts updatebpauap from the device hardware for terminal tid and answers its ISUPDATED.
    Private Shared Function Updatebpauap(hardware As String, tid As String, bpa As String, uaid As String) As String
        ' The uap sent is always "newuap". The answer is the ISUPDATED string of the first element
        ' of "response": "YES" or "NO".
        Return PostJson("updatebpauap", "companycode", "TESTCO", "hardware", hardware, "tid", tid, "bpa", bpa, "uaid", uaid,
                        "uap", "newuap").GetProperty("response")(0).GetProperty("ISUPDATED").GetString()
    End Function

    ''' <summary>
    ''' The JSON is built by plain concatenation with no escaping, so values passed in must hold no
    ''' double quote or backslash. A comma or colon is fine, since it sits inside quotes. cdid is
    ''' always sent as "0".
    ''' </summary>
    Private Shared Function Expense(employeeid As String, warehouseid As String, amount As String, comment As String) As String
        Return "{""cdid"":""0"",""branchid"":""1"",""warehouseid"":""" & warehouseid & """,""employeeid"":""" & employeeid &
            """,""cddate"":""2026-12-13"",""vendorid"":""1"",""expenseid"":""1"",""amount"":""" & amount & """,""comment"":""" & comment & """}"
    End Function

    <Fact>
    Public Sub TransactInsertsTheRecordsUnderFreshCdidsAndAnswersThePanelsCashOnHand()
        Dim answer As JsonElement = JsonDocument.Parse(Transact("PC1 pc123", "[" & Expense("PC1", "10", "20", "Tip") & "," & Expense("PC1", "10", "30", "Fare") & "]")).RootElement
        Assert.Equal("1", answer.GetProperty("useremployee_pc")(0).GetProperty("branchid").GetString())
        Dim records As List(Of JsonElement) = answer.GetProperty("cashdisbursement_pc").EnumerateArray().ToList()
        ' Each record is found by its comment, so the order of the answer's rows does not matter.
        Dim tip As Integer = CInt(records.Single(Function(r) r.GetProperty("comment").GetString() = "Tip").GetProperty("cdid").GetString())
        Dim fare As Integer = CInt(records.Single(Function(r) r.GetProperty("comment").GetString() = "Fare").GetProperty("cdid").GetString())
        ' Fresh ids are consecutive in the order the records were sent: Tip, then Fare.
        Assert.Equal(tip + 1, fare)
        Assert.Equal(2, records.Count)
        ' A fund of 1000 less 20 and 30 gives 950, shown with four decimals. This holds only while
        ' no other disbursement of PC1 is stored.
        Assert.Equal("950.0000", answer.GetProperty("cashonhand_pc")(0).GetProperty("maxallowedamount").GetString())
    End Sub

    <Fact>
    Public Sub TransactKeepsACommaInsideAValue()
        Dim answer As JsonElement = JsonDocument.Parse(Transact("PC1 pc123", "[" & Expense("PC1", "10", "7", "Fare, 10:30 trip") & "]")).RootElement
        ' The comma and the colon must survive, so the whole comment has to come back as one
        ' value.
        Assert.Contains(answer.GetProperty("cashdisbursement_pc").EnumerateArray(), Function(r) r.GetProperty("comment").GetString() = "Fare, 10:30 trip")
    End Sub

    <Fact>
    Public Sub TransactOfAMainAccountAnswersTheBranchsCashOnHand()
        Dim answer As JsonElement = JsonDocument.Parse(Transact("PC2 pc123", "[" & Expense("PC2", "20", "15", "Ink") & "]")).RootElement
        ' The sum is read after the transact, so it includes this 15 and every other disbursement
        ' of branch 1. The main account's cash on hand is 1000 + 500 = 1500 less that sum.
        Dim spent As Decimal = CDec(Scalar("SELECT SUM(amount) FROM ece.cashdisbursement_pc WHERE branchid = 1"))
        Assert.Equal(1500D - spent, CDec(answer.GetProperty("cashonhand_pc")(0).GetProperty("maxallowedamount").GetString()))
    End Sub

    <Fact>
    Public Sub TransactWithAWrongPasswordFindsNoRecord()
        Assert.Equal("No record found!", Transact("PC1 wrong", "[" & Expense("PC1", "10", "5", "Never") & "]"))
        ' The count proves that the refused login inserted nothing.
        Assert.Equal("0", Scalar("SELECT COUNT(*) FROM ece.cashdisbursement_pc WHERE comment = 'Never'"))
    End Sub

    <Fact>
    Public Sub UpdatebpauapUpdatesTheTerminalsAccount()
        Assert.Equal("YES", Updatebpauap("DEV1", "1", "BPA1", "UA1"))
        ' The stored uap is not the "newuap" that was sent but the fixed string expected here. The
        ' three columns come back separated by tabs.
        Assert.Equal("BPA1" & vbTab & "UA1" & vbTab & "8OE7QF6Ncn+IXX9CvuZMGw==", Scalar("SELECT bpa, uaid, uap FROM ece.terminal WHERE terminalid = 1"))
    End Sub

    <Fact>
    Public Sub UpdatebpauapFromAnUnregisteredDeviceAnswersNoAndChangesNothing()
        Assert.Equal("NO", Updatebpauap("NODEVICE", "1", "BPA-X", "UA-X"))
        ' The count proves that the refused device left no terminal with the new bpa.
        Assert.Equal("0", Scalar("SELECT COUNT(*) FROM ece.terminal WHERE bpa = 'BPA-X'"))
    End Sub

    <Fact>
    Public Sub UpdatebpauapOfAnUnknownTerminalAnswersNo()
        ' The device is registered, but terminal 999 is not, so nothing is updated.
        Assert.Equal("NO", Updatebpauap("DEV1", "999", "BPA1", "UA1"))
    End Sub
End Class
