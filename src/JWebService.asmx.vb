Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web.Script.Services
Imports System.Web.Script.Serialization
Imports System.Data
<WebService(Namespace:="http://tempuri.org/")> _
<WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<ToolboxItem(False)> _
Public Class easmobileWS
    Inherits System.Web.Services.WebService
    ''' <summary>
    ''' Saves a batch of cash disbursement rows sent as JSON and returns the user's refreshed data.
    ''' A row from login_pc gates everything: without one, the method returns the plain text No
    ''' record found! rather than JSON. The branch and warehouse default to those of the login row,
    ''' and the new rows get consecutive ids starting at the current MAX. After the insert, five
    ''' tables are read back and joined into one JSON object keyed useremployee_pc,
    ''' cashdisbursement_pc, expenses_pc, vendor_pc and cashonhand_pc.
    ''' </summary>
    <WebMethod()>
    Public Function transact(companycode As String, hardware As String, jsonstring As String, loginuserpass As String, branchid As String, warehouseid As String) As String
        ' dbname starts empty, so a device that verification does not match leaves it empty rather
        ' than Nothing.
        Dim dbname As String = ""
        Dim employeeid As String
        Dim password As String
        Dim bid, ws As String
        Dim dt1, dt2, dt3, dt4, dt5, dt6, ds1 As DataTable
        Dim returnstring As String

        ' verification may return zero or several rows; the loop keeps the databasename of the
        ' last row read and leaves dbname empty when no row matches the company code and hardware
        ' pair.
        Using rdr As SqlClient.SqlDataReader = clsAndroidWebService.verification(companycode, hardware)
            Do While rdr.Read
                dbname = rdr.Item("databasename")
            Loop
        End Using

        ' constringmap and globalDB are set here from the database found above, before every
        ' transaction call below.
        constringmap = "MyConnectionStringECE"
        globalDB = dbname
        ' loginuserpass holds the employee id and the password separated by a space; the first
        ' token is the id and the second is encrypted, so input without any space makes the index
        ' 1 lookup throw.
        employeeid = loginuserpass.Split(" ")(0)
        password = clsJCypher.StringCipher.Encrypt(loginuserpass.Split(" ")(1), "")

        returnstring = ""
        bid = branchid
        ws = warehouseid
        ' login_pc receives the employee id and the encrypted password; any row returned counts as
        ' a match, and only row 0 supplies the defaults below.
        dt1 = transaction.retrieve("login_pc", employeeid, password, bid, ws)
        ' A row count of zero sends the request to the plain-text reply at the end, because every
        ' step below needs the login row.
        If Not dt1.Rows.Count = 0 Then
            ' Either an empty or a Nothing branch id falls back to the branchid of the first login
            ' row, so a caller may leave it out.
            If bid = "" Or bid = Nothing Then
                bid = dt1.Rows(0).Item("branchid").ToString
            End If
            ' The warehouse follows the same rule: empty or Nothing takes the warehouseid of the
            ' first login row.
            If ws = "" Or ws = Nothing Then
                ws = dt1.Rows(0).Item("warehouseid").ToString
            End If
            ' retrievemaxcdid returns a table whose first row has a MAX column; subtracting 1 here
            ' and counting from 1 below means the first new row takes MAX itself.
            ds1 = transaction.retrievemaxcdid(bid, ws)
            Dim maxcdid As Integer = ds1.Rows(0).Item("MAX") - 1
            ' ConvertJSONToDataTable creates one string column per distinct key in jsonstring, so
            ' column 0 is the first key of the first object.
            Dim dt100 As DataTable = ConvertJSONToDataTable(jsonstring)
            Dim counttransact As Integer = 1
            ' Renumbers column 0 of every incoming row, overwriting whatever id the client sent.
            ' Example: MAX 50 gives maxcdid 49, and three rows get 50, 51 and 52 as strings. An
            ' empty batch skips the loop.
            For i As Integer = 0 To dt100.Rows.Count - 1
                dt100.Rows(i).Item(0) = Convert.ToString(maxcdid + counttransact)
                counttransact = counttransact + 1
            Next
            ' The insert runs before the reads below, so cashdisbursement_pc is read after the
            ' rows just sent have been passed to insert.
            transaction.insert("cashdisbursement_pc", dt100)
            ' These reads use the same credentials and the possibly defaulted branch and
            ' warehouse, so they follow the login row's scope when the caller left those out.
            dt2 = transaction.retrieve("cashdisbursement_pc", employeeid, password, bid, ws)
            dt3 = transaction.retrieve("expenses_pc", employeeid, password, bid, ws)
            dt4 = transaction.retrieve("vendor_pc", employeeid, password, bid, ws)
            ' searchismain decides which cash-on-hand query applies; ismainaccount is compared as
            ' the text True, which is how a Boolean value renders through ToString.
            dt6 = transaction.retrieve("searchismain", employeeid, password, bid, ws)
            If Not dt6.Rows.Count = 0 Then
                If dt6.Rows(0).Item("ismainaccount").ToString = "True" Then
                    ' The main-account query and the panel query both feed the cashonhand_pc key,
                    ' so the reply has the same shape either way.
                    dt5 = transaction.retrieve("cashonhand_main_pc", employeeid, password, bid, ws)
                Else
                    dt5 = transaction.retrieve("cashonhand_panel_pc", employeeid, password, bid, ws)
                End If
                ' The keys are written by hand and each value is the JSON array from
                ' convertToJSON, so every field arrives as a string.
                returnstring = "{""useremployee_pc"":" + convertToJSON(dt1) + ",""cashdisbursement_pc"":" + convertToJSON(dt2) + ",""expenses_pc"":" + convertToJSON(dt3) + ",""vendor_pc"":" + convertToJSON(dt4) + ",""cashonhand_pc"":" + convertToJSON(dt5) + "}"
            Else
                ' With no searchismain row, cashonhand_pc is a fixed one-element array whose
                ' maxallowedamount is the string 0.0000, keeping the reply shaped like the other
                ' branch.
                returnstring = "{""useremployee_pc"":" + convertToJSON(dt1) + ",""cashdisbursement_pc"":" + convertToJSON(dt2) + ",""expenses_pc"":" + convertToJSON(dt3) + ",""vendor_pc"":" + convertToJSON(dt4) + ",""cashonhand_pc"":[{""maxallowedamount"":""0.0000""}]}"
            End If
        Else
            ' This branch returns plain text, not JSON, so a client has to check for it before
            ' parsing.
            returnstring = "No record found!"
        End If
        Return returnstring
    End Function

    ''' <summary>
    ''' Encrypts the new password uap and passes it, with tid, bpa and uaid, to
    ''' transaction.updatebpauap. An unregistered device and any exception from the update give the
    ''' same NO answer. The reply is {"response":[{"ISUPDATED":"YES"}]} or the same with NO.
    ''' </summary>
    <WebMethod()>
    Public Function updatebpauap(companycode As String, hardware As String, tid As String, bpa As String, uaid As String, uap As String) As String
        Dim dbname As String = ""
        Dim password As String
        Dim returnstring As String
        ' As in transact, dbname stays empty unless verification returns a row; that empty value
        ' is what the check inside the Try detects.
        Using rdr As SqlClient.SqlDataReader = clsAndroidWebService.verification(companycode, hardware)
            Do While rdr.Read
                dbname = rdr.Item("databasename")
            Loop
        End Using

        constringmap = "MyConnectionStringECE"
        globalDB = dbname
        ' The password is encrypted before the Try, so an exception from Encrypt escapes the
        ' method instead of becoming NO.
        password = clsJCypher.StringCipher.Encrypt(uap, "")
        returnstring = ""
        Try
            ' Throwing here rather than returning early sends an unregistered device through the
            ' same catch, and so the same NO reply, as a failed update.
            If dbname = "" Then Throw New UnauthorizedAccessException("The device is not registered to the company.")
            transaction.updatebpauap(tid, bpa, uaid, password)
            ' returnstring carries its own double quotes so it drops into the JSON below as a
            ' string literal.
            returnstring = """YES"""
        Catch ex As Exception
            returnstring = """NO"""
        End Try
        Return "{""response"":[{""ISUPDATED"":" & returnstring & "}]}"
    End Function
    ''' <summary>
    ''' Turns a DataTable into a JSON array with one object per row, keyed by trimmed column names.
    ''' Every value goes through ToString, so numbers, dates and Booleans arrive as text and a
    ''' database null arrives as an empty string. An empty table yields []. Two column names that
    ''' differ only in surrounding spaces trim to the same key and make Add throw.
    ''' </summary>
    Private Function convertToJSON(dTable As DataTable) As String
        Dim serializer As JavaScriptSerializer = New JavaScriptSerializer()
        ' rows collects one dictionary per DataRow; JavaScriptSerializer writes a list of
        ' string-keyed dictionaries as an array of objects.
        Dim rows As List(Of Dictionary(Of String, Object)) = New List(Of Dictionary(Of String, Object))()
        Dim row As Dictionary(Of String, Object) = Nothing
        Dim dataRow As DataRow
        Dim dataColumn As DataColumn
        For Each dataRow In dTable.Rows
            ' A fresh dictionary per row keeps one row's values out of the next.
            row = New Dictionary(Of String, Object)()

            ' Creating dictionary here.
            For Each dataColumn In dTable.Columns
                row.Add(dataColumn.ColumnName.Trim(), dataRow(dataColumn).ToString)
            Next

            rows.Add(row)
        Next

        ' Raising the limit to the largest Int32 keeps a large table from exceeding the
        ' serializer's default length limit, which would make Serialize throw.
        serializer.MaxJsonLength = Int32.MaxValue
        Return serializer.Serialize(rows)
    End Function
    ''' <summary>
    ''' Parses a flat JSON array of flat objects by splitting strings rather than with a JSON
    ''' parser, producing a DataTable with one string column per distinct key. It makes two passes
    ''' over the same pieces: the first collects column names in first-seen order, and the second
    ''' fills one row per piece. All brackets, braces and double quotes are removed, so nested
    ''' arrays or objects are not handled and a value loses any quote or brace it held.
    ''' </summary>
    Private Function ConvertJSONToDataTable(ByVal jsonString As String) As System.Data.DataTable
        Dim dt As New System.Data.DataTable()

        ' Dropping every bracket leaves the objects side by side; for example
        ' [{"a":"1"},{"a":"2"}] becomes {"a":"1"},{"a":"2"}.
        Dim strippedString As String = jsonString.Replace("[", "").Replace("]", "")

        ' Splitting on the closing brace gives one piece per object plus a piece after the last
        ' brace; the example yields {"a":"1", then ,{"a":"2", then an empty string.
        Dim items As String() = strippedString.Split(New [Char]() {"}"c})

        ' tmp holds the column names in the order first seen, without duplicates.
        Dim tmp As List(Of String) = New List(Of String)()

        For Each item As String In items
            ' Removing the opening brace leaves the separating comma at the front, as in ,"a":"2";
            ' the split below then yields an empty first pair, which the Where filter drops.
            Dim rowstring As String = item.Replace("{", "").Replace("}", "")
            ' Splits at the commas outside the quoted keys and values, so a value may hold a comma.
            Dim keyvalues As String() = Regex.Split(rowstring, ",(?=(?:[^""]*""[^""]*"")*[^""]*$)").Where(Function(pair) pair <> "").ToArray()

            For Each keyvalue As String In keyvalues
                ' The key ends at the first colon. Substring stops one character before it to drop
                ' the key's closing quote, and the Replace removes the opening one. For "a":"1"
                ' the colon is at index 3, the substring is "a and the key is a.
                Try
                    Dim idx As Integer = keyvalue.IndexOf(":")
                    Dim key As String = keyvalue.Substring(0, idx - 1)
                    ' Quotes are removed before the duplicate test, so a key that appears in
                    ' several objects yields a single column.
                    If Not tmp.Contains(key.Replace("""", "")) Then tmp.Add(key.Replace("""", ""))
                Catch ex As Exception
                    Throw New Exception(String.Format("Error Parsing Column Name : {0}", keyvalue))
                End Try
            Next
        Next

        ' Columns are added by name only, which makes each one a string column.
        For Each column As String In tmp
            dt.Columns.Add(column)
        Next

        ' The second pass reuses items, so it sees exactly the pieces that produced the columns,
        ' including the empty trailing piece.
        For Each item As [String] In items
            Dim rowstring As String = item.Replace("{", "").Replace("}", "")
            ' This is the same split as in the first pass, so every key found here already exists
            ' as a column.
            Dim keyvalues As String() = Regex.Split(rowstring, ",(?=(?:[^""]*""[^""]*"")*[^""]*$)").Where(Function(pair) pair <> "").ToArray()
            ' NewRow gives a row with every column DBNull until a pair sets it, so a key missing
            ' from one object leaves that cell DBNull.
            Dim r As System.Data.DataRow = dt.NewRow()

            For Each keyvalue As [String] In keyvalues
                ' Errors in this pass are swallowed, so a pair that fails to parse leaves its cell
                ' empty and the row is still added.
                Try
                    Dim idx As Integer = keyvalue.IndexOf(":")
                    Dim key As [String] = keyvalue.Substring(0, idx - 1).Replace("""", "")
                    ' The value is everything after the first colon with all quotes removed, so a
                    ' value holding a colon keeps it, and "1" becomes 1.
                    Dim value As [String] = keyvalue.Substring(idx + 1).Replace("""", "")
                    r(key) = value
                Catch ex As Exception
                End Try
            Next

            ' Every piece adds a row, even one that held no pairs.
            dt.Rows.Add(r)
        Next

        ' The last row comes from the empty piece after the final closing brace and holds no
        ' values, so it is removed. Empty input still produces one empty piece and therefore one
        ' row, which this removes, returning a table with no rows and no columns.
        dt.Rows.RemoveAt(dt.Rows.Count - 1)
        Return dt
    End Function

    ''' <summary>
    ''' Looks up the registration for a company code and hardware pair through bverification and
    ''' returns every matching row under the key verification. It does not set globalDB. The JSON
    ''' property companycode carries the companyid column, so client and database names differ here.
    ''' No match returns {"verification":[]}.
    ''' </summary>
    <ScriptMethod(ResponseFormat:=ResponseFormat.Json, UseHttpGet:=False, XmlSerializeString:=False)> _
    <WebMethod()> _
    Public Function JVerification(ByVal companycode As String, ByVal hardware As String) As String
        Dim value As New List(Of Object)()
        Dim dictionaryData As Dictionary(Of String, List(Of Object)) = New Dictionary(Of String, List(Of Object))()
        ' bverification is used here, not the verification call the other methods use.
        Using rdr As SqlClient.SqlDataReader = clsAndroidWebService.bverification(companycode, hardware)
            While rdr.Read()
                ' bcompanyid and bterminalid are returned beside the plain ids, and every field is
                ' passed through unconverted.
                value.Add(New With {.value = rdr("value"), .companycode = rdr("companyid"), .hardwareid1 = rdr("hardwareid1"), .databasename = rdr("databasename"), .terminalid = rdr("terminalid"), .bcompanyid = rdr("bcompanyid"), .bterminalid = rdr("bterminalid")})
            End While
        End Using
        ' The key is added even when the list is empty, so the reply always holds a verification
        ' array.
        dictionaryData.Add("verification", value)
        constringmap = "MyConnectionStringECE"
        ' The method returns an already serialized string; the content type marks the response
        ' body as JSON text.
        Context.Response.ContentType = "application/json; charset=utf-8"
        Return New JavaScriptSerializer().Serialize(dictionaryData)
    End Function

    ''' <summary>
    ''' Registers a terminal through UploadTerminal and then returns the terminal values stored for
    ''' hardware1 under ULTerminal. Errors from either call are caught, so a failure still returns
    ''' the list: empty if UploadTerminal threw, and holding the rows read so far if the read failed
    ''' partway.
    ''' </summary>
    <ScriptMethod(ResponseFormat:=ResponseFormat.Json, UseHttpGet:=False, XmlSerializeString:=False)> _
    <WebMethod()> _
    Public Function JVerificationTerminal(ByVal companycode As String, ByVal hardware1 As String, ByVal hardware2 As String) As String
        Dim value As List(Of Object)
        Dim dictionaryData As Dictionary(Of String, List(Of Object))
        Dim databasename As String = ""
        Using rdr0 As SqlClient.SqlDataReader = clsAndroidWebService.verification(companycode, hardware1)
            While rdr0.Read()
                databasename = rdr0("databasename")
            End While
        End Using
        constringmap = "MyConnectionStringECE"

        ' UploadTerminal is an instance method, so an instance is created, while getMobileTerminal
        ' is called through the class name.
        Dim excla As New clsAndroidWebService()

        dictionaryData = New Dictionary(Of String, List(Of Object))()
        value = New List(Of Object)()
        Dim updateTerminal As String
        Context.Response.ContentType = "application/json; charset=utf-8"
        Try

            ' UploadTerminal runs before getMobileTerminal, so the read sees whatever the upload
            ' wrote.
            excla.UploadTerminal(companycode, hardware1, hardware2)
            Using rdr As SqlClient.SqlDataReader = clsAndroidWebService.getMobileTerminal(hardware1, companycode)
                While rdr.Read()
                    value.Add(New With {.value = rdr("terminal")})
                End While
            End Using
            updateTerminal = "Yes"
        Catch ex As Exception
            updateTerminal = "No"
        End Try
        dictionaryData.Add("ULTerminal", value)
        Return New JavaScriptSerializer().Serialize(dictionaryData)
    End Function

    ''' <summary>
    ''' Signs a user in on a terminal. It resolves the database, replaces terminalid with the
    ''' terminal recorded for hardware1 when one exists, passes terminal, hardware ids, user name
    ''' and encrypted password to UploadTerminalOnline, and then returns the rows from
    ''' exeAuthentication under ValReturn. Nothing here is caught, so any failure surfaces as a
    ''' service fault rather than a JSON answer.
    ''' </summary>
    <ScriptMethod(ResponseFormat:=ResponseFormat.Json, UseHttpGet:=False, XmlSerializeString:=False)> _
    <WebMethod()> _
    Public Function JAuthentication(ByVal companycode As String, ByVal hardware As String, ByVal username As String, ByVal userpass As String, ByVal dbname As String, ByVal terminalid As String, ByVal hardware1 As String, ByVal hardware2 As String) As String
        Dim value As New List(Of Object)()
        Dim dictionaryData As Dictionary(Of String, List(Of Object)) = New Dictionary(Of String, List(Of Object))()
        Dim password As String
        Dim excla As New clsAndroidWebService()
        Dim databasename As String = ""
        ' The device check uses hardware, while the terminal lookup below uses hardware1.
        Using rdr0 As SqlClient.SqlDataReader = clsAndroidWebService.verification(companycode, hardware)
            While rdr0.Read()
                databasename = rdr0("databasename")
            End While
        End Using
        constringmap = "MyConnectionStringECE"
        ' The caller's terminalid is only a fallback: when getMobileTerminal returns rows, the
        ' last row's terminal replaces it before it is used below.
        Using rdr04 As SqlClient.SqlDataReader = clsAndroidWebService.getMobileTerminal(hardware1, companycode)
            While rdr04.Read()
                terminalid = rdr04("terminal")
            End While
        End Using
        globalDB = databasename
        ' The password is encrypted the same way as in transact, and the encrypted text is what
        ' both UploadTerminalOnline and exeAuthentication receive.
        password = clsJCypher.StringCipher.Encrypt(userpass, "")
        excla.terminalid = terminalid
        excla.hardware1 = hardware1
        excla.hardware2 = hardware2
        excla.username = username
        excla.password = password
        ' UploadTerminalOnline takes no arguments; the properties set just above are how these
        ' values reach it, so they must be assigned first.
        excla.UploadTerminalOnline()
        ' exeAuthentication receives the possibly replaced terminalid and the encrypted password.
        Using rdr As SqlClient.SqlDataReader = clsAndroidWebService.exeAuthentication(companycode, username, password, terminalid)
            While rdr.Read()
                ' Values are passed through without ToString, so numbers, flags and ids keep the
                ' types the reader gives them.
                value.Add(New With {.valreturn = rdr("valreturn"), .paymentid = rdr("paymentid"), .invoiceid = rdr("invoiceid"), .companyid = rdr("companyid"), .terminalid = rdr("terminalid"), .branchid = rdr("branchid"), .branchname = rdr("branchname"), .warehouseid = rdr("warehouseid"), .warehousedescription = rdr("warehousedescription"), .employeeid = rdr("employeeid"), .isadmin = rdr("isadmin"), .companyname = rdr("companyname"), .address = rdr("address"), .telnum = rdr("telnum"), .vatreg = rdr("vatreg"), .owner = rdr("owner"), .customerid = rdr("customerid"), .localbranchwarehouseid = rdr("localbranchwarehouseid"), .DocnoSO = rdr("DocnoSO"), .DocnoCR = rdr("DocnoCR"), .DocnoCN = rdr("DocnoCN"), .DocnoPayment = rdr("DocnoPayment"), .DocNoCheckReplacement = rdr("DocNoCheckReplacement")})
            End While
        End Using
        ' ValReturn is always present; an empty array means exeAuthentication returned no rows.
        dictionaryData.Add("ValReturn", value)
        Context.Response.ContentType = "application/json; charset=utf-8"
        Return New JavaScriptSerializer().Serialize(dictionaryData)
    End Function

#Region "Download"

#Region "Product and Inventory"
    ''' <summary>
    ''' Returns the products for one branch under DLProd. price2 to price5 and itemclassid go
    ''' through ToString, so their nulls arrive as empty strings and their numbers as text, while
    ''' unitcost and price1 keep their reader types. This list lacks itemtaxid, which the product
    ''' lists in JDownloadDataOnLogIn and JDownloadProdAndInventory include.
    ''' </summary>
    <ScriptMethod(ResponseFormat:=ResponseFormat.Json, UseHttpGet:=False, XmlSerializeString:=False)> _
    <WebMethod()> _
    Public Function JDownloadProducts(ByVal companycode As String, ByVal hardware As String, ByVal branchid As Long) As String
        Dim value As New List(Of Object)()
        Dim dictionaryData As Dictionary(Of String, List(Of Object)) = New Dictionary(Of String, List(Of Object))()
        Dim serializer As JavaScriptSerializer = New JavaScriptSerializer()
        Dim databasename As String = ""
        ' Raising MaxJsonLength keeps a large product list from exceeding the serializer's default
        ' limit.
        serializer.MaxJsonLength = Int32.MaxValue
        Using rdr0 As SqlClient.SqlDataReader = clsAndroidWebService.verification(companycode, hardware)
            While rdr0.Read()
                databasename = rdr0("databasename")
            End While
        End Using
        constringmap = "MyConnectionStringECE"
        globalDB = databasename
        'get the products
        Using rdr As SqlClient.SqlDataReader = clsAndroidWebService.DownloadProducts(branchid)
            While rdr.Read()
                value.Add(New With {.itemcode = rdr("itemcode"), .itemdescription = rdr("itemdescription"), .itembarcode = rdr("itembarcode"), .brandname = rdr("brandname"), .genericname = rdr("genericname"), .unitdescription = rdr("unitdescription"), .unitcost = rdr("unitcost"), .price1 = rdr("price1"), .price2 = rdr("price2").ToString, .price3 = rdr("price3").ToString, .price4 = rdr("price4").ToString, .price5 = rdr("price5").ToString, .producttype = rdr("producttype"), .itemclassid = rdr("itemclassid").ToString})
            End While
        End Using
        dictionaryData.Add("DLProd", value)
        Context.Response.ContentType = "application/json; charset=utf-8"
        Return serializer.Serialize(dictionaryData)
    End Function

    ''' <summary>
    ''' Returns stock for one branch and warehouse under DLInv, one object per reader row with lot
    ''' number, expiry date as text, balance and unit cost. Unlike JGetInventory and
    ''' JDownloadProdAndInventory it does not call dumINV first.
    ''' </summary>
    <WebMethod()> _
    <ScriptMethod(ResponseFormat:=ResponseFormat.Json, UseHttpGet:=False, XmlSerializeString:=False)> _
    Public Function JDownloadInventory(ByVal companycode As String, ByVal hardware As String, ByVal branchid As Long, ByVal warehouseid As Long) As String
        Dim value As New List(Of Object)()
        Dim dictionaryData As Dictionary(Of String, List(Of Object)) = New Dictionary(Of String, List(Of Object))()
        Dim serializer As JavaScriptSerializer = New JavaScriptSerializer()
        Dim databasename As String = ""
        serializer.MaxJsonLength = Int32.MaxValue
        Using rdr0 As SqlClient.SqlDataReader = clsAndroidWebService.verification(companycode, hardware)
            While rdr0.Read()
                databasename = rdr0("databasename")
            End While
        End Using
        constringmap = "MyConnectionStringECE"
        globalDB = databasename
        'download inventory
        Using rdr1 As SqlClient.SqlDataReader = clsAndroidWebService.DownloadInventory(branchid, warehouseid)
            While rdr1.Read()
                ' expirydate is sent as text, while balance and unitcost keep their reader types.
                value.Add(New With {.branchid = rdr1("branchid"), .warehouseid = rdr1("warehouseid"), .itemcode = rdr1("itemcode"), .itemdescription = rdr1("itemdescription"), .itembarcode = rdr1("itembarcode"), .genericname = rdr1("genericname"), .brandname = rdr1("brandname"), .unitshortname = rdr1("unitshortname"), .lotno = rdr1("lotno"), .expirydate = rdr1("expirydate").ToString, .balance = rdr1("balance"), .unitcost = rdr1("unitcost")})
            End While
        End Using
        dictionaryData.Add("DLInv", value)

        Context.Response.ContentType = "application/json; charset=utf-8"
        Return serializer.Serialize(dictionaryData)
    End Function
#End Region

    ''' <summary>
    ''' Returns customers selected by dateupdated and employee id under DLCust. empid arrives as
    ''' text and is converted with CLng, so a non-numeric value throws before any row is read.
    ''' </summary>
    <ScriptMethod(ResponseFormat:=ResponseFormat.Json, UseHttpGet:=False, XmlSerializeString:=False)> _
    <WebMethod()> _
    Public Function JDownloadCustomers(ByVal companycode As String, ByVal hardware As String, ByVal dateupdated As String, ByVal empid As String, ByVal dbname As String) As String
        Dim value As List(Of Object)
        Dim dictionaryData As Dictionary(Of String, List(Of Object))
        value = New List(Of Object)()
        dictionaryData = New Dictionary(Of String, List(Of Object))()

        Dim databasename As String = ""
        Using rdr0 As SqlClient.SqlDataReader = clsAndroidWebService.verification(companycode, hardware)
            While rdr0.Read()
                databasename = rdr0("databasename")
            End While
        End Using
        constringmap = "MyConnectionStringECE"
        globalDB = databasename

        'get customers
        Using rdr As SqlClient.SqlDataReader = clsAndroidWebService.DownloadCustomers(dateupdated, CLng(empid))
            While rdr.Read()
                ' The bit columns blocked and isactive become "1" or "0": CInt of a VB True is -1
                ' and multiplying by -1 gives 1, while False stays 0. A null in either column
                ' makes CInt throw.
                value.Add(New With {.customerid = rdr("customerid"), .companyname = rdr("companyname"), .businesstypeid = rdr("businesstypeid"), .firstname = rdr("firstname"), .middlename = rdr("middlename"), .lastname = rdr("lastname"), .birthdate = rdr("birthdate").ToString, .gender = rdr("gender"), .address = rdr("address"), .city = rdr("city"), .zipcode = rdr("zipcode"), .tinno = rdr("tinno"), .oscapwdno = rdr("oscapwdno"), .phoneno = rdr("phoneno"), .fax = rdr("fax"), .mobileno = rdr("mobileno"), .email = rdr("email"), .paymentmodeid = rdr("paymentmodeid"), .creditlimit = rdr("creditlimit"), .pricereferenceid = rdr("pricereferenceid"), .blocked = (CInt(rdr("blocked")) * -1).ToString, .areaid = rdr("areaid"), .isactive = (CInt(rdr("isactive")) * -1).ToString(), .updatedbyid = rdr("updatedbyid"), .dateupdated = rdr("dateupdated").ToString})
            End While
        End Using
        dictionaryData.Add("DLCust", value)
        Context.Response.ContentType = "application/json; charset=utf-8"
        ' This serializer keeps its default MaxJsonLength, so a customer list longer than that
        ' limit makes Serialize throw, unlike the methods that raise the limit to Int32.MaxValue.
        Dim serializer As JavaScriptSerializer = New JavaScriptSerializer()
        Return serializer.Serialize(dictionaryData)
    End Function

    ''' <summary>
    ''' Returns cash disbursements under DLCashDisbursement and cash flows under DLCashFlow for one
    ''' branch and warehouse, with every date converted to text. Both reads pass warehouseid before
    ''' branchid, the reverse of most other download calls, and JDownloadDataOnLogIn uses the same
    ''' order for these two calls. The serializer keeps its default length limit.
    ''' </summary>
    <WebMethod()> _
    <ScriptMethod(ResponseFormat:=ResponseFormat.Json, UseHttpGet:=False, XmlSerializeString:=False)> _
    Public Function JDownloadCashDisbursement(ByVal companycode As String, ByVal hardware As String, ByVal empid As String, ByVal branchid As Long, ByVal warehouseid As Long, ByVal dbname As String) As String
        Dim value2 As List(Of Object), dictionaryData As Dictionary(Of String, List(Of Object))
        Dim value As New List(Of Object)()
        dictionaryData = New Dictionary(Of String, List(Of Object))()
        Dim databasename As String = ""
        Using rdr0 As SqlClient.SqlDataReader = clsAndroidWebService.verification(companycode, hardware)
            While rdr0.Read()
                databasename = rdr0("databasename")
            End While
        End Using
        constringmap = "MyConnectionStringECE"
        globalDB = databasename
        'get cash disbursement
        Using rdr As SqlClient.SqlDataReader = clsAndroidWebService.DownloadCashDisbursement(warehouseid, branchid)
            While rdr.Read()
                ' expenseid goes through ToString, so a null expense arrives as an empty string,
                ' while vendorid and panelid keep their reader values.
                value.Add(New With {.cdid = rdr("cdid"), .cddate = rdr("cddate").ToString, .vendorid = rdr("vendorid"), .expenseid = rdr("expenseid").ToString(), .vat = rdr("vat"), .refinvoice = rdr("refinvoice"), .amount = rdr("amount"), .panelid = rdr("panelid"), .comment = rdr("comment"), .actualdate = rdr("actualdate").ToString(), .status = rdr("status"), .createdbyid = rdr("createdbyid"), .datecreated = rdr("datecreated").ToString(), .approvedby = rdr("approvedby"), .dateapproved = rdr("dateapproved").ToString(), .updatedby = rdr("updatedby"), .dateupdated = rdr("dateupdated").ToString()})
            End While
        End Using
        ' Each list is added under its key as soon as its reader closes, before the next query
        ' starts.
        dictionaryData.Add("DLCashDisbursement", value)
        value2 = New List(Of Object)()
        Using rdr1 As SqlClient.SqlDataReader = clsAndroidWebService.DownloadCashflows(warehouseid, branchid)
            While rdr1.Read()
                value2.Add(New With {.cashinid = rdr1("cashinid"), .transno = rdr1("transno"), .panelid = rdr1("panelid"), .cashindate = rdr1("cashindate").ToString(), .amount = rdr1("amount"), .transtype = rdr1("transtype"), .comment = rdr1("comment"), .status = rdr1("status"), .createdbyid = rdr1("createdbyid"), .datecreated = rdr1("datecreated").ToString(), .approvedby = rdr1("approvedby"), .dateapproved = rdr1("dateapproved").ToString(), .updatedby = rdr1("updatedby"), .dateupdated = rdr1("dateupdated").ToString()})
            End While
        End Using
        dictionaryData.Add("DLCashFlow", value2)
        Context.Response.ContentType = "application/json; charset=utf-8"
        Dim serializer As JavaScriptSerializer = New JavaScriptSerializer()
        Return serializer.Serialize(dictionaryData)
    End Function

    ''' <summary>
    ''' Returns invoice data under DLTrans, filtered by branch, warehouse, dateupdated and empid.
    ''' Each object mixes invoice-level fields such as docno and invoiceamount with item-level
    ''' fields such as itemcode, lotno, qty and price.
    ''' </summary>
    <ScriptMethod(ResponseFormat:=ResponseFormat.Json, UseHttpGet:=False, XmlSerializeString:=False)> _
    <WebMethod()> _
    Public Function JDownloadTransactions(ByVal companycode As String, ByVal hardware As String, ByVal branchid As Long, ByVal warehouseid As Long, ByVal dateupdated As String, ByVal dbname As String, ByVal empid As String) As String
        Dim dictionaryData As Dictionary(Of String, List(Of Object))
        Dim value As List(Of Object)
        value = New List(Of Object)()
        dictionaryData = New Dictionary(Of String, List(Of Object))()
        Dim databasename As String = ""
        Using rdr0 As SqlClient.SqlDataReader = clsAndroidWebService.verification(companycode, hardware)
            While rdr0.Read()
                databasename = rdr0("databasename")
            End While
        End Using
        constringmap = "MyConnectionStringECE"
        globalDB = databasename
        'download transaction
        Using rdr As SqlClient.SqlDataReader = clsAndroidWebService.DownloadTransactions(branchid, warehouseid, dateupdated, empid)
            While rdr.Read()
                ' forapproval, ispurchaseorder, partialdelivery, isvoid and isadjusted turn from
                ' VB Booleans into "1" or "0" through the CInt times -1 step; dates become text
                ' and the other fields keep their reader types.
                value.Add(New With {.invoicebranchid = rdr("invoicebranchid"), .customershiptoid = rdr("customershiptoid"), .custrefno = rdr("custrefno"), .invoiceid = rdr("invoiceid"), .invoicedate = rdr("invoicedate").ToString(), .branchid = rdr("branchid"), .warehouseid = rdr("warehouseid"), .terminalid = rdr("terminalid"), .customerid = rdr("customerid"), .docno = rdr("docno"), .dateposted = rdr("dateposted").ToString(), .docdate = rdr("docdate").ToString(), .datedue = rdr("datedue").ToString(), .transtype = rdr("transtype"), .status = rdr("status"), .forapproval = (CInt(rdr("forapproval")) * -1).ToString(), .syncstatus = rdr("syncstatus"), .cmtypeid = rdr("cmtypeid"), .memo = rdr("memo"), .areaid = rdr("areaid"), .pricereferenceid = rdr("pricereferenceid"), .paymentmodeid = rdr("paymentmodeid"), .shippingtypeid = rdr("shippingtypeid"), .ispurchaseorder = (CInt(rdr("ispurchaseorder")) * -1).ToString, .partialdelivery = (CInt(rdr("partialdelivery")) * -1).ToString, .invoiceamount = rdr("invoiceamount"), .freightcharge = rdr("freightcharge"), .subtotaldiscountamt = rdr("subtotaldiscountamt"), .itemcode = rdr("itemcode"), .lotno = rdr("lotno"), .expiry = rdr("expiry").ToString(), .qty = rdr("qty"), .unitcost = rdr("unitcost"), .price = rdr("price"), .discounttypeid = rdr("discounttypeid"), .discountpercent = rdr("discountpercent"), .itemtaxid = rdr("itemtaxid"), .taxpercent = rdr("taxpercent"), .isvoid = (CInt(rdr("isvoid")) * -1).ToString, .trauthorizationid = rdr("trauthorizationid"), .authorizationid = rdr("authorizationid"), .dateauthorized = rdr("dateauthorized").ToString(), .subtotaldisc = rdr("subtotaldisc"), .sc_pwddiscountpercent = rdr("sc_pwddiscountpercent"), .sc_pwd = rdr("sc_pwd"), .isadjusted = (CInt(rdr("isadjusted")) * -1).ToString, .detailstatus = rdr("detailstatus"), .refinvoicedetailsid = rdr("refinvoicedetailsid"), .servedquantity = rdr("servedquantity"), .salesrepid = rdr("salesrepid"), .collectorid = rdr("collectorid"), .cashierid = rdr("cashierid"), .datecreated = rdr("datecreated").ToString(), .updatedbyid = rdr("updatedbyid"), .dateupdated = rdr("dateupdated").ToString()})
            End While
        End Using
        dictionaryData.Add("DLTrans", value)

        Dim serializer As JavaScriptSerializer = New JavaScriptSerializer()
        ' The full limit is raised because each object carries over fifty fields, so the reply
        ' grows quickly with the row count.
        serializer.MaxJsonLength = Int32.MaxValue
        Context.Response.ContentType = "application/json; charset=utf-8"
        Return serializer.Serialize(dictionaryData)
    End Function

    ''' <summary>
    ''' Same output as JDownloadTransactions, including the DLTrans key and the field set, but the
    ''' query also filters by transtype, so both replies can be parsed by the same client code.
    ''' </summary>
    <ScriptMethod(ResponseFormat:=ResponseFormat.Json, UseHttpGet:=False, XmlSerializeString:=False)> _
    <WebMethod()> _
    Public Function JDownloadTransactionPertype(ByVal companycode As String, ByVal hardware As String, ByVal branchid As Long, ByVal warehouseid As Long, ByVal dateupdated As String, ByVal dbname As String, ByVal empid As String, ByVal transtype As String) As String
        Dim dictionaryData As Dictionary(Of String, List(Of Object))
        Dim value As List(Of Object)
        value = New List(Of Object)()
        dictionaryData = New Dictionary(Of String, List(Of Object))()
        Dim databasename As String = ""
        Using rdr0 As SqlClient.SqlDataReader = clsAndroidWebService.verification(companycode, hardware)
            While rdr0.Read()
                databasename = rdr0("databasename")
            End While
        End Using
        constringmap = "MyConnectionStringECE"
        globalDB = databasename
        'download transaction
        Using rdr As SqlClient.SqlDataReader = clsAndroidWebService.DownloadTransactionsPertype(branchid, warehouseid, dateupdated, empid, transtype)
            While rdr.Read()
                value.Add(New With {.invoicebranchid = rdr("invoicebranchid"), .customershiptoid = rdr("customershiptoid"), .custrefno = rdr("custrefno"), .invoiceid = rdr("invoiceid"), .invoicedate = rdr("invoicedate").ToString(), .branchid = rdr("branchid"), .warehouseid = rdr("warehouseid"), .terminalid = rdr("terminalid"), .customerid = rdr("customerid"), .docno = rdr("docno"), .dateposted = rdr("dateposted").ToString(), .docdate = rdr("docdate").ToString(), .datedue = rdr("datedue").ToString(), .transtype = rdr("transtype"), .status = rdr("status"), .forapproval = (CInt(rdr("forapproval")) * -1).ToString(), .syncstatus = rdr("syncstatus"), .cmtypeid = rdr("cmtypeid"), .memo = rdr("memo"), .areaid = rdr("areaid"), .pricereferenceid = rdr("pricereferenceid"), .paymentmodeid = rdr("paymentmodeid"), .shippingtypeid = rdr("shippingtypeid"), .ispurchaseorder = (CInt(rdr("ispurchaseorder")) * -1).ToString, .partialdelivery = (CInt(rdr("partialdelivery")) * -1).ToString, .invoiceamount = rdr("invoiceamount"), .freightcharge = rdr("freightcharge"), .subtotaldiscountamt = rdr("subtotaldiscountamt"), .itemcode = rdr("itemcode"), .lotno = rdr("lotno"), .expiry = rdr("expiry").ToString(), .qty = rdr("qty"), .unitcost = rdr("unitcost"), .price = rdr("price"), .discounttypeid = rdr("discounttypeid"), .discountpercent = rdr("discountpercent"), .itemtaxid = rdr("itemtaxid"), .taxpercent = rdr("taxpercent"), .isvoid = (CInt(rdr("isvoid")) * -1).ToString, .trauthorizationid = rdr("trauthorizationid"), .authorizationid = rdr("authorizationid"), .dateauthorized = rdr("dateauthorized").ToString(), .subtotaldisc = rdr("subtotaldisc"), .sc_pwddiscountpercent = rdr("sc_pwddiscountpercent"), .sc_pwd = rdr("sc_pwd"), .isadjusted = (CInt(rdr("isadjusted")) * -1).ToString, .detailstatus = rdr("detailstatus"), .refinvoicedetailsid = rdr("refinvoicedetailsid"), .servedquantity = rdr("servedquantity"), .salesrepid = rdr("salesrepid"), .collectorid = rdr("collectorid"), .cashierid = rdr("cashierid"), .datecreated = rdr("datecreated").ToString(), .updatedbyid = rdr("updatedbyid"), .dateupdated = rdr("dateupdated").ToString()})
            End While
        End Using
        dictionaryData.Add("DLTrans", value)

        Dim serializer As JavaScriptSerializer = New JavaScriptSerializer()
        serializer.MaxJsonLength = Int32.MaxValue
        Context.Response.ContentType = "application/json; charset=utf-8"
        Return serializer.Serialize(dictionaryData)
    End Function

    ''' <summary>
    ''' Like JDownloadTransactions but read through DownloadInvoices, without the syncstatus field,
    ''' and with a side effect: each row read is passed by its invoicebranchid to updateDLInvoices.
    ''' The serializer keeps its default length limit.
    ''' </summary>
    <ScriptMethod(ResponseFormat:=ResponseFormat.Json, UseHttpGet:=False, XmlSerializeString:=False)> _
    <WebMethod()> _
    Public Function JDownloadInvoices(ByVal companycode As String, ByVal hardware As String, ByVal branchid As Long, ByVal warehouseid As Long, ByVal dateupdated As String, ByVal dbname As String, ByVal empid As String) As String
        Dim dictionaryData As Dictionary(Of String, List(Of Object))
        Dim value As List(Of Object)
        value = New List(Of Object)()
        dictionaryData = New Dictionary(Of String, List(Of Object))()
        ' One instance serves every updateDLInvoices call; only minvoicebranchid changes between
        ' calls.
        Dim excl As New clsAndroidWebService()
        Dim databasename As String = ""
        Using rdr0 As SqlClient.SqlDataReader = clsAndroidWebService.verification(companycode, hardware)
            While rdr0.Read()
                databasename = rdr0("databasename")
            End While
        End Using
        constringmap = "MyConnectionStringECE"
        globalDB = databasename
        'download transaction
        Using rdr As SqlClient.SqlDataReader = clsAndroidWebService.DownloadInvoices(branchid, warehouseid, dateupdated, empid)
            While rdr.Read()
                value.Add(New With {.invoicebranchid = rdr("invoicebranchid"), .customershiptoid = rdr("customershiptoid"), .custrefno = rdr("custrefno"), .invoiceid = rdr("invoiceid"), .invoicedate = rdr("invoicedate").ToString(), .branchid = rdr("branchid"), .warehouseid = rdr("warehouseid"), .terminalid = rdr("terminalid"), .customerid = rdr("customerid"), .docno = rdr("docno"), .dateposted = rdr("dateposted").ToString(), .docdate = rdr("docdate").ToString(), .datedue = rdr("datedue").ToString(), .transtype = rdr("transtype"), .status = rdr("status"), .forapproval = (CInt(rdr("forapproval")) * -1).ToString(), .cmtypeid = rdr("cmtypeid"), .memo = rdr("memo"), .areaid = rdr("areaid"), .pricereferenceid = rdr("pricereferenceid"), .paymentmodeid = rdr("paymentmodeid"), .shippingtypeid = rdr("shippingtypeid"), .ispurchaseorder = (CInt(rdr("ispurchaseorder")) * -1).ToString, .partialdelivery = (CInt(rdr("partialdelivery")) * -1).ToString, .invoiceamount = rdr("invoiceamount"), .freightcharge = rdr("freightcharge"), .subtotaldiscountamt = rdr("subtotaldiscountamt"), .itemcode = rdr("itemcode"), .lotno = rdr("lotno"), .expiry = rdr("expiry").ToString(), .qty = rdr("qty"), .unitcost = rdr("unitcost"), .price = rdr("price"), .discounttypeid = rdr("discounttypeid"), .discountpercent = rdr("discountpercent"), .itemtaxid = rdr("itemtaxid"), .taxpercent = rdr("taxpercent"), .isvoid = (CInt(rdr("isvoid")) * -1).ToString, .trauthorizationid = rdr("trauthorizationid"), .authorizationid = rdr("authorizationid"), .dateauthorized = rdr("dateauthorized").ToString(), .subtotaldisc = rdr("subtotaldisc"), .sc_pwddiscountpercent = rdr("sc_pwddiscountpercent"), .sc_pwd = rdr("sc_pwd"), .isadjusted = (CInt(rdr("isadjusted")) * -1).ToString(), .detailstatus = rdr("detailstatus"), .refinvoicedetailsid = rdr("refinvoicedetailsid"), .servedquantity = rdr("servedquantity"), .salesrepid = rdr("salesrepid"), .collectorid = rdr("collectorid"), .cashierid = rdr("cashierid"), .datecreated = rdr("datecreated").ToString(), .updatedbyid = rdr("updatedbyid"), .dateupdated = rdr("dateupdated").ToString()})
                ' updateDLInvoices runs inside the read loop, while the reader is still open, once
                ' per row read, so an invoice appearing in several rows is passed several times.
                ' If it throws, the method ends without a JSON reply.
                excl.minvoicebranchid = rdr("invoicebranchid")
                excl.updateDLInvoices()
            End While
        End Using
        dictionaryData.Add("DLTrans", value)
        Context.Response.ContentType = "application/json; charset=utf-8"
        Dim serializer As JavaScriptSerializer = New JavaScriptSerializer()
        Return serializer.Serialize(dictionaryData)
    End Function

    ''' <summary>
    ''' Returns three lists for the same filter: payment headers under DLPayment, their checks under
    ''' DLPaymentCheck and per-invoice amounts under DLPaymentDetails. Every object in all three
    ''' carries paymentbranchid. The serializer keeps its default length limit.
    ''' </summary>
    <ScriptMethod(ResponseFormat:=ResponseFormat.Json, UseHttpGet:=False, XmlSerializeString:=False)> _
    <WebMethod()> _
    Public Function JDownloadPayment(ByVal companycode As String, ByVal hardware As String, ByVal terminalid As String, ByVal branchid As Long, ByVal warehouseid As Long, ByVal dateupdated As String, ByVal dbname As String, ByVal empid As String) As String
        Dim dictionaryData As Dictionary(Of String, List(Of Object))
        Dim value As List(Of Object)
        value = New List(Of Object)()
        dictionaryData = New Dictionary(Of String, List(Of Object))()
        Dim value1, value2 As List(Of Object)
        Dim databasename As String = ""
        Using rdr0 As SqlClient.SqlDataReader = clsAndroidWebService.verification(companycode, hardware)
            While rdr0.Read()
                databasename = rdr0("databasename")
            End While
        End Using
        constringmap = "MyConnectionStringECE"
        globalDB = databasename

        'download payment
        Using rdr As SqlClient.SqlDataReader = clsAndroidWebService.DownloadPayment(branchid, warehouseid, dateupdated, empid)
            While rdr.Read()
                ' isvoid and syncstatus become "1" or "0" through the CInt times -1 step, while
                ' cash, check and change keep their reader types.
                value.Add(New With {.paymentbranchid = rdr("paymentbranchid"), .paymentid = rdr("paymentid"), .branchid = rdr("branchid"), .terminalid = rdr("terminalid"), .transno = rdr("transno"), .orno = rdr("orno"), .dateposted = rdr("dateposted").ToString, .datedue = rdr("datedue").ToString(), .dateofdoc = rdr("dateofdoc").ToString(), .datepaid = rdr("datepaid").ToString(), .cashierid = rdr("cashierid"), .customerid = rdr("customerid"), .cash = rdr("cash"), .check = rdr("check"), .change = rdr("change"), .transtype = rdr("transtype"), .memo = rdr("memo"), .isvoid = (CInt(rdr("isvoid")) * -1).ToString(), .updatedbyid = rdr("updatedbyid"), .dateupdated = rdr("dateupdated").ToString(), .syncstatus = (CInt(rdr("syncstatus")) * -1).ToString(), .status = rdr("status")})
            End While
        End Using
        dictionaryData.Add("DLPayment", value)

        value1 = New List(Of Object)()
        Using rdr1 As SqlClient.SqlDataReader = clsAndroidWebService.DownloadPaymentCheck(branchid, warehouseid, dateupdated, empid)
            While rdr1.Read()
                value1.Add(New With {.paymentcheckid = rdr1("paymentcheckid"), .checkno = rdr1("checkno"), .amount = rdr1("amount"), .checkdate = rdr1("checkdate").ToString(), .bankno = rdr1("bankno"), .paymentbranchid = rdr1("paymentbranchid"), .replacedcheckdate = rdr1("replacedcheckdate").ToString(), .replacedchecknumber = rdr1("replacedchecknumber"), .editdate = rdr1("editdate").ToString(), .memo = rdr1("memo"), .status = rdr1("status"), .accountno = rdr1("accountno")})
            End While
        End Using
        dictionaryData.Add("DLPaymentCheck", value1)

        value2 = New List(Of Object)()
        Using rdr2 As SqlClient.SqlDataReader = clsAndroidWebService.DownloadPaymentDetails(branchid, warehouseid, dateupdated, empid)
            While rdr2.Read()
                value2.Add(New With {.paymentbranchid = rdr2("paymentbranchid"), .paymentdetailid = rdr2("paymentdetailid"), .invoicebranchid = rdr2("invoicebranchid"), .paidamount = rdr2("paidamount"), .invoiceamount = rdr2("invoiceamount"), .invoicebalance = rdr2("invoicebalance")})
            End While
        End Using
        dictionaryData.Add("DLPaymentDetails", value2)


        Context.Response.ContentType = "application/json; charset=utf-8"
        Dim serializer As JavaScriptSerializer = New JavaScriptSerializer()
        Return serializer.Serialize(dictionaryData)
    End Function


    ''' <summary>
    ''' Bundles twenty lists that a client loads after sign-in into one reply, each under its own
    ''' key, from employees and reference tables through payments, customers, products and
    ''' inventory. The reads run one after another once globalDB is set, and nothing is caught, so a
    ''' failure in any of them ends the call without a reply.
    ''' </summary>
    <ScriptMethod(ResponseFormat:=ResponseFormat.Json, UseHttpGet:=False, XmlSerializeString:=False)> _
    <WebMethod()> _
    Public Function JDownloadDataOnLogIn(ByVal companycode As String, ByVal hardware As String, ByVal branchid As Long, ByVal warehouseid As Long, ByVal dateupdated As String, ByVal dbname As String, ByVal empid As String) As String
        Dim value As New List(Of Object)()
        Dim dictionaryData As Dictionary(Of String, List(Of Object)) = New Dictionary(Of String, List(Of Object))()
        Dim serializer As JavaScriptSerializer = New JavaScriptSerializer()
        ' One serializer with the raised limit writes all twenty lists together, which can be much
        ' larger than any single download.
        serializer.MaxJsonLength = Int32.MaxValue
        Dim databasename As String = ""
        Using rdr0 As SqlClient.SqlDataReader = clsAndroidWebService.verification(companycode, hardware)
            While rdr0.Read()
                databasename = rdr0("databasename")
            End While
        End Using
        constringmap = "MyConnectionStringECE"
        globalDB = databasename

        'download employees
        Using rdr As SqlClient.SqlDataReader = clsAndroidWebService.DownloadEmployees(branchid, warehouseid)
            While rdr.Read()
                value.Add(New With {.employeeid = rdr("employeeid"), .firstname = rdr("firstname"), .middlename = rdr("middlename"), .lastname = rdr("lastname"), .birthdate = rdr("birthdate").ToString(), .gender = rdr("gender"), .address = rdr("address"), .contactno = rdr("contactno"), .employeetypeid = rdr("employeetypeid"), .designation = rdr("designation"), .email = rdr("email"), .isactive = (CInt(rdr("isactive")) * -1).ToString(), .updatedbyid = rdr("updatedbyid"), .dateupdated = rdr("dateupdated").ToString()})
            End While
        End Using
        dictionaryData.Add("DLEmp", value)

        'download warehouses
        Dim value0 As New List(Of Object)()
        ' Warehouses are selected by warehouseid alone; branchid is not passed.
        Using rdr04 As SqlClient.SqlDataReader = clsAndroidWebService.DownloadWarehouses(warehouseid)
            While rdr04.Read()
                value0.Add(New With {.warehouseid = rdr04("warehouseid"), .warehousedescription = rdr04("warehousedescription"), .defaultsourcewarehouse = rdr04("defaultsourcewarehouse"), .isactive = (CInt(rdr04("isactive")) * -1).ToString, .isdefault = (CInt(rdr04("isdefault")) * -1).ToString, .updatedbyid = rdr04("updatedbyid"), .dateupdated = rdr04("dateupdated").ToString})
            End While
        End Using
        dictionaryData.Add("DLWar", value0)

        'download bank
        Dim value1 As New List(Of Object)()
        ' Banks, taxes, credit memo types and areas are filtered by dateupdated, while discounts,
        ' employee types, business styles and payment modes are read in full.
        Using rdr1 As SqlClient.SqlDataReader = clsAndroidWebService.DownloadBanks(dateupdated)
            While rdr1.Read()
                ' Here isactive and isdefault keep their reader type instead of the "1" or "0"
                ' text used for warehouses, so the same kind of flag reaches the client in
                ' different forms across lists.
                value1.Add(New With {.bankno = rdr1("bankno"), .bank = rdr1("bank"), .bankcode = rdr1("bankcode"), .address = rdr1("address"), .memo = rdr1("memo"), .isactive = rdr1("isactive"), .isdefault = rdr1("isdefault"), .updatedbyid = rdr1("updatedbyid"), .updateddate = rdr1("updateddate").ToString})
            End While
        End Using
        dictionaryData.Add("DLbank", value1)

        'download tax
        Dim value5 As New List(Of Object)()
        Using rdr21 As SqlClient.SqlDataReader = clsAndroidWebService.DownloadItemTax(dateupdated)
            While rdr21.Read()
                ' datecreated is not passed through ToString; a date left like this is written by
                ' JavaScriptSerializer in its \/Date(milliseconds)\/ form, not the text form the
                ' other date fields get.
                value5.Add(New With {.itemtaxid = rdr21("itemtaxid"), .description = rdr21("description"), .taxpercent = rdr21("taxpercent"), .isactive = rdr21("isactive"), .isdefault = rdr21("isdefault"), .createdbyid = rdr21("createdbyid"), .datecreated = rdr21("datecreated")})
            End While
        End Using
        dictionaryData.Add("DLtax", value5)

        'download discount
        Dim value6 As New List(Of Object)()
        Using rdr22 As SqlClient.SqlDataReader = clsAndroidWebService.DownloadDiscountTypes()
            While rdr22.Read()
                ' dateupdated is likewise left unconverted here, so it takes the serializer's date
                ' form if it holds a date.
                value6.Add(New With {.discounttypeid = rdr22("discounttypeid"), .discountname = rdr22("discountname"), .defaultdiscountpercent = rdr22("defaultdiscountpercent"), .taxexempted = rdr22("taxexempted"), .reason = rdr22("reason"), .isactive = rdr22("isactive"), .isdefault = rdr22("isdefault"), .updatedbyid = rdr22("updatedbyid"), .dateupdated = rdr22("dateupdated")})
            End While
        End Using
        dictionaryData.Add("DLdiscount", value6)

        'download cmtype
        Dim value7 As New List(Of Object)()
        Using rdr23 As SqlClient.SqlDataReader = clsAndroidWebService.DownloadCMTypes(dateupdated)
            While rdr23.Read()
                value7.Add(New With {.cmtypeid = rdr23("cmtypeid"), .cmtypecode = rdr23("cmtypecode"), .cmtype = rdr23("cmtype"), .isactive = (CInt(rdr23("isactive")) * -1).ToString, .isdefault = (CInt(rdr23("isdefault")) * -1).ToString, .updatedbyid = rdr23("updatedbyid"), .dateupdated = rdr23("dateupdated").ToString})
            End While
        End Using
        dictionaryData.Add("DLCMType", value7)

        'download area
        Dim value8 As New List(Of Object)()
        ' Areas are filtered by both dateupdated and empid.
        Using rdr24 As SqlClient.SqlDataReader = clsAndroidWebService.DownloadArea(dateupdated, empid)
            While rdr24.Read()
                value8.Add(New With {.areaid = rdr24("areaid"), .areaname = rdr24("areaname"), .isactive = (CInt(rdr24("isactive")) * -1).ToString, .updatedbyid = rdr24("updatedbyid"), .dateupdated = rdr24("dateupdated").ToString})
            End While
        End Using
        dictionaryData.Add("DLArea", value8)

        'download employee type
        Dim value9 As New List(Of Object)()
        Using rdr25 As SqlClient.SqlDataReader = clsAndroidWebService.DownloadEmployeeTypes()
            While rdr25.Read()
                value9.Add(New With {.employeetypeid = rdr25("employeetypeid"), .description = rdr25("description"), .isactive = rdr25("isactive"), .isdefault = rdr25("isdefault"), .updatedbyid = rdr25("updatedbyid"), .dateupdated = rdr25("dateupdated").ToString})
            End While
        End Using
        dictionaryData.Add("DLEmpT", value9)

        'download business style
        Dim value10 As New List(Of Object)()
        Using rdr26 As SqlClient.SqlDataReader = clsAndroidWebService.DownloadBusinessTypes()
            While rdr26.Read()
                value10.Add(New With {.businessstyleid = rdr26("businessstyleid"), .businesstyle = rdr26("businesstyle"), .isactive = rdr26("isactive"), .isdefault = rdr26("isdefault"), .createdbyid = rdr26("createdbyid"), .datecreated = rdr26("datecreated").ToString, .updatedbyid = rdr26("updatedbyid"), .dateupdated = rdr26("dateupdated").ToString})
            End While
        End Using
        dictionaryData.Add("DLBusinessStyle", value10)

        'download vendor
        Dim value2 As New List(Of Object)()
        Using rdr01 As SqlClient.SqlDataReader = clsAndroidWebService.DownloadVendors(branchid, warehouseid)
            While rdr01.Read()
                ' Vendor fields use the names updateby and dateupdate, not updatedby and
                ' dateupdated as elsewhere, and the client receives them as written.
                value2.Add(New With {.vendorid = rdr01("vendorid"), .vendorname = rdr01("vendorname"), .address = rdr01("address"), .telephone = rdr01("telephone"), .vatno = rdr01("vatno"), .isdefault = rdr01("isdefault"), .createdbyid = rdr01("createdbyid"), .datecreated = rdr01("datecreated").ToString(), .approvedby = rdr01("approvedby"), .dateapproved = rdr01("dateapproved").ToString(), .updateby = rdr01("updateby"), .dateupdate = rdr01("dateupdate").ToString(), .status = rdr01("status")})
            End While
        End Using
        dictionaryData.Add("DLVendor", value2)

        Dim value18 As New List(Of Object)()
        ' Cash flows and cash disbursements use the same calls, argument order and fields as
        ' JDownloadCashDisbursement.
        Using rdr8 As SqlClient.SqlDataReader = clsAndroidWebService.DownloadCashflows(warehouseid, branchid)
            While rdr8.Read()
                value18.Add(New With {.cashinid = rdr8("cashinid"), .transno = rdr8("transno"), .panelid = rdr8("panelid"), .cashindate = rdr8("cashindate").ToString(), .amount = rdr8("amount"), .transtype = rdr8("transtype"), .comment = rdr8("comment"), .status = rdr8("status"), .createdbyid = rdr8("createdbyid"), .datecreated = rdr8("datecreated").ToString(), .approvedby = rdr8("approvedby"), .dateapproved = rdr8("dateapproved").ToString(), .updatedby = rdr8("updatedby"), .dateupdated = rdr8("dateupdated").ToString()})
            End While
        End Using
        dictionaryData.Add("DLCashFlow", value18)

        'download cash disbursement
        Dim value11 As New List(Of Object)()
        Using rdr27 As SqlClient.SqlDataReader = clsAndroidWebService.DownloadCashDisbursement(warehouseid, branchid)
            While rdr27.Read()
                value11.Add(New With {.cdid = rdr27("cdid"), .cddate = rdr27("cddate").ToString, .vendorid = rdr27("vendorid"), .expenseid = rdr27("expenseid").ToString(), .vat = rdr27("vat"), .refinvoice = rdr27("refinvoice"), .amount = rdr27("amount"), .panelid = rdr27("panelid"), .comment = rdr27("comment"), .actualdate = rdr27("actualdate").ToString(), .status = rdr27("status"), .createdbyid = rdr27("createdbyid"), .datecreated = rdr27("datecreated").ToString(), .approvedby = rdr27("approvedby"), .dateapproved = rdr27("dateapproved").ToString(), .updatedby = rdr27("updatedby"), .dateupdated = rdr27("dateupdated").ToString()})
            End While
        End Using
        dictionaryData.Add("DLCashDisbursement", value11)

        'download expense type
        Dim value7a As New List(Of Object)()
        ' Expense types, like vendors, are filtered by branch and warehouse.
        Using rdr3 As SqlClient.SqlDataReader = clsAndroidWebService.DownloadExpenseTypes(branchid, warehouseid)
            While rdr3.Read()
                value7a.Add(New With {.expenseid = rdr3("expenseid"), .expensetype = rdr3("expensetype"), .isdefault = rdr3("isdefault"), .createdbyid = rdr3("createdbyid"), .datecreated = rdr3("datecreated").ToString(), .approvedby = rdr3("approvedby"), .dateapproved = rdr3("dateapproved").ToString(), .updatedbyid = rdr3("updatedbyid"), .dateupdated = rdr3("dateupdated").ToString(), .status = rdr3("status")})
            End While
        End Using
        dictionaryData.Add("DLExpenseType", value7a)

        'download paymentmode 
        Dim value3 As New List(Of Object)()
        Using rdr1a As SqlClient.SqlDataReader = clsAndroidWebService.DownloadPaymentMode()
            While rdr1a.Read()
                value3.Add(New With {.paymentmodeid = rdr1a("paymentmodeid"), .paymentmodecode = rdr1a("paymentmodecode"), .description = rdr1a("description"), .noofdays = rdr1a("noofdays"), .isactive = rdr1a("isactive"), .isdefault = rdr1a("isdefault"), .createdbyid = rdr1a("createdbyid"), .datecreated = rdr1a("datecreated").ToString(), .updatedbyid = rdr1a("updatedbyid"), .dateupdated = rdr1a("dateupdated").ToString()})
            End While
        End Using
        dictionaryData.Add("DLPaymentMode", value3)

        Dim value1x As New List(Of Object)()
        ' The three payment lists repeat JDownloadPayment with the same filters, fields and keys.
        Using rdr1aa As SqlClient.SqlDataReader = clsAndroidWebService.DownloadPayment(branchid, warehouseid, dateupdated, empid)
            While rdr1aa.Read()
                value1x.Add(New With {.paymentbranchid = rdr1aa("paymentbranchid"), .paymentid = rdr1aa("paymentid"), .branchid = rdr1aa("branchid"), .terminalid = rdr1aa("terminalid"), .transno = rdr1aa("transno"), .orno = rdr1aa("orno"), .dateposted = rdr1aa("dateposted").ToString, .datedue = rdr1aa("datedue").ToString(), .dateofdoc = rdr1aa("dateofdoc").ToString(), .datepaid = rdr1aa("datepaid").ToString(), .cashierid = rdr1aa("cashierid"), .customerid = rdr1aa("customerid"), .cash = rdr1aa("cash"), .check = rdr1aa("check"), .change = rdr1aa("change"), .transtype = rdr1aa("transtype"), .memo = rdr1aa("memo"), .isvoid = (CInt(rdr1aa("isvoid")) * -1).ToString(), .updatedbyid = rdr1aa("updatedbyid"), .dateupdated = rdr1aa("dateupdated").ToString(), .syncstatus = (CInt(rdr1aa("syncstatus")) * -1).ToString(), .status = rdr1aa("status")})
            End While
        End Using
        dictionaryData.Add("DLPayment", value1x)

        Dim value1a As New List(Of Object)()
        Using rdr1aaa As SqlClient.SqlDataReader = clsAndroidWebService.DownloadPaymentCheck(branchid, warehouseid, dateupdated, empid)
            While rdr1aaa.Read()
                value1a.Add(New With {.paymentcheckid = rdr1aaa("paymentcheckid"), .checkno = rdr1aaa("checkno"), .amount = rdr1aaa("amount"), .checkdate = rdr1aaa("checkdate").ToString(), .bankno = rdr1aaa("bankno"), .paymentbranchid = rdr1aaa("paymentbranchid"), .replacedcheckdate = rdr1aaa("replacedcheckdate").ToString(), .replacedchecknumber = rdr1aaa("replacedchecknumber"), .editdate = rdr1aaa("editdate").ToString(), .memo = rdr1aaa("memo"), .status = rdr1aaa("status"), .accountno = rdr1aaa("accountno")})
            End While
        End Using
        dictionaryData.Add("DLPaymentCheck", value1a)

        Dim value2a As New List(Of Object)()
        Using rdr2a As SqlClient.SqlDataReader = clsAndroidWebService.DownloadPaymentDetails(branchid, warehouseid, dateupdated, empid)
            While rdr2a.Read()
                value2a.Add(New With {.paymentbranchid = rdr2a("paymentbranchid"), .paymentdetailid = rdr2a("paymentdetailid"), .invoicebranchid = rdr2a("invoicebranchid"), .paidamount = rdr2a("paidamount"), .invoiceamount = rdr2a("invoiceamount"), .invoicebalance = rdr2a("invoicebalance")})
            End While
        End Using
        dictionaryData.Add("DLPaymentDetails", value2a)

        'download customers
        Dim valuecust As New List(Of Object)()
        ' empid is converted with CLng here too, so a non-numeric id fails this whole reply, not
        ' just the customer list.
        Using rdrcust As SqlClient.SqlDataReader = clsAndroidWebService.DownloadCustomers(dateupdated, CLng(empid))
            While rdrcust.Read()
                valuecust.Add(New With {.customerid = rdrcust("customerid"), .companyname = rdrcust("companyname"), .businesstypeid = rdrcust("businesstypeid"), .firstname = rdrcust("firstname"), .middlename = rdrcust("middlename"), .lastname = rdrcust("lastname"), .birthdate = rdrcust("birthdate").ToString, .gender = rdrcust("gender"), .address = rdrcust("address"), .city = rdrcust("city"), .zipcode = rdrcust("zipcode"), .tinno = rdrcust("tinno"), .oscapwdno = rdrcust("oscapwdno"), .phoneno = rdrcust("phoneno"), .fax = rdrcust("fax"), .mobileno = rdrcust("mobileno"), .email = rdrcust("email"), .paymentmodeid = rdrcust("paymentmodeid"), .creditlimit = rdrcust("creditlimit"), .pricereferenceid = rdrcust("pricereferenceid"), .blocked = (CInt(rdrcust("blocked")) * -1).ToString, .areaid = rdrcust("areaid"), .isactive = (CInt(rdrcust("isactive")) * -1).ToString(), .updatedbyid = rdrcust("updatedbyid"), .dateupdated = rdrcust("dateupdated").ToString})
            End While
        End Using
        dictionaryData.Add("DLCust", valuecust)

        'download products
        Dim valueprod As New List(Of Object)()
        Using rdrprod As SqlClient.SqlDataReader = clsAndroidWebService.DownloadProducts(branchid)
            While rdrprod.Read()
                ' Unlike JDownloadProducts, this list also carries itemtaxid, and unitcost and
                ' price1 are converted to text as well.
                valueprod.Add(New With {.itemcode = rdrprod("itemcode"), .itemdescription = rdrprod("itemdescription"), .itembarcode = rdrprod("itembarcode"), .brandname = rdrprod("brandname"), .genericname = rdrprod("genericname"), .unitdescription = rdrprod("unitdescription"), .unitcost = rdrprod("unitcost").ToString, .price1 = rdrprod("price1").ToString, .price2 = rdrprod("price2").ToString, .price3 = rdrprod("price3").ToString, .price4 = rdrprod("price4").ToString, .price5 = rdrprod("price5").ToString, .producttype = rdrprod("producttype"), .itemtaxid = rdrprod("itemtaxid").ToString, .itemclassid = rdrprod("itemclassid").ToString})
            End While
        End Using
        dictionaryData.Add("DLProd", valueprod)

        'download inventory
        Dim valueinv As New List(Of Object)()
        ' Unlike JDownloadProdAndInventory, this method does not call dumINV before reading
        ' inventory.
        Using rdrinv As SqlClient.SqlDataReader = clsAndroidWebService.DownloadInventory(branchid, warehouseid)
            While rdrinv.Read()
                valueinv.Add(New With {.branchid = rdrinv("branchid"), .warehouseid = rdrinv("warehouseid"), .itemcode = rdrinv("itemcode"), .itemdescription = rdrinv("itemdescription"), .itembarcode = rdrinv("itembarcode"), .genericname = rdrinv("genericname"), .brandname = rdrinv("brandname"), .unitshortname = rdrinv("unitshortname"), .lotno = rdrinv("lotno"), .expirydate = rdrinv("expirydate").ToString, .balance = rdrinv("balance"), .unitcost = rdrinv("unitcost")})
            End While
        End Using
        dictionaryData.Add("DLInv", valueinv)

        Context.Response.ContentType = "application/json; charset=utf-8"

        Return serializer.Serialize(dictionaryData)
    End Function

    ''' <summary>
    ''' Returns the branch's products under DLProd and the branch and warehouse stock under DLInv in
    ''' one reply, after calling dumINV for the warehouse. dumINV runs before both reads, so
    ''' whatever it does for that warehouse happens before either list is read.
    ''' </summary>
    <ScriptMethod(ResponseFormat:=ResponseFormat.Json, UseHttpGet:=False, XmlSerializeString:=False)> _
    <WebMethod()> _
    Public Function JDownloadProdAndInventory(ByVal companycode As String, ByVal hardware As String, ByVal branchid As Long, ByVal warehouseid As Long, ByVal dateupdated As String, ByVal dbname As String) As String
        Dim dictionaryData As Dictionary(Of String, List(Of Object))
        Dim value As List(Of Object)
        Dim value1 As List(Of Object)
        Dim serializer As JavaScriptSerializer = New JavaScriptSerializer()
        serializer.MaxJsonLength = Int32.MaxValue
        Dim databasename As String = ""
        Using rdr0 As SqlClient.SqlDataReader = clsAndroidWebService.verification(companycode, hardware)
            While rdr0.Read()
                databasename = rdr0("databasename")
            End While
        End Using
        constringmap = "MyConnectionStringECE"
        globalDB = databasename
        'download products and inventory
        Dim inv As New clsAndroidWebService()
        inv.dumINV(warehouseid)
        dictionaryData = New Dictionary(Of String, List(Of Object))()
        value = New List(Of Object)()
        value1 = New List(Of Object)()
        Using rdrprod As SqlClient.SqlDataReader = clsAndroidWebService.DownloadProducts(branchid)
            While rdrprod.Read()
                value.Add(New With {.itemcode = rdrprod("itemcode"), .itemdescription = rdrprod("itemdescription"), .itembarcode = rdrprod("itembarcode"), .brandname = rdrprod("brandname"), .genericname = rdrprod("genericname"), .unitdescription = rdrprod("unitdescription"), .unitcost = rdrprod("unitcost").ToString, .price1 = rdrprod("price1").ToString, .price2 = rdrprod("price2").ToString, .price3 = rdrprod("price3").ToString, .price4 = rdrprod("price4").ToString, .price5 = rdrprod("price5").ToString, .producttype = rdrprod("producttype"), .itemtaxid = rdrprod("itemtaxid").ToString, .itemclassid = rdrprod("itemclassid").ToString})
            End While
        End Using
        dictionaryData.Add("DLProd", value)

        Using rdrinv As SqlClient.SqlDataReader = clsAndroidWebService.DownloadInventory(branchid, warehouseid)
            While rdrinv.Read()
                value1.Add(New With {.branchid = rdrinv("branchid"), .warehouseid = rdrinv("warehouseid"), .itemcode = rdrinv("itemcode"), .itemdescription = rdrinv("itemdescription"), .itembarcode = rdrinv("itembarcode"), .genericname = rdrinv("genericname"), .brandname = rdrinv("brandname"), .unitshortname = rdrinv("unitshortname"), .lotno = rdrinv("lotno"), .expirydate = rdrinv("expirydate").ToString, .balance = rdrinv("balance"), .unitcost = rdrinv("unitcost")})
            End While
        End Using
        dictionaryData.Add("DLInv", value1)
        Context.Response.ContentType = "application/json; charset=utf-8"
        Return serializer.Serialize(dictionaryData)
    End Function
#End Region

#Region "Upload"

    ''' <summary>
    ''' Receives a JSON array of transaction items, copies each item's header and detail fields onto
    ''' one clsAndroidWebService instance and calls UploadTrans once per item, in array order. The
    ''' reply is {"ULTrans":[{"value":"Yes"}]} when every item went through, or the same with No at
    ''' the first exception; items before the failing one have already been passed to UploadTrans,
    ''' and those after it are skipped.
    ''' </summary>
    <WebMethod()> _
    <ScriptMethod(ResponseFormat:=ResponseFormat.Json, UseHttpGet:=False, XmlSerializeString:=False)> _
    Public Function JUploadTransaction(ByVal companycode As String, ByVal hardware As String, ByVal alist As String, ByVal dbname As String, ByVal empid As String, ByVal employeetyid As Long) As String
        Dim excl As New clsAndroidWebService()
        Dim serializer As JavaScriptSerializer = New JavaScriptSerializer()
        ' Deserialization happens before the Try, so a malformed alist raises a service fault
        ' instead of a No answer.
        Dim myDeserializedObjList As List(Of jsTextArea) = serializer.Deserialize(Of List(Of jsTextArea))(alist)
        Dim databasename As String = ""
        Using rdr0 As SqlClient.SqlDataReader = clsAndroidWebService.verification(companycode, hardware)
            While rdr0.Read()
                databasename = rdr0("databasename")
            End While
        End Using
        ' The database name goes to globalDB below, before any upload runs.
        constringmap = "MyConnectionStringECE"
        Dim appendText As String

        Dim dictionaryData As Dictionary(Of String, List(Of Object))
        Dim value As List(Of Object)
        dictionaryData = New Dictionary(Of String, List(Of Object))()
        value = New List(Of Object)()

        globalDB = databasename
        ' The content type is set before the loop, so it applies whatever the outcome.
        Context.Response.ContentType = "application/json; charset=utf-8"
        Try
            ' The same instance is reused for every item; each pass assigns every property again,
            ' so values do not carry over from one item to the next as long as each property keeps
            ' being set here.
            For i As Integer = 0 To myDeserializedObjList.Count - 1
                ' Fields passed through ToString reach the instance as text, whatever type
                ' jsTextArea gives them.
                excl.mbranchid = myDeserializedObjList(i).mbranchid.ToString
                excl.mwarehouseid = myDeserializedObjList(i).mwarehouseid.ToString
                excl.minvoicebranchid = myDeserializedObjList(i).minvoicebranchid
                excl.minvoiceid = myDeserializedObjList(i).minvoiceid
                excl.minvoiceno = myDeserializedObjList(i).minvoiceno
                excl.minvoicedate = myDeserializedObjList(i).minvoicedate
                excl.mcustomerid = myDeserializedObjList(i).mcustomerid
                excl.mcustomername = myDeserializedObjList(i).mcustomername
                excl.mterminalid = myDeserializedObjList(i).mterminalid.ToString
                excl.mpaymentmodeid = myDeserializedObjList(i).mpaymentmodeid.ToString
                excl.mpricereferenceid = myDeserializedObjList(i).mpricereferenceid
                excl.msubtotaldiscountamt = myDeserializedObjList(i).msubtotaldiscountamt
                excl.mtotalitems = myDeserializedObjList(i).mtotalitems.ToString
                excl.mstatus = myDeserializedObjList(i).mstatus.ToString
                excl.mauthorizationid = myDeserializedObjList(i).mauthorizationid
                excl.mdateauthorized = myDeserializedObjList(i).mdateauthorized
                excl.mtranstype = myDeserializedObjList(i).mtranstype.ToString
                excl.mmemo = myDeserializedObjList(i).mmemo.ToString
                excl.mcashierid = myDeserializedObjList(i).mcashierid
                excl.mdatecreated = myDeserializedObjList(i).mdatecreated
                excl.mdocumentno = myDeserializedObjList(i).mdocno.ToString
                excl.mcustomerrefno = myDeserializedObjList(i).mcustrefno.ToString
                excl.mdateposted = myDeserializedObjList(i).mpostingdate
                excl.mdatedue = myDeserializedObjList(i).mduedate.ToString
                excl.mdateofdoc = myDeserializedObjList(i).mdocdate.ToString
                excl.msalesrepid = myDeserializedObjList(i).msalesrepid.ToString
                excl.mcollectorid = myDeserializedObjList(i).mcollectorid
                excl.mfreightcharge = myDeserializedObjList(i).mfreightcharge.ToString
                excl.mfreighttaxid = myDeserializedObjList(i).mfreighttaxid.ToString
                excl.mcustomershiptoid = myDeserializedObjList(i).mcustomershiptoid
                excl.mshippingtypeid = myDeserializedObjList(i).mshippingtypeid
                excl.mforapproval = myDeserializedObjList(i).mforapproval
                excl.minvoiceamount = myDeserializedObjList(i).minvoiceamount.ToString
                excl.mallowpartialdelivery = myDeserializedObjList(i).mallowpartialdelivery.ToString
                excl.mwithpurchaseorder = myDeserializedObjList(i).mwithpurchaseorder
                excl.mupdatedbyid = myDeserializedObjList(i).mupdatedbyid
                excl.mdateupdated = myDeserializedObjList(i).mdateupdated

                'details
                excl.mItemCode = myDeserializedObjList(i).mitemcode
                excl.mlotno = myDeserializedObjList(i).mlotno
                excl.mexpiry = myDeserializedObjList(i).mexpiry
                excl.mqty = myDeserializedObjList(i).mqty
                excl.mUnitCost = myDeserializedObjList(i).munitcost
                excl.mprice = myDeserializedObjList(i).mprice
                excl.mdiscounttypeid = myDeserializedObjList(i).mdiscounttypeid
                excl.mdiscountpercent = myDeserializedObjList(i).mdiscountpercent
                excl.mitemtaxid = myDeserializedObjList(i).mitemtaxid
                excl.mtaxpercent = myDeserializedObjList(i).mtaxpercent
                excl.misvoid = myDeserializedObjList(i).misvoid
                excl.mdauthorizationid = myDeserializedObjList(i).mdauthorizationid
                excl.msubtotaldisc = myDeserializedObjList(i).msubtotaldisc
                excl.msc_pwddiscountpercent = myDeserializedObjList(i).msc_pwddiscountpercent
                excl.msc_pwd = myDeserializedObjList(i).msc_pwd
                excl.misadjusted = myDeserializedObjList(i).misadjusted
                excl.mdetailstatus = myDeserializedObjList(i).mdetailstatus
                excl.mrefinvoicedetailsid = myDeserializedObjList(i).mrefinvoicedetailsid
                excl.mservedquantity = myDeserializedObjList(i).mservedquantity
                'custom
                excl.areaid = myDeserializedObjList(i).mareaid
                excl.misbadorder = myDeserializedObjList(i).misbadorder
                excl.mrefinvoiceid = myDeserializedObjList(i).mrefinvoiceid
                excl.mcmtypeid = myDeserializedObjList(i).mcmtypeid
                ' employeetyid comes from the method argument, not from the item, so one value
                ' applies to every item in the batch.
                excl.employeetyid = employeetyid

                ' UploadTrans takes no arguments; it works from the properties assigned above, so
                ' every assignment has to come before this call.
                excl.UploadTrans()
            Next
            appendText = "Yes"
        Catch ex As Exception
            appendText = "No"
        End Try
        value.Add(New With {.value = appendText})
        dictionaryData.Add("ULTrans", value)
        Return New JavaScriptSerializer().Serialize(dictionaryData)
    End Function

    ''' <summary>
    ''' Uploads payment items the same way: each item's payment header, invoice amounts and check
    ''' fields are copied onto one reused instance and sent through UploadPayment, answering under
    ''' ULPayment with Yes or No exactly as JUploadTransaction does.
    ''' </summary>
    <WebMethod()> _
    <ScriptMethod(ResponseFormat:=ResponseFormat.Json, UseHttpGet:=False, XmlSerializeString:=False)> _
    Public Function JUploadPayment(ByVal companycode As String, ByVal hardware As String, ByVal alist As String, ByVal dbname As String) As String
        Dim excl As New clsAndroidWebService()
        Dim serializer As JavaScriptSerializer = New JavaScriptSerializer()
        Dim myDeserializedObjList As List(Of jsTextArea) = serializer.Deserialize(Of List(Of jsTextArea))(alist)
        Dim databasename As String = ""
        Using rdr0 As SqlClient.SqlDataReader = clsAndroidWebService.verification(companycode, hardware)
            While rdr0.Read()
                databasename = rdr0("databasename")
            End While
        End Using
        constringmap = "MyConnectionStringECE"
        globalDB = databasename
        Dim appendText As String

        Dim dictionaryData As Dictionary(Of String, List(Of Object))
        Dim value As List(Of Object)
        dictionaryData = New Dictionary(Of String, List(Of Object))()
        value = New List(Of Object)()

        Context.Response.ContentType = "application/json; charset=utf-8"
        Try
            For i As Integer = 0 To myDeserializedObjList.Count - 1
                ' mpaymentbranchid and several check fields are converted to text before
                ' assignment.
                excl.mpaymentbranchid = myDeserializedObjList(i).mpaymentbranchid.ToString
                excl.mbranchid = myDeserializedObjList(i).mbranchid
                excl.mterminalid = myDeserializedObjList(i).mterminalid
                excl.morno = myDeserializedObjList(i).morno
                excl.mdatepaid = myDeserializedObjList(i).mdatepaid
                excl.mcashierid = myDeserializedObjList(i).mcashierid
                excl.mcustomerid = myDeserializedObjList(i).mcustomerid
                excl.mcash = myDeserializedObjList(i).mcash
                excl.mcheck = myDeserializedObjList(i).mcheck.ToString
                excl.mchange = myDeserializedObjList(i).mchange
                excl.mmemo = myDeserializedObjList(i).mmemo.ToString
                ' mpisvoid arrives as a number and becomes a Boolean: 0 gives False, and any other
                ' value, such as 1 or -1, gives True.
                excl.mpisvoid = myDeserializedObjList(i).mpisvoid <> 0
                excl.minvoicebranchid = myDeserializedObjList(i).minvoicebranchid
                excl.mpaidamount = myDeserializedObjList(i).mpaidamount
                excl.minvoiceamount = myDeserializedObjList(i).minvoiceamount
                excl.minvoicebalance = myDeserializedObjList(i).minvoicebalance
                excl.mcheckno = myDeserializedObjList(i).mcheckno.ToString
                excl.mcheckamount = myDeserializedObjList(i).mcheckamount.ToString
                excl.mcheckdate = myDeserializedObjList(i).mcheckdate.ToString
                excl.mbankno = myDeserializedObjList(i).mbankno.ToString
                excl.maccountno = myDeserializedObjList(i).maccountno
                excl.mcheckmemo = myDeserializedObjList(i).mcheckmemo.ToString
                ' paymentid and transno are assigned to properties without the m prefix the others
                ' use.
                excl.paymentid = myDeserializedObjList(i).mpaymentid
                excl.transno = myDeserializedObjList(i).mtransno
                excl.mcheckstatus = myDeserializedObjList(i).mcheckstatus.ToString
                excl.mtrtype = myDeserializedObjList(i).mtrtype.ToString
                excl.UploadPayment()
            Next
            appendText = "Yes"
        Catch ex As Exception
            appendText = "No"
        End Try
        value.Add(New With {.value = appendText})
        dictionaryData.Add("ULPayment", value)
        Return New JavaScriptSerializer().Serialize(dictionaryData)
    End Function

    ''' <summary>
    ''' Calls UploadPaymentCheck once per item, copying only that item's mpaymentcheckid; no other
    ''' field of the item is used. The id matches the mpaymentcheckid key returned by
    ''' JDownloadOnHoldChecks, and the answer comes under ULPaymentCheck.
    ''' </summary>
    <WebMethod()> _
    <ScriptMethod(ResponseFormat:=ResponseFormat.Json, UseHttpGet:=False, XmlSerializeString:=False)> _
    Public Function JUploadPaymentCheck(ByVal companycode As String, ByVal hardware As String, ByVal alist As String, ByVal dbname As String) As String
        Dim excl As New clsAndroidWebService()
        Dim serializer As JavaScriptSerializer = New JavaScriptSerializer()
        Dim myDeserializedObjList As List(Of jsTextArea) = serializer.Deserialize(Of List(Of jsTextArea))(alist)
        Dim databasename As String = ""
        Using rdr0 As SqlClient.SqlDataReader = clsAndroidWebService.verification(companycode, hardware)
            While rdr0.Read()
                databasename = rdr0("databasename")
            End While
        End Using
        constringmap = "MyConnectionStringECE"
        globalDB = databasename

        Dim dictionaryData As Dictionary(Of String, List(Of Object))
        Dim value As List(Of Object)
        dictionaryData = New Dictionary(Of String, List(Of Object))()
        value = New List(Of Object)()
        Context.Response.ContentType = "application/json; charset=utf-8"
        Dim resultText As String
        Try
            For i As Integer = 0 To myDeserializedObjList.Count - 1
                ' mpaymentcheckid is converted to text before it reaches the instance.
                excl.mpaymentcheckid = myDeserializedObjList(i).mpaymentcheckid.ToString
                excl.UploadPaymentCheck()
            Next
            resultText = "Yes"
        Catch ex As Exception
            resultText = "No"
        End Try
        value.Add(New With {.value = resultText})
        dictionaryData.Add("ULPaymentCheck", value)
        Return New JavaScriptSerializer().Serialize(dictionaryData)
    End Function

    ''' <summary>
    ''' Uploads customers one by one through UploadCustomer, answering under ULCustomer with Yes or
    ''' No. Unlike the other uploads it takes no dbname parameter.
    ''' </summary>
    <ScriptMethod(ResponseFormat:=ResponseFormat.Json, UseHttpGet:=False, XmlSerializeString:=False)> _
    <WebMethod()> _
    Public Function JUploadCustomer(ByVal companycode As String, ByVal hardware As String, ByVal alist As String) As String
        Dim excl As New clsAndroidWebService()
        Dim serializer As JavaScriptSerializer = New JavaScriptSerializer()
        Dim myDeserializedObjList As List(Of jsTextArea) = serializer.Deserialize(Of List(Of jsTextArea))(alist)
        Dim databasename As String = ""
        Using rdr0 As SqlClient.SqlDataReader = clsAndroidWebService.verification(companycode, hardware)
            While rdr0.Read()
                databasename = rdr0("databasename")
            End While
        End Using
        constringmap = "MyConnectionStringECE"
        globalDB = databasename
        Dim appendText As String

        Dim dictionaryData As Dictionary(Of String, List(Of Object))
        Dim value As List(Of Object)
        dictionaryData = New Dictionary(Of String, List(Of Object))()
        value = New List(Of Object)()
        Context.Response.ContentType = "application/json; charset=utf-8"
        Try
            For i As Integer = 0 To myDeserializedObjList.Count - 1
                ' mcustomerid is sent as text; the other fields keep the types jsTextArea gives
                ' them unless converted with ToString.
                excl.mcustomerid = myDeserializedObjList(i).mcustomerid.ToString
                excl.mbranchid = myDeserializedObjList(i).mbranchid
                excl.mcompanyname = myDeserializedObjList(i).mcompanyname
                excl.mcreditlimit = myDeserializedObjList(i).mcreditlimit
                ' mblocked arrives as a number and becomes a Boolean: 0 is False, anything else
                ' True.
                excl.mblocked = myDeserializedObjList(i).mblocked <> 0
                excl.mpricereferenceid = myDeserializedObjList(i).mpricereferenceid
                excl.mpaymentmodeid = myDeserializedObjList(i).mpaymentmodeid
                excl.mtinno = myDeserializedObjList(i).mtinno
                excl.moscapwdno = myDeserializedObjList(i).moscapwdno
                excl.mlastname = myDeserializedObjList(i).mlastname.ToString
                excl.mfirstname = myDeserializedObjList(i).mfirstname
                excl.mmiddlename = myDeserializedObjList(i).mmiddlename
                excl.mgender = myDeserializedObjList(i).mgender
                excl.mbirthdate = myDeserializedObjList(i).mbirthdate
                excl.maddress = myDeserializedObjList(i).maddress
                excl.mareaid = myDeserializedObjList(i).mareaid
                excl.memail = myDeserializedObjList(i).memail.ToString
                excl.mfax = myDeserializedObjList(i).mfax.ToString
                excl.mtelephone2 = myDeserializedObjList(i).mtelephone2
                excl.mtelephone1 = myDeserializedObjList(i).mtelephone1
                excl.mzipcode = myDeserializedObjList(i).mzipcode.ToString
                excl.mcity = myDeserializedObjList(i).mcity.ToString
                excl.misactive = myDeserializedObjList(i).misactive.ToString
                ' The item's mupdatedbyid and mdateupdated are stored as the creator and creation
                ' date, so the item's names differ from the properties they feed.
                excl.mcreatedbyid = myDeserializedObjList(i).mupdatedbyid.ToString
                excl.mdatecreated = myDeserializedObjList(i).mdateupdated.ToString
                excl.msyncstatus = myDeserializedObjList(i).msyncstatus.ToString
                excl.mbusinesstypeid = myDeserializedObjList(i).mbusinesstypeid.ToString
                excl.UploadCustomer()
            Next
            appendText = "Yes"
        Catch ex As Exception
            appendText = "No"
        End Try
        value.Add(New With {.value = appendText})
        dictionaryData.Add("ULCustomer", value)
        Return New JavaScriptSerializer().Serialize(dictionaryData)
    End Function

    ''' <summary>
    ''' Uploads cash disbursement items through UploadCashDisbursement, answering under
    ''' ULUploadCashDis. The cashdis-prefixed item fields feed properties of the same names, while
    ''' the status goes through mstatus, a property JUploadTransaction also sets.
    ''' </summary>
    <WebMethod()> _
    <ScriptMethod(ResponseFormat:=ResponseFormat.Json, UseHttpGet:=False, XmlSerializeString:=False)> _
    Public Function JUploadCashDisbursment(ByVal companycode As String, ByVal hardware As String, ByVal alist As String) As String
        Dim excl As New clsAndroidWebService()
        Dim serializer As JavaScriptSerializer = New JavaScriptSerializer()
        Dim myDeserializedObjList As List(Of jsTextArea) = serializer.Deserialize(Of List(Of jsTextArea))(alist)
        Dim databasename As String = ""
        Using rdr0 As SqlClient.SqlDataReader = clsAndroidWebService.verification(companycode, hardware)
            While rdr0.Read()
                databasename = rdr0("databasename")
            End While
        End Using
        constringmap = "MyConnectionStringECE"
        globalDB = databasename
        Dim appendText As String

        Dim dictionaryData As Dictionary(Of String, List(Of Object))
        Dim value As List(Of Object)
        dictionaryData = New Dictionary(Of String, List(Of Object))()
        value = New List(Of Object)()
        Context.Response.ContentType = "application/json; charset=utf-8"
        Try
            For i As Integer = 0 To myDeserializedObjList.Count - 1
                ' cashdisid is converted to text; the other fields are copied as they are.
                excl.cashdisid = myDeserializedObjList(i).cashdisid.ToString
                excl.cashdisdate = myDeserializedObjList(i).cashdisdate
                excl.cashvendorid = myDeserializedObjList(i).cashvendorid
                excl.cashexpenseid = myDeserializedObjList(i).cashexpenseid
                excl.cashvat = myDeserializedObjList(i).cashvat
                excl.cashrefinvoice = myDeserializedObjList(i).cashrefinvoice
                excl.cashdisamount = myDeserializedObjList(i).cashdisamount
                excl.cashdispanelid = myDeserializedObjList(i).cashdispanelid
                excl.cashdiscomment = myDeserializedObjList(i).cashdiscomment
                excl.cashdisactualdate = myDeserializedObjList(i).cashdisactualdate
                excl.mstatus = myDeserializedObjList(i).mstatus
                excl.cashdiscreatedbyid = myDeserializedObjList(i).cashdiscreatedbyid
                excl.cashdisdatecreated = myDeserializedObjList(i).cashdisdatecreated
                excl.cashdisapprovedby = myDeserializedObjList(i).cashdisapprovedby
                excl.cashdisdateapproved = myDeserializedObjList(i).cashdisdateapproved
                excl.cashdisupdatedbyid = myDeserializedObjList(i).cashdisupdatedbyid
                excl.cashdisdateupdated = myDeserializedObjList(i).cashdisdateupdated
                excl.UploadCashDisbursement()
            Next
            appendText = "Yes"
        Catch ex As Exception
            appendText = "No"
        End Try
        value.Add(New With {.value = appendText})
        dictionaryData.Add("ULUploadCashDis", value)
        Return New JavaScriptSerializer().Serialize(dictionaryData)
    End Function

#End Region

    ''' <summary>
    ''' Searches stock for one branch and warehouse with the search text and returns the matches
    ''' under GetInv. dumINV runs first, as in JDownloadProdAndInventory. expirydate is not
    ''' converted to text here, unlike the download lists.
    ''' </summary>
    <ScriptMethod(ResponseFormat:=ResponseFormat.Json, UseHttpGet:=False, XmlSerializeString:=False)> _
    <WebMethod()> _
    Public Function JGetInventory(ByVal companycode As String, ByVal hardware As String, ByVal branchid As Long, ByVal warehouseid As Long, ByVal search As String, ByVal dbname As String) As String
        Dim value As New List(Of Object)()
        Dim dictionaryData As Dictionary(Of String, List(Of Object)) = New Dictionary(Of String, List(Of Object))()
        Dim serializer As JavaScriptSerializer = New JavaScriptSerializer()
        serializer.MaxJsonLength = Int32.MaxValue
        Dim databasename As String = ""
        Using rdr0 As SqlClient.SqlDataReader = clsAndroidWebService.verification(companycode, hardware)
            While rdr0.Read()
                databasename = rdr0("databasename")
            End While
        End Using
        constringmap = "MyConnectionStringECE"
        globalDB = databasename
        Dim inv As New clsAndroidWebService()
        inv.dumINV(warehouseid)
        Using rdr As SqlClient.SqlDataReader = clsAndroidWebService.GetInventory(branchid, warehouseid, search)
            While rdr.Read()
                value.Add(New With {.itemcode = rdr("itemcode"), .itemdescription = rdr("itemdescription"), .genericname = rdr("genericname"), .unitshortname = rdr("unitshortname"), .qtyonhand = rdr("qtyonhand"), .price = rdr("price"), .itemtaxid = rdr("itemtaxid"), .producttype = rdr("producttype"), .expirydate = rdr("expirydate"), .brandname = rdr("brandname"), .lotno = rdr("lotno"), .itembarcode = rdr("itembarcode")})
            End While
        End Using
        dictionaryData.Add("GetInv", value)
        Context.Response.ContentType = "application/json; charset=utf-8"
        Return serializer.Serialize(dictionaryData)
    End Function

    ''' <summary>
    ''' Returns checks from DownloadOnHoldChecks under DLCheck, with no branch, warehouse or date
    ''' filter. Keys carry the m prefix of jsTextArea properties, such as mpaymentcheckid and
    ''' mcustomerid, unlike the plain names in the other downloads, and checkdate is sent as text.
    ''' </summary>
    <WebMethod()> _
    <ScriptMethod(ResponseFormat:=ResponseFormat.Json, UseHttpGet:=False, XmlSerializeString:=False)> _
    Public Function JDownloadOnHoldChecks(ByVal companycode As String, ByVal hardware As String, ByVal dbname As String) As String
        Dim value As List(Of Object)
        Dim dictionaryData As Dictionary(Of String, List(Of Object))
        value = New List(Of Object)()
        dictionaryData = New Dictionary(Of String, List(Of Object))()
        Dim serializer As JavaScriptSerializer = New JavaScriptSerializer()
        serializer.MaxJsonLength = Int32.MaxValue
        Dim databasename As String = ""
        Using rdr0 As SqlClient.SqlDataReader = clsAndroidWebService.verification(companycode, hardware)
            While rdr0.Read()
                databasename = rdr0("databasename")
            End While
        End Using
        constringmap = "MyConnectionStringECE"
        globalDB = databasename

        'get on-hold checks
        Using rdr As SqlClient.SqlDataReader = clsAndroidWebService.DownloadOnHoldChecks()
            While rdr.Read()
                value.Add(New With {.mcustomerid = rdr("customerid"), .mpaymentbranchid = rdr("paymentbranchid"), .mpaymentcheckid = rdr("paymentcheckid"), .mcheckno = rdr("checkno"), .mamount = rdr("amount"), .mcheckdate = rdr("checkdate").ToString, .mbankno = rdr("bankno"), .mmemo = rdr("memo"), .mstatus = rdr("status"), .maccountno = rdr("accountno")})
            End While
        End Using
        dictionaryData.Add("DLCheck", value)
        Context.Response.ContentType = "application/json; charset=utf-8"
        Return serializer.Serialize(dictionaryData)
    End Function

End Class
