''' <summary>
''' JVerification and JVerificationTerminal of company TESTCO are tested against the running
''' service. JVerification answers a "verification" array for a hardware id: the seeded DEV1 returns
''' company, database ece, terminal 1 and ids 7 and 11, and an unknown id returns an empty array.
''' JVerificationTerminal registers a device under two hardware ids and answers in ULTerminal the
''' terminal id that JVerification later reports for the first id. A test first checks that NEWDEV
''' is absent, then registers it, then verifies it. An unknown company gets an empty ULTerminal.
''' </summary>
Public Class VerificationTests
    <Fact>
    Public Sub JVerificationAnswersTheDevicesRegistration()
        Dim found As JsonElement = PostJson("JVerification", "companycode", "TESTCO", "hardware", "DEV1").GetProperty("verification")(0)
        Assert.Equal("TESTCO", found.GetProperty("companycode").GetString())
        Assert.Equal("ece", found.GetProperty("databasename").GetString())
        Assert.Equal(1, found.GetProperty("terminalid").GetInt32())
        Assert.Equal(7, found.GetProperty("bcompanyid").GetInt32())
        Assert.Equal(11, found.GetProperty("bterminalid").GetInt32())
    End Sub

    <Fact>
    Public Sub JVerificationTerminalRegistersTheSecondIdAndAnswersTheTerminal()
        Assert.Empty(PostJson("JVerification", "companycode", "TESTCO", "hardware", "NEWDEV").GetProperty("verification").EnumerateArray())
        Dim terminal As JsonElement = PostJson("JVerificationTerminal", "companycode", "TESTCO", "hardware1", "NEWDEV", "hardware2", "NEWDEV-B").GetProperty("ULTerminal")(0)
        Dim found As JsonElement = PostJson("JVerification", "companycode", "TESTCO", "hardware", "NEWDEV").GetProperty("verification")(0)
        Assert.Equal(terminal.GetProperty("value").GetInt32(), found.GetProperty("terminalid").GetInt32())
    End Sub

    <Fact>
    Public Sub JVerificationOfAnUnknownDeviceIsEmpty()
        Assert.Empty(PostJson("JVerification", "companycode", "TESTCO", "hardware", "NODEVICE").GetProperty("verification").EnumerateArray())
    End Sub

    <Fact>
    Public Sub JVerificationTerminalForAnUnknownCompanyRegistersNothing()
        Assert.Empty(PostJson("JVerificationTerminal", "companycode", "NOCOMPANY", "hardware1", "DEV9", "hardware2", "DEV9-B").GetProperty("ULTerminal").EnumerateArray())
    End Sub
End Class
