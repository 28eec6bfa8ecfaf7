' Wraps stored-procedure calls for a mobile client. Each method builds two parallel arrays, one of
' parameter names and one of values, and passes them with a procedure name to
' GenericDA.ManageQuery, or to GenericDA2.ManageQuery for the account procedure. Most Shared
' methods take their inputs as arguments and read data from spmwDownload. Most instance methods
' instead send values that the caller has first placed in the public fields, and seven of them
' send to spmwUpload, so those fields must be filled on an instance before the call. Within a
' procedure, the numbers sent as "operation" and "soperation" together pick the action. Every
' value travels as a String, so numbers, dates and Booleans become text through Visual Basic's
' implicit conversion before any call is made.
Imports System.Data.SqlClient
''' <summary>
''' The class has no constructor. A field not set before an upload call keeps its type's default: 0,
''' False, Nothing, or the minimum Date. That default is converted to text and sent like any other
''' value.
''' </summary>
Public Class clsAndroidWebService

    ''' <summary>
    ''' Read only by UploadPaymentCheck, which sends it under the name paymentcheckidMain.
    ''' </summary>
    Public mpaymentcheckid As String
    Public mItemCode As String
    Public mItemDescription As String
    Public mUOM As String
    ''' <summary>
    ''' Declared as Decimal. SaveItems puts it into its String array directly, and UploadTrans first
    ''' passes it through CDbl, so both procedures receive it as text.
    ''' </summary>
    Public mUnitCost As Decimal
    ''' <summary>
    ''' Sent as warehouseid only by UploadTrans. The download methods take a warehouse id as an
    ''' argument and do not read this field.
    ''' </summary>
    Public mwarehouseid As Long
    Public minvoiceid As String
    Public minvoiceno As String
    Public minvoicedate As Date
    Public mcustomername As String
    Public mpaymentmodeid As Long
    Public mpricereferenceid As Integer
    Public msubtotaldiscountamt As Double
    Public mtotalitems As Integer
    ''' <summary>
    ''' Shared by two uploads. UploadTrans sends it as the invoice status and UploadCashDisbursement
    ''' sends it as the disbursement status, so an instance reused for both carries the same value
    ''' into each.
    ''' </summary>
    Public mstatus As Integer
    Public mauthorizationid As Long
    Public mdateauthorized As Date
    Public mtranstype As String
    Public mdatecreated As Date
    Public mdocumentno As String
    Public mcustomerrefno As String
    Public mdateposted As Date
    Public mdatedue As Date
    Public mdateofdoc As Date
    Public msalesrepid As Long
    Public mcollectorid As Long
    Public mfreightcharge As Double
    Public mfreighttaxid As Integer
    Public mcustomershiptoid As Integer
    Public mshippingtypeid As Integer
    Public mforapproval As Boolean
    Public misbadorder As Boolean
    Public mrefinvoiceid As Long
    Public mcmtypeid As Long
    Public mallowpartialdelivery As Boolean
    Public mwithpurchaseorder As Boolean
    Public mupdatedbyid As Long
    ''' <summary>
    ''' Unlike the other date fields, this one is a String, and UploadTrans passes it unchanged in
    ''' whatever format the caller stored.
    ''' </summary>
    Public mdateupdated As String
    ''' <summary>
    ''' The String fields from mlotno to mservedquantity are invoice-line values. UploadTrans sends
    ''' mlotno, mexpiry and mitemtaxid as they are, but converts every other field in this group
    ''' with CDec, CDbl, CLng, CBool or CInt. Text that does not parse as the target type throws
    ''' InvalidCastException, so the procedure is never called. CLng also rounds: a discount type of
    ''' "2.5" is sent as 2.
    ''' </summary>
    Public mlotno As String
    Public mexpiry As String
    Public mqty As String
    Public mprice As String
    Public mdiscounttypeid As String
    Public mdiscountpercent As String
    Public mitemtaxid As String
    Public mtaxpercent As String
    ''' <summary>
    ''' Converted with CBool by UploadTrans only. UploadPayment sends mpisvoid instead, so this
    ''' field has no effect on a payment upload.
    ''' </summary>
    Public misvoid As String
    Public mdauthorizationid As String
    Public msubtotaldisc As String
    Public msc_pwddiscountpercent As String
    Public msc_pwd As String
    Public misadjusted As String
    Public mdetailstatus As String
    Public mrefinvoicedetailsid As String
    Public mservedquantity As String
    ''' <summary>
    ''' Sent as paymentbranchid by UploadPayment only.
    ''' </summary>
    Public mpaymentbranchid As String
    ''' <summary>
    ''' Read by UploadTrans, UploadPayment and UploadCustomer, each under the name branchid.
    ''' </summary>
    Public mbranchid As Long
    ''' <summary>
    ''' This Long is what UploadTrans and UploadPayment send as terminalid. UploadTerminalOnline
    ''' sends the separate String field terminalid instead.
    ''' </summary>
    Public mterminalid As Long
    Public morno As String
    Public mdatepaid As Date
    Public mcashierid As Long
    Public mcash As Double
    Public mcheck As String
    Public mchange As Double
    Public mmemo As String
    ''' <summary>
    ''' The void flag for UploadPayment. It is a Boolean, so it is sent as "True" or "False".
    ''' </summary>
    Public mpisvoid As Boolean
    ''' <summary>
    ''' Read by UploadTrans, UploadPayment and updateDLInvoices. updateDLInvoices sends nothing but
    ''' this value and its selector numbers.
    ''' </summary>
    Public minvoicebranchid As String
    Public mpaidamount As Double
    Public minvoicebalance As Double
    ''' <summary>
    ''' Held as text and sent unchanged by both UploadTrans and UploadPayment under the name
    ''' invoiceamount.
    ''' </summary>
    Public minvoiceamount As String
    Public mcheckno As String
    Public mcheckstatus As String
    Public mtrtype As String
    Public mcheckamount As Double
    Public mcheckdate As String
    Public mbankno As String
    Public maccountno As String
    Public mcheckmemo As String

    ''' <summary>
    ''' These two fields have no m prefix. Only UploadPayment reads them, sending them near the end
    ''' of its list.
    ''' </summary>
    Public paymentid As String
    Public transno As String

    ''' <summary>
    ''' Read by UploadTrans, UploadPayment and UploadCustomer, so one instance used for all three
    ''' sends the same customer id each time.
    ''' </summary>
    Public mcustomerid As Long
    Public mcompanyname As String
    Public mcreditlimit As Double
    Public mblocked As Boolean

    Public mtinno As String
    ''' <summary>
    ''' Sent by UploadCustomer under the name idno, not under a name matching the field.
    ''' </summary>
    Public moscapwdno As String
    Public mlastname As String
    Public mfirstname As String
    Public mmiddlename As String
    Public mgender As String
    Public mbirthdate As Date

    Public maddress As String
    Public mcity As String
    Public mzipcode As String
    Public mtelephone1 As String
    Public mtelephone2 As String
    Public mfax As String
    Public memail As String
    ''' <summary>
    ''' Used by UploadCustomer. UploadTrans sends the separate areaid field instead, so setting this
    ''' one does not change an invoice upload.
    ''' </summary>
    Public mareaid As Long
    Public mismember As Boolean
    Public misactive As Boolean
    Public mcreatedbyid As Long
    Public msyncstatus As Long
    Public mbusinesstypeid As Long

    ''' <summary>
    ''' UploadTrans reads areaid and employeetyid as the last values of its line group, ahead of
    ''' isbadorder.
    ''' </summary>
    Public areaid As Long
    Public employeetyid As Long
    ''' <summary>
    ''' Read only by UploadTerminalOnline. It is a String, unlike mterminalid.
    ''' </summary>
    Public terminalid As String
    ''' <summary>
    ''' UploadTerminalOnline reads these fields. UploadTerminal has parameters with the same names
    ''' that hide them, so that method never reads the fields.
    ''' </summary>
    Public hardware1 As String
    Public hardware2 As String
    Public username As String
    ''' <summary>
    ''' Sent by UploadTerminalOnline as a plain text value together with username.
    ''' </summary>
    Public password As String
    ''' <summary>
    ''' The cashdis fields, cashvendorid, cashexpenseid, cashvat and cashrefinvoice are read only by
    ''' UploadCashDisbursement. It sends them in declaration order, with mstatus placed between
    ''' cashdisactualdate and cashdiscreatedbyid.
    ''' </summary>
    Public cashdisid As String
    Public cashdisdate As Date
    Public cashvendorid As Long
    Public cashexpenseid As Long
    Public cashvat As Boolean
    Public cashrefinvoice As String
    Public cashdisamount As Double
    Public cashdispanelid As Long
    Public cashdiscomment As String
    Public cashdisactualdate As Date
    Public cashdiscreatedbyid As Long
    Public cashdisdatecreated As Date
    Public cashdisapprovedby As Long
    Public cashdisdateapproved As Date
    Public cashdisupdatedbyid As Long
    Public cashdisdateupdated As Date
    ''' <summary>
    ''' Runs the item search and returns a reader. getItems and DownloadJSON send the same three
    ''' parameters to the same procedure and differ only in the last ManageQuery argument and the
    ''' declared return type.
    ''' </summary>
    Public Shared Function getItemsSDR(ByVal itemdesc As String) As SqlDataReader
        Dim param() As String = {"operation", "soperation", "search"}
        ' The first two entries are Integer literals stored in a String array, so they become "0".
        ' itemdesc is placed in the array unchanged as the search value.
        Dim paramValue() As String = {0, 0, itemdesc}
        Dim dr As SqlDataReader
        dr = GenericDA.ManageQuery(param, paramValue, "spmwTestWebService", 0, 1)
        Return dr
    End Function
    Public Shared Function getItems(ByVal itemdesc As String) As DataTable
        Dim param() As String = {"operation", "soperation", "search"}
        Dim paramValue() As String = {0, 0, itemdesc}
        Dim dr As DataTable
        ' This is the same request as getItemsSDR, with 0 as the last argument and the result
        ' assigned to a DataTable.
        dr = GenericDA.ManageQuery(param, paramValue, "spmwTestWebService", 0, 0)
        Return dr
    End Function

    Public Shared Function DownloadJSON(ByVal itemdesc As String) As DataSet
        Dim param() As String = {"operation", "soperation", "search"}
        Dim paramValue() As String = {0, 0, itemdesc}
        Dim ds As DataSet
        ' This is the same request again, with 2 as the last argument and the result assigned to a
        ' DataSet, which is returned as ManageQuery gives it.
        ds = GenericDA.ManageQuery(param, paramValue, "spmwTestWebService", 0, 2)
        Return ds
    End Function

    ''' <summary>
    ''' Sends the item fields with operation 1 to the same procedure that the item reads call with
    ''' operation 0, so the operation value is all that separates saving from searching.
    ''' </summary>
    Public Function SaveItems(ByVal isNew As Boolean) As String
        Dim param() As String = {"operation", "soperation", "itemcode", "itemdescription", "uom", "unitcost"}
        ' mItemCode, mItemDescription and mUOM must be set on the instance first. mUnitCost is a
        ' Decimal and becomes text here.
        Dim paramValue() As String = {1, 0, mItemCode, mItemDescription, mUOM, mUnitCost}
        Dim result As String
        ' The (2,0) pair matches the upload methods, and here the result is returned as a String.
        result = GenericDA.ManageQuery(param, paramValue, "spmwTestWebService", 2, 0)
        Return result
    End Function

    Public Shared Function verification(ByVal companycode As String, ByVal hardware As String) As SqlDataReader
        ' spwUserAccounts takes "suboperation" and "companyid", unlike the spmw procedures, which
        ' use "soperation" and "companycode". These names must match the procedure's own parameter
        ' names. Suboperation 4 is this check, 8 is bverification, 7 is getMobileTerminal and 5 is
        ' UploadTerminal.
        Dim param() As String = {"operation", "suboperation", "companyid", "hardwareid1"}
        Dim paramValue() As String = {0, 4, companycode, hardware}
        Dim dr As SqlDataReader
        ' spwUserAccounts is reached through GenericDA2 rather than GenericDA. Every
        ' spwUserAccounts call in this class uses GenericDA2.
        dr = GenericDA2.ManageQuery(param, paramValue, "spwUserAccounts", 0, 1)
        Return dr
    End Function

    Public Shared Function bverification(ByVal companycode As String, ByVal hardware As String) As SqlDataReader
        Dim param() As String = {"operation", "suboperation", "companyid", "hardwareid1"}
        ' The arrays are identical to those in verification except for the suboperation number, so
        ' any difference between the two checks lies inside the procedure.
        Dim paramValue() As String = {0, 8, companycode, hardware}
        Dim dr As SqlDataReader
        dr = GenericDA2.ManageQuery(param, paramValue, "spwUserAccounts", 0, 1)
        Return dr
    End Function
    Public Shared Function getMobileTerminal(ByVal hardware As String, ByVal companycode As String) As SqlDataReader
        ' The hardware id comes first both in the signature and in the arrays, the reverse of
        ' verification. Because both arguments are String, swapped arguments from a caller still
        ' compile.
        Dim param() As String = {"operation", "suboperation", "hardwareid1", "companyid"}
        Dim paramValue() As String = {0, 7, hardware, companycode}
        Dim dr As SqlDataReader
        dr = GenericDA2.ManageQuery(param, paramValue, "spwUserAccounts", 0, 1)
        Return dr
    End Function

    ''' <summary>
    ''' This instance method reads no fields. It sends only its three arguments, and it uses the
    ''' (2,0) pair of the uploads while returning the result as a reader.
    ''' </summary>
    Public Function UploadTerminal(ByVal companycode As String, ByVal hardware1 As String, ByVal hardware2 As String) As SqlDataReader
        Dim param() As String = {"operation", "suboperation", "companyid", "hardwareid1", "hardwareid2"}
        Dim paramValue() As String = {0, 5, companycode, hardware1, hardware2}
        Dim dr As SqlDataReader
        dr = GenericDA2.ManageQuery(param, paramValue, "spwUserAccounts", 2, 0)
        Return dr
    End Function

    ''' <summary>
    ''' Sends the company code, user name, password and terminal id as four text values to
    ''' spmwAuthentication with operation 0 and soperation 0. The caller reads the outcome from the
    ''' returned reader.
    ''' </summary>
    Public Shared Function exeAuthentication(ByVal companycode As String, ByVal username As String, ByVal userpass As String, ByVal terminalid As String) As SqlDataReader
        Dim param() As String = {"operation", "soperation", "companycode", "username", "userpass", "terminalid"}
        Dim paramValue() As String = {0, 0, companycode, username, userpass, terminalid}
        Dim dr As SqlDataReader
        dr = GenericDA.ManageQuery(param, paramValue, "spmwAuthentication", 0, 1)
        Return dr
    End Function

    ''' <summary>
    ''' Download webservice
    ''' </summary>
    Public Shared Function DownloadEmployees(ByVal branchid As Long, ByVal warehouseid As Long) As SqlDataReader
        ' Each Download method sends an operation and soperation pair to spmwDownload, and the
        ' same soperation is reused under both operations. For example, soperation 12 with
        ' operation 0 is DownloadBusinessTypes, and with operation 1 it is DownloadCashflows. Copy
        ' both numbers together when adding a call.
        Dim param() As String = {"operation", "soperation", "branchid", "warehouseid"}
        ' branchid and warehouseid are Long values converted to text here, so branch 3 is sent as
        ' "3".
        Dim paramValue() As String = {0, 0, branchid, warehouseid}
        Dim dr As SqlDataReader
        dr = GenericDA.ManageQuery(param, paramValue, "spmwDownload", 0, 1)
        Return dr
    End Function
    Public Shared Function DownloadWarehouses(ByVal warehouseid As Long) As SqlDataReader
        Dim param() As String = {"operation", "soperation", "warehouseid"}
        ' Takes only a warehouse id, under soperation 1.
        Dim paramValue() As String = {0, 1, warehouseid}
        Dim dr As SqlDataReader
        dr = GenericDA.ManageQuery(param, paramValue, "spmwDownload", 0, 1)
        Return dr
    End Function
    Public Shared Function DownloadProducts(ByVal branchid As Long) As SqlDataReader
        Dim param() As String = {"operation", "soperation", "branchid"}
        ' Takes only a branch id, under soperation 2.
        Dim paramValue() As String = {0, 2, branchid}
        Dim dr As SqlDataReader
        dr = GenericDA.ManageQuery(param, paramValue, "spmwDownload", 0, 1)
        Return dr
    End Function
    Public Shared Function DownloadInventory(ByVal branchid As Long, ByVal warehouseid As Long) As SqlDataReader
        Dim param() As String = {"operation", "soperation", "branchid", "warehouseid"}
        ' soperation 3 sends the id as warehouseid. DownloadLocalInventory uses soperation 16 and
        ' the name localwarehouseid instead.
        Dim paramValue() As String = {0, 3, branchid, warehouseid}
        Dim dr As SqlDataReader
        dr = GenericDA.ManageQuery(param, paramValue, "spmwDownload", 0, 1)
        Return dr
    End Function

    Public Shared Function DownloadLocalInventory(ByVal branchid As Long, ByVal localwarehouseid As Long) As SqlDataReader
        ' localwarehouseid is its own parameter name, and soperation 16 is the highest selector
        ' number used in this file.
        Dim param() As String = {"operation", "soperation", "branchid", "localwarehouseid"}
        Dim paramValue() As String = {0, 16, branchid, localwarehouseid}
        Dim dr As SqlDataReader
        dr = GenericDA.ManageQuery(param, paramValue, "spmwDownload", 0, 1)
        Return dr
    End Function

    Public Shared Function DownloadEmployeeTypes() As SqlDataReader
        Dim param() As String = {"operation", "soperation"}
        ' Only the selector is sent, so the result cannot depend on branch or warehouse.
        Dim paramValue() As String = {0, 4}
        Dim dr As SqlDataReader
        dr = GenericDA.ManageQuery(param, paramValue, "spmwDownload", 0, 1)
        Return dr
    End Function
    Public Shared Function DownloadBusinessTypes() As SqlDataReader
        Dim param() As String = {"operation", "soperation"}
        ' Operation 0 with soperation 12. DownloadCashflows reuses 12 under operation 1.
        Dim paramValue() As String = {0, 12}
        Dim dr As SqlDataReader
        dr = GenericDA.ManageQuery(param, paramValue, "spmwDownload", 0, 1)
        Return dr
    End Function

    Public Shared Function DownloadVendors(ByVal branchid As Long, ByVal warehouseid As Long) As SqlDataReader
        Dim param() As String = {"operation", "soperation", "branchid", "warehouseid"}
        ' Operation 0 with soperation 13. DownloadCashDisbursement reuses 13 under operation 1.
        Dim paramValue() As String = {0, 13, branchid, warehouseid}
        Dim dr As SqlDataReader
        dr = GenericDA.ManageQuery(param, paramValue, "spmwDownload", 0, 1)
        Return dr
    End Function
    ''' <summary>
    ''' Takes warehouseid before branchid, the reverse of the other Download methods. Both are Long,
    ''' so swapped arguments still compile. The name array follows the same order as the value
    ''' array, which keeps each value under its own name.
    ''' </summary>
    Public Shared Function DownloadCashflows(ByVal warehouseid As Long, ByVal branchid As Long) As SqlDataReader
        Dim param() As String = {"operation", "soperation", "warehouseid", "branchid"}
        Dim paramValue() As String = {1, 12, warehouseid, branchid}
        Dim dr As SqlDataReader
        dr = GenericDA.ManageQuery(param, paramValue, "spmwDownload", 0, 1)
        Return dr
    End Function
    Public Shared Function DownloadCashDisbursement(ByVal warehouseid As Long, ByVal branchid As Long) As SqlDataReader
        Dim param() As String = {"operation", "soperation", "warehouseid", "branchid"}
        ' Operation 1 with soperation 13, and the same warehouse-first argument order as
        ' DownloadCashflows.
        Dim paramValue() As String = {1, 13, warehouseid, branchid}
        Dim dr As SqlDataReader
        dr = GenericDA.ManageQuery(param, paramValue, "spmwDownload", 0, 1)
        Return dr
    End Function

    Public Shared Function DownloadExpenseTypes(ByVal branchid As Long, ByVal warehouseid As Long) As SqlDataReader
        Dim param() As String = {"operation", "soperation", "branchid", "warehouseid"}
        ' Operation 0 with soperation 14. DownloadTransactionsPertype uses 14 under operation 1.
        Dim paramValue() As String = {0, 14, branchid, warehouseid}
        Dim dr As SqlDataReader
        dr = GenericDA.ManageQuery(param, paramValue, "spmwDownload", 0, 1)
        Return dr
    End Function
    Public Shared Function DownloadPaymentMode() As SqlDataReader
        Dim param() As String = {"operation", "soperation"}
        ' soperation 15 appears only here in this file, and only the selector is sent.
        Dim paramValue() As String = {0, 15}
        Dim dr As SqlDataReader
        dr = GenericDA.ManageQuery(param, paramValue, "spmwDownload", 0, 1)
        Return dr
    End Function

    Public Shared Function DownloadBanks(ByVal dateupdated As String) As SqlDataReader
        Dim param() As String = {"operation", "soperation", "dateupdated"}
        ' dateupdated is a String passed unchanged, so the procedure receives whatever date format
        ' the caller supplies.
        Dim paramValue() As String = {0, 8, dateupdated}
        Dim dr As SqlDataReader
        dr = GenericDA.ManageQuery(param, paramValue, "spmwDownload", 0, 1)
        Return dr
    End Function
    Public Shared Function DownloadOnHoldChecks() As SqlDataReader
        Dim param() As String = {"operation", "soperation"}
        ' Operation 0 with soperation 9. DownloadPayment uses 9 under operation 1.
        Dim paramValue() As String = {0, 9}
        Dim dr As SqlDataReader
        dr = GenericDA.ManageQuery(param, paramValue, "spmwDownload", 0, 1)
        Return dr
    End Function

    Public Shared Function DownloadDiscountTypes() As SqlDataReader
        Dim param() As String = {"operation", "soperation"}
        ' Operation 0 with soperation 11. DownloadPaymentDetails uses 11 under operation 1.
        Dim paramValue() As String = {0, 11}
        Dim dr As SqlDataReader
        dr = GenericDA.ManageQuery(param, paramValue, "spmwDownload", 0, 1)
        Return dr
    End Function
    Public Shared Function DownloadItemTax(ByVal dateupdated As String) As SqlDataReader
        Dim param() As String = {"operation", "soperation", "dateupdated"}
        ' Operation 0 with soperation 10. DownloadPaymentCheck uses 10 under operation 1.
        Dim paramValue() As String = {0, 10, dateupdated}
        Dim dr As SqlDataReader
        dr = GenericDA.ManageQuery(param, paramValue, "spmwDownload", 0, 1)
        Return dr
    End Function

    ''' <summary>
    ''' download transactional
    ''' </summary>
    Public Shared Function DownloadCustomers(ByVal dateupdated As String, ByVal empid As Long) As SqlDataReader
        Dim param() As String = {"operation", "soperation", "dateupdated", "empid"}
        ' empid is a Long here but a String in DownloadArea and the operation 1 downloads. Either
        ' way it becomes text in the array, so the procedure receives the same kind of value.
        Dim paramValue() As String = {0, 5, dateupdated, empid}
        Dim dr As SqlDataReader
        dr = GenericDA.ManageQuery(param, paramValue, "spmwDownload", 0, 1)
        Return dr
    End Function
    Public Shared Function DownloadCMTypes(ByVal dateupdated As String) As SqlDataReader
        Dim param() As String = {"operation", "soperation", "dateupdated"}
        ' Operation 0 with soperation 6. DownloadInvoices uses 6 under operation 1.
        Dim paramValue() As String = {0, 6, dateupdated}
        Dim dr As SqlDataReader
        dr = GenericDA.ManageQuery(param, paramValue, "spmwDownload", 0, 1)
        Return dr
    End Function
    Public Shared Function DownloadArea(ByVal dateupdated As String, ByVal empid As String) As SqlDataReader
        Dim param() As String = {"operation", "soperation", "dateupdated", "empid"}
        ' soperation 7 sends dateupdated and empid, and empid is already text here.
        Dim paramValue() As String = {0, 7, dateupdated, empid}
        Dim dr As SqlDataReader
        dr = GenericDA.ManageQuery(param, paramValue, "spmwDownload", 0, 1)
        Return dr
    End Function
    Public Shared Function DownloadTransactions(ByVal branchid As Long, ByVal warehouseid As Long, ByVal dateupdated As String, ByVal empid As String) As SqlDataReader
        Dim param() As String = {"operation", "soperation", "branchid", "warehouseid", "dateupdated", "empid"}
        ' Operation 1 with soperation 0. DownloadEmployees uses operation 0 with soperation 0 and
        ' only the branch and warehouse names.
        Dim paramValue() As String = {1, 0, branchid, warehouseid, dateupdated, empid}
        Dim dr As SqlDataReader
        dr = GenericDA.ManageQuery(param, paramValue, "spmwDownload", 0, 1)
        Return dr
    End Function

    Public Shared Function DownloadTransactionsPertype(ByVal branchid As Long, ByVal warehouseid As Long, ByVal dateupdated As String, ByVal empid As String, ByVal transtype As String) As SqlDataReader
        Dim param() As String = {"operation", "soperation", "branchid", "warehouseid", "dateupdated", "empid", "transtype"}
        ' Same four inputs as DownloadTransactions plus transtype, under operation 1 with
        ' soperation 14.
        Dim paramValue() As String = {1, 14, branchid, warehouseid, dateupdated, empid, transtype}
        Dim dr As SqlDataReader
        dr = GenericDA.ManageQuery(param, paramValue, "spmwDownload", 0, 1)
        Return dr
    End Function
    Public Shared Function DownloadInvoices(ByVal branchid As Long, ByVal warehouseid As Long, ByVal dateupdated As String, ByVal empid As String) As SqlDataReader
        Dim param() As String = {"operation", "soperation", "branchid", "warehouseid", "dateupdated", "empid"}
        ' Operation 1 with soperation 6. DownloadCMTypes uses 6 under operation 0.
        Dim paramValue() As String = {1, 6, branchid, warehouseid, dateupdated, empid}
        Dim dr As SqlDataReader
        dr = GenericDA.ManageQuery(param, paramValue, "spmwDownload", 0, 1)
        Return dr
    End Function
    Public Shared Function DownloadPayment(ByVal branchid As Long, ByVal warehouseid As Long, ByVal dateupdated As String, ByVal empid As String) As SqlDataReader
        Dim param() As String = {"operation", "soperation", "branchid", "warehouseid", "dateupdated", "empid"}
        ' Operation 1 with soperation 9, paired with DownloadOnHoldChecks under operation 0.
        Dim paramValue() As String = {1, 9, branchid, warehouseid, dateupdated, empid}
        Dim dr As SqlDataReader
        dr = GenericDA.ManageQuery(param, paramValue, "spmwDownload", 0, 1)
        Return dr
    End Function
    Public Shared Function DownloadPaymentCheck(ByVal branchid As Long, ByVal warehouseid As Long, ByVal dateupdated As String, ByVal empid As String) As SqlDataReader
        Dim param() As String = {"operation", "soperation", "branchid", "warehouseid", "dateupdated", "empid"}
        ' Operation 1 with soperation 10, paired with DownloadItemTax under operation 0.
        Dim paramValue() As String = {1, 10, branchid, warehouseid, dateupdated, empid}
        Dim dr As SqlDataReader
        dr = GenericDA.ManageQuery(param, paramValue, "spmwDownload", 0, 1)
        Return dr
    End Function
    Public Shared Function DownloadPaymentDetails(ByVal branchid As Long, ByVal warehouseid As Long, ByVal dateupdated As String, ByVal empid As String) As SqlDataReader
        Dim param() As String = {"operation", "soperation", "branchid", "warehouseid", "dateupdated", "empid"}
        ' Operation 1 with soperation 11, paired with DownloadDiscountTypes under operation 0.
        Dim paramValue() As String = {1, 11, branchid, warehouseid, dateupdated, empid}
        Dim dr As SqlDataReader
        dr = GenericDA.ManageQuery(param, paramValue, "spmwDownload", 0, 1)
        Return dr
    End Function


    ''' <summary>
    ''' Upload WebService
    ''' </summary>
    Public Function UploadTrans() As SqlDataReader
        Dim param() As String = {"operation",
                                 "soperation",
                                 "invoicebranchid",
                                 "invoiceid",
                                 "invoiceno",
                                 "invoicedate",
                                 "branchid",
                                 "warehouseid",
                                 "customerid",
                                 "customername",
                                 "terminalid",
                                 "paymentmodeid",
                                 "pricereferenceid",
                                 "subtotaldiscountamt",
                                 "totalitems",
                                 "status",
                                 "authorizationid",
                                 "dateauthorized",
                                 "transtype",
                                 "memo",
                                 "cashierid",
                                 "datecreated",
                                 "documentno",
                                 "customerrefno",
                                 "dateposted",
                                 "datedue",
                                 "dateofdoc",
                                 "updatedbyid",
                                 "dateupdated",
                                 "salesrepid",
                                 "collectorid",
                                 "freightcharge",
                                 "freighttaxid",
                                 "customershiptoid",
                                 "shippingtypeid",
                                 "forapproval",
                                 "invoiceamount",
                                 "allowpartialdelivery",
                                 "withpurchaseorder",
                                 "itemcode",
                                 "lotno",
                                 "expiry",
                                 "qty",
                                 "unitcost",
                                 "price",
                                 "discounttypeid",
                                 "discountpercent",
                                 "itemtaxid",
                                 "taxpercent",
                                 "isvoid",
                                 "dauthorizationid",
                                 "subtotaldisc",
                                 "sc_pwddiscountpercent",
                                 "sc_pwd",
                                 "isadjusted",
                                 "detailstatus",
                                 "refinvoicedetailsid",
                                 "servedquantity",
                                 "employeetyid",
                                 "areaid",
                                 "isbadorder",
                                 "refinvoiceid",
                                 "cmtypeid"}
        ' The leading 0, 0 select this upload inside spmwUpload. UploadPayment uses 0, 1,
        ' UploadCustomer uses 0, 2, UploadPaymentCheck uses 0, 3, and UploadCashDisbursement uses
        ' 0, 4.
        Dim paramValue() As String = {0,
                                      0,
                                      minvoicebranchid,
                                      minvoiceid,
                                      minvoiceno,
                                      minvoicedate,
                                      mbranchid,
                                      mwarehouseid,
                                      mcustomerid,
                                      mcustomername,
                                      mterminalid,
                                      mpaymentmodeid,
                                      mpricereferenceid,
                                      msubtotaldiscountamt,
                                      mtotalitems,
                                      mstatus,
                                      mauthorizationid,
                                      mdateauthorized,
                                      mtranstype,
                                      mmemo,
                                      mcashierid,
                                      mdatecreated,
                                      mdocumentno,
                                      mcustomerrefno,
                                      mdateposted,
                                      mdatedue,
                                      mdateofdoc,
                                      mupdatedbyid,
                                      mdateupdated,
                                      msalesrepid,
                                      mcollectorid,
                                      mfreightcharge,
                                      mfreighttaxid,
                                      mcustomershiptoid,
                                      mshippingtypeid,
                                      mforapproval,
                                      minvoiceamount,
                                      mallowpartialdelivery,
                                      mwithpurchaseorder,
                                      mItemCode,
                                      mlotno,
                                      mexpiry,
                                      CDec(mqty),
                                      CDbl(mUnitCost),
                                      CDbl(mprice),
                                      CLng(mdiscounttypeid),
                                      CDec(mdiscountpercent),
                                      mitemtaxid,
                                      CDec(mtaxpercent),
                                      CBool(misvoid),
                                      CLng(mdauthorizationid),
                                      CDbl(msubtotaldisc),
                                      CDec(msc_pwddiscountpercent),
                                      CLng(msc_pwd),
                                      CBool(misadjusted),
                                      CInt(mdetailstatus),
                                      CLng(mrefinvoicedetailsid),
                                      CDec(mservedquantity),
                                      employeetyid,
                                      areaid,
                                      misbadorder,
                                      mrefinvoiceid,
                                      mcmtypeid}
        Dim dr As SqlDataReader
        ' Any InvalidCastException from the line-value conversions above is raised while the array
        ' is built, before this call, so a bad value never reaches the procedure.
        dr = GenericDA.ManageQuery(param, paramValue, "spmwUpload", 2, 0)
        Return dr
    End Function

    ''' <summary>
    ''' Sends one payment with its invoice and check details under operation 0 and soperation 1. Its
    ''' 28 names and 28 values are again paired by position.
    ''' </summary>
    Public Function UploadPayment() As SqlDataReader
        Dim param() As String = {"operation",
                                 "soperation",
                                 "paymentbranchid",
                                 "branchid",
                                 "terminalid",
                                 "orno",
                                 "datepaid",
                                 "cashierid",
                                 "customerid",
                                 "cash",
                                 "check",
                                 "change",
                                 "memo",
                                 "isvoid",
                                 "invoicebranchid",
                                 "paidamount",
                                 "invoiceamount",
                                 "invoicebalance",
                                 "checkno",
                                 "checkamount",
                                 "checkdate",
                                 "bankno",
                                 "accountno",
                                 "checkmemo", _
                                 "paymentid", _
                                 "transno", _
                                 "checkstatus", _
                                 "trtype"}
        ' isvoid takes the Boolean mpisvoid, sent as "True" or "False". memo takes mmemo, the same
        ' field UploadTrans sends, so a reused instance carries its memo into both uploads.
        Dim paramValue() As String = {0,
                                      1,
                                      mpaymentbranchid,
                                      mbranchid,
                                      mterminalid,
                                      morno,
                                      mdatepaid,
                                      mcashierid,
                                      mcustomerid,
                                      mcash,
                                      mcheck,
                                      mchange,
                                      mmemo,
                                      mpisvoid,
                                      minvoicebranchid,
                                      mpaidamount,
                                      minvoiceamount,
                                      minvoicebalance, _
                                      mcheckno, _
                                      mcheckamount, _
                                      mcheckdate, _
                                      mbankno, _
                                      maccountno, _
                                      mcheckmemo, _
                                      paymentid, _
                                      transno, _
                                      mcheckstatus, _
                                      mtrtype}
        Dim dr As SqlDataReader
        dr = GenericDA.ManageQuery(param, paramValue, "spmwUpload", 2, 0)
        Return dr
    End Function
    ''' <summary>
    ''' Sends the terminal id, two hardware values, the user name and the password from the fields
    ''' under operation 1 with soperation 4. UploadCashDisbursement uses soperation 4 under
    ''' operation 0, so the operation value decides which action runs.
    ''' </summary>
    Public Function UploadTerminalOnline() As SqlDataReader
        Dim param() As String = {"operation",
                                 "soperation",
                                "terminalid",
                                "hardware1",
                                "hardware2",
                                "username",
                                "password"}
        ' The String field terminalid is sent here, not the Long mterminalid used by the invoice
        ' and payment uploads.
        Dim paramValue() As String = {1, 4, terminalid, hardware1, hardware2, username, password}
        Dim dr As SqlDataReader
        dr = GenericDA.ManageQuery(param, paramValue, "spmwUpload", 2, 0)
        Return dr
    End Function

    Public Function UploadPaymentCheck() As SqlDataReader
        Dim param() As String = {"operation",
                                 "soperation",
                                "paymentcheckidMain"}
        ' Only the payment check id is sent, under the name paymentcheckidMain, with operation 0
        ' and soperation 3.
        Dim paramValue() As String = {0, 3, mpaymentcheckid}
        Dim dr As SqlDataReader
        dr = GenericDA.ManageQuery(param, paramValue, "spmwUpload", 2, 0)
        Return dr
    End Function


    Public Function updateDLInvoices() As SqlDataReader
        Dim param() As String = {"operation",
                                 "soperation",
                                 "invoicebranchid"}
        ' Operation 1 with soperation 6 is also the pair DownloadInvoices sends to spmwDownload.
        ' Here the procedure is spmwUpload, so a selector pair identifies an action only together
        ' with its procedure name.
        Dim paramValue() As String = {1, 6, minvoicebranchid}
        Dim dr As SqlDataReader
        dr = GenericDA.ManageQuery(param, paramValue, "spmwUpload", 2, 0)
        Return dr
    End Function

    Public Function dumINV(ByVal warehouseid As String) As SqlDataReader
        Dim param() As String = {"warehouseid"}
        ' spInventoryDump receives just a warehouseid parameter, with no operation or soperation.
        ' The id arrives as a String argument and is sent unchanged.
        Dim paramValue() As String = {warehouseid}
        Dim dr As SqlDataReader
        dr = GenericDA.ManageQuery(param, paramValue, "spInventoryDump", 2, 0)
        Return dr
    End Function

    ''' <summary>
    ''' Sends one customer record under operation 0 with soperation 2, using 28 names and 28 values
    ''' paired by position. It shares mcustomerid, mbranchid, mpricereferenceid, mpaymentmodeid and
    ''' mdatecreated with UploadTrans.
    ''' </summary>
    Public Function UploadCustomer() As SqlDataReader
        Dim param() As String = {"operation",
                                "soperation",
                                "customerid",
                                "branchid",
                                "companyname",
                                "creditlimit",
                                "blocked",
                                "pricereferenceid",
                                "paymentmodeid",
                                "tinno",
                                "idno",
                                "lastname",
                                "firstname",
                                "middlename",
                                "gender",
                                "birthdate",
                                "address",
                                "city",
                                "zipcode",
                                "telephone1",
                                "telephone2",
                                "fax",
                                "email",
                                "areaid",
                                "isactive",
                                "createdbyid",
                                "datecreated",
                                "businesstypeid"}
        ' idno receives moscapwdno, and areaid receives mareaid rather than the areaid field that
        ' UploadTrans reads. Names sent to the procedure and field names differ, so match them by
        ' position. An unset mbirthdate goes out as the text of the minimum Date.
        Dim paramValue() As String = {0,
                                      2,
                                      mcustomerid,
                                      mbranchid,
                                      mcompanyname,
                                      mcreditlimit,
                                      mblocked,
                                      mpricereferenceid,
                                      mpaymentmodeid,
                                      mtinno,
                                      moscapwdno,
                                      mlastname,
                                      mfirstname,
                                      mmiddlename,
                                      mgender,
                                      mbirthdate,
                                      maddress,
                                      mcity,
                                      mzipcode,
                                      mtelephone1,
                                      mtelephone2,
                                      mfax,
                                      memail,
                                      mareaid,
                                      misactive,
                                      mcreatedbyid,
                                      mdatecreated,
                                      mbusinesstypeid}
        Dim dr As SqlDataReader
        dr = GenericDA.ManageQuery(param, paramValue, "spmwUpload", 2, 0)
        Return dr
    End Function

    ''' <summary>
    ''' Sends one cash disbursement under operation 0 with soperation 4, using 19 names and 19
    ''' values paired by position.
    ''' </summary>
    Public Function UploadCashDisbursement() As SqlDataReader
        Dim param() As String = {"operation",
                                "soperation",
                                "cashdisid",
                                "cashdisdate",
                                "cashvendorid",
                                "cashexpenseid",
                                "cashvat",
                                "cashrefinvoice",
                                "cashdisamount",
                                "cashdispanelid",
                                "cashdiscomment",
                                "cashdisactualdate",
                                "status",
                                "cashdiscreatedbyid",
                                "cashdisdatecreated",
                                "cashdisapprovedby",
                                "cashdisdateapproved",
                                "cashdisupdatedbyid",
                                "cashdisdateupdated"}
        ' The date values here are Date fields, so an unset one is sent as the text of the minimum
        ' Date. cashvat is a Boolean and is sent as "True" or "False".
        Dim paramValue() As String = {0,
                                      4,
                                      cashdisid,
                                      cashdisdate,
                                      cashvendorid,
                                      cashexpenseid,
                                      cashvat,
                                      cashrefinvoice,
                                      cashdisamount,
                                      cashdispanelid,
                                      cashdiscomment,
                                      cashdisactualdate,
                                      mstatus,
                                      cashdiscreatedbyid,
                                      cashdisdatecreated,
                                      cashdisapprovedby,
                                      cashdisdateapproved,
                                      cashdisupdatedbyid,
                                      cashdisdateupdated}
        Dim dr As SqlDataReader
        dr = GenericDA.ManageQuery(param, paramValue, "spmwUpload", 2, 0)
        Return dr
    End Function


    ''' <summary>
    ''' Searches inventory for a branch, a warehouse and a search string under operation 0 with
    ''' soperation 0, and returns a reader. It is the only call to spmwGetData in this class.
    ''' </summary>
    Public Shared Function GetInventory(ByVal branchid As Long, ByVal warehouseid As Long, ByVal search As String) As SqlDataReader
        Dim param() As String = {"operation", "soperation", "branchid", "warehouseid", "search"}
        Dim paramValue() As String = {0, 0, branchid, warehouseid, search}
        Dim dr As SqlDataReader
        dr = GenericDA.ManageQuery(param, paramValue, "spmwGetData", 0, 1)
        Return dr
    End Function
End Class
