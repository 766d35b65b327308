Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports System.Data.OleDb
Imports Oracle.ManagedDataAccess.Client
Partial Public Class PurchaseOrders
    ''' <summary>
    ''' Writes each purchase order to the purchaseorder table. An order is updated when a row with
    ''' its TxnID is found and inserted otherwise. When sub-table population is on, the method then
    ''' rewrites each order's linked transactions, lines and line groups. Errors are caught per
    ''' order, and per order within each child table; each one is logged with the statement text and
    ''' the loop moves on. Only a cancel ends the method early. oConnSQL must already be open,
    ''' because every command here runs on it and none opens it.
    ''' </summary>
    Private Sub SQLServerPopulate(_purchaseOrderList As List(Of PurchaseOrder))
        ' sql holds only the COUNT(*) existence statement. sqlcmd holds the UPDATE or INSERT being
        ' built for the current row, and the Catch blocks write that text to the log, so it has to
        ' reflect the statement in progress.
        Dim sql As String = ""
        Dim sqlcmd As String = ""
        ' sqlcmd2 collects the column names and sqlcmd3 the matching placeholders for every INSERT
        ' in this method, parent and child alike. Each insert clears both before it starts.
        Dim sqlcmd2 As String = ""
        Dim sqlcmd3 As String = ""

        ' rows is declared outside the loop and typed Object, so the comparison with 0 below is
        ' late-bound. When the existence check is skipped, rows still holds the previous order's
        ' count, or 0 for the first order, and that value alone picks update or insert.
        Dim rows As Object = 0

        Dim _parms As String = ""

        ' Orders are handled one at a time, in list order. For each one the method chooses update
        ' or insert from rows, builds the statement from the fields that have text, and runs it on
        ' oConnSQL. Child rows are not touched in this loop; they follow in separate passes once
        ' every order row has been handled.
        For Each item In _purchaseOrderList
            ' Each order has its own Try. A parse error, a rejected statement or a lost row costs
            ' only that order, and the For Each moves on to the next item.
            Try

                ' Cancel is checked once per order, before any work on it. Orders already written
                ' stay written, and leaving here also skips every child-table pass.
                If gCancel = True Then
                    ' CancelEvent is raised before leaving, so the caller learns the run stopped
                    ' early. Nothing in this method resets gCancel.
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' gRecordSent counts orders attempted, including ones that fail further down, and
                ' is reported against gtotalRecord.
                gRecordSent = gRecordSent + 1

                ' Cleared before the existence query, so a failure there logs an empty statement
                ' instead of the previous order's.
                sqlcmd = ""
                ' The status text is the same for every order, so only RecordEvent tells the
                ' listener which order is in progress.
                RaiseEvent StatusEvent("Sending to database: " + "PurchaseOrder")
                ' gRecordSent is not reset in this method, so across several calls during one load
                ' it keeps climbing. A second list of 500 orders after a first of 500 reports 501
                ' through 1,000, each against the gtotalRecord the caller set.
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The existence query runs only when user data fields are supported, no append mode
                ' is set or RefreshFromQB is writing. In every other case the branch below reuses
                ' whatever rows last held.
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    ' The statement counts rows instead of fetching them, so the result is a
                    ' single number however wide the table is.
                    sql = "SELECT COUNT(*) FROM purchaseorder WHERE TxnID = @TxnID"
                    ' commandSQL is not declared in this method, so each New here replaces the
                    ' object held by a variable that lives outside it. The Catch below disposes
                    ' whatever that variable holds when the failure happens.
                    commandSQL = New SqlCommand(sql, oConnSQL)
                    ' If() replaces a Nothing TxnID with an empty string, so the parameter always
                    ' carries a value. An empty string matches only rows whose TxnID is itself
                    ' empty.
                    commandSQL.Parameters.AddWithValue("@TxnID", If(item.TxnID, ""))

                    ' COUNT(*) comes back from ExecuteScalar as a boxed Integer. Any value above 0
                    ' means a row with this TxnID already exists.
                    rows = commandSQL.ExecuteScalar()
                    ' Dispose runs here only when ExecuteScalar returns normally. If the query
                    ' throws, the Catch at the end of the order disposes the command instead.
                    commandSQL.Dispose()
                End If

                ' Any positive count takes the update path. This includes several rows sharing one
                ' TxnID, and the update then changes every one of them.
                If rows > 0 Then
                    ' Only fields with text are written. A field that comes back empty leaves the
                    ' stored column as it was; it is never cleared to NULL here.
                    sqlcmd = "UPDATE purchaseorder Set "
                    ' A new SqlCommand for each order keeps parameters added for an earlier order
                    ' out of this statement.
                    commandSQL = New SqlCommand()
                    With commandSQL
                        .Parameters.Clear()

                        ' TimeCreated is the first SET item and has no leading comma, while every
                        ' later item starts with one. Keep that pattern if fields are added,
                        ' removed or reordered.
                        If item.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture and throws on
                            ' text it cannot read. The throw lands in the Catch at the end of this
                            ' order, so the whole order is logged and not written.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(item.TimeCreated))
                            ' Each SET item pairs a column with a placeholder, and the parameter
                            ' added just above supplies its value. Adding one without the other
                            ' makes the server reject the statement, and the order lands in the
                            ' Catch.
                            sqlcmd = sqlcmd + "TimeCreated=@TimeCreated"
                        End If

                        If item.TimeModified <> "" Then
                            ' The value is passed as a DateTime, so AddWithValue types the
                            ' parameter as a date and time, not as text. The same holds for every
                            ' Convert.ToDateTime field below.
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(item.TimeModified))
                            sqlcmd = sqlcmd + ",TimeModified=@TimeModified"
                        End If

                        If item.EditSequence <> "" Then
                            ' EditSequence is passed through as text without parsing, so whatever
                            ' QuickBooks returned is stored unchanged.
                            .Parameters.AddWithValue("@EditSequence", item.EditSequence)
                            sqlcmd = sqlcmd + ",EditSequence=@EditSequence"
                        End If

                        If item.TxnNumber <> "" Then
                            ' Integer.Parse throws on non-numeric text or on a value outside the
                            ' Int32 range, for example 2147483648. That sends the order to the
                            ' Catch and skips it.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(item.TxnNumber))
                            ' The parsed Int32 makes AddWithValue send an integer parameter, so
                            ' the column gets a number rather than the original text.
                            sqlcmd = sqlcmd + ",TxnNumber=@TxnNumber"
                        End If

                        If item.VendorRef_ListID <> "" Then
                            ' The ListID and FullName of a reference are checked separately. An
                            ' order that brings a FullName but an empty ListID updates only the
                            ' name column and leaves the stored ListID as it was.
                            .Parameters.AddWithValue("@VendorRef_ListID", item.VendorRef_ListID)
                            sqlcmd = sqlcmd + ",VendorRef_ListID=@VendorRef_ListID"
                        End If

                        If item.VendorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VendorRef_FullName", item.VendorRef_FullName)
                            sqlcmd = sqlcmd + ",VendorRef_FullName=@VendorRef_FullName"
                        End If

                        If item.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", item.ClassRef_ListID)
                            sqlcmd = sqlcmd + ",ClassRef_ListID=@ClassRef_ListID"
                        End If

                        If item.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", item.ClassRef_FullName)
                            sqlcmd = sqlcmd + ",ClassRef_FullName=@ClassRef_FullName"
                        End If

                        If item.InvSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_ListID", item.InvSiteRef_ListID)
                            ' The site reference follows the same split rule: each of the ListID
                            ' and FullName is written only when it has text of its own.
                            sqlcmd = sqlcmd + ",InvSiteRef_ListID=@InvSiteRef_ListID"
                        End If

                        If item.InvSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_FullName", item.InvSiteRef_FullName)
                            sqlcmd = sqlcmd + ",InvSiteRef_FullName=@InvSiteRef_FullName"
                        End If

                        If item.InvSiteLocRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", item.InvSiteLocRef_ListID)
                            ' The site location reference is a separate pair of columns from the
                            ' site reference, and each of its two halves is tested on its own.
                            sqlcmd = sqlcmd + ",InvSiteLocRef_ListID=@InvSiteLocRef_ListID"
                        End If

                        If item.InvSiteLocRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", item.InvSiteLocRef_FullName)
                            sqlcmd = sqlcmd + ",InvSiteLocRef_FullName=@InvSiteLocRef_FullName"
                        End If

                        If item.ShipToEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipToEntityRef_ListID", item.ShipToEntityRef_ListID)
                            ' The ship-to entity reference is written as its own ListID and
                            ' FullName pair, each skipped when empty.
                            sqlcmd = sqlcmd + ",ShipToEntityRef_ListID=@ShipToEntityRef_ListID"
                        End If

                        If item.ShipToEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipToEntityRef_FullName", item.ShipToEntityRef_FullName)
                            sqlcmd = sqlcmd + ",ShipToEntityRef_FullName=@ShipToEntityRef_FullName"
                        End If

                        If item.TemplateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", item.TemplateRef_ListID)
                            ' The template reference columns follow the same rule, so an order
                            ' without a template leaves any stored template untouched.
                            sqlcmd = sqlcmd + ",TemplateRef_ListID=@TemplateRef_ListID"
                        End If

                        If item.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", item.TemplateRef_FullName)
                            sqlcmd = sqlcmd + ",TemplateRef_FullName=@TemplateRef_FullName"
                        End If

                        ' TxnDate, DueDate and ExpectedDate are parsed the same way as
                        ' TimeCreated; one unreadable date skips the whole order.
                        If item.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(item.TxnDate))
                            sqlcmd = sqlcmd + ",TxnDate=@TxnDate"
                        End If

                        If item.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", item.RefNumber)
                            ' RefNumber is stored as text, so leading zeros or letters in the
                            ' reference survive unchanged.
                            sqlcmd = sqlcmd + ",RefNumber=@RefNumber"
                        End If

                        If item.VendorAddress_Addr1 <> "" Then
                            ' The vendor address is spread over ten columns: Addr1 through Addr5,
                            ' City, State, PostalCode, Country and Note. Because empty parts are
                            ' skipped, an address whose Addr3 was removed in QuickBooks still
                            ' shows the old Addr3 in the stored row after this update.
                            .Parameters.AddWithValue("@VendorAddress_Addr1", item.VendorAddress_Addr1)
                            sqlcmd = sqlcmd + ",VendorAddress_Addr1=@VendorAddress_Addr1"
                        End If

                        If item.VendorAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr2", item.VendorAddress_Addr2)
                            sqlcmd = sqlcmd + ",VendorAddress_Addr2=@VendorAddress_Addr2"
                        End If

                        If item.VendorAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr3", item.VendorAddress_Addr3)
                            sqlcmd = sqlcmd + ",VendorAddress_Addr3=@VendorAddress_Addr3"
                        End If

                        If item.VendorAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr4", item.VendorAddress_Addr4)
                            sqlcmd = sqlcmd + ",VendorAddress_Addr4=@VendorAddress_Addr4"
                        End If

                        If item.VendorAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr5", item.VendorAddress_Addr5)
                            sqlcmd = sqlcmd + ",VendorAddress_Addr5=@VendorAddress_Addr5"
                        End If

                        If item.VendorAddress_City <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_City", item.VendorAddress_City)
                            sqlcmd = sqlcmd + ",VendorAddress_City=@VendorAddress_City"
                        End If

                        If item.VendorAddress_State <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_State", item.VendorAddress_State)
                            sqlcmd = sqlcmd + ",VendorAddress_State=@VendorAddress_State"
                        End If

                        If item.VendorAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_PostalCode", item.VendorAddress_PostalCode)
                            sqlcmd = sqlcmd + ",VendorAddress_PostalCode=@VendorAddress_PostalCode"
                        End If

                        If item.VendorAddress_Country <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Country", item.VendorAddress_Country)
                            sqlcmd = sqlcmd + ",VendorAddress_Country=@VendorAddress_Country"
                        End If

                        If item.VendorAddress_Note <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Note", item.VendorAddress_Note)
                            sqlcmd = sqlcmd + ",VendorAddress_Note=@VendorAddress_Note"
                        End If

                        If item.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", item.ShipAddress_Addr1)
                            ' The ship address uses the same ten parts under ShipAddress_ names,
                            ' and each part keeps its stored value when the order brings it empty.
                            sqlcmd = sqlcmd + ",ShipAddress_Addr1=@ShipAddress_Addr1"
                        End If

                        If item.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", item.ShipAddress_Addr2)
                            sqlcmd = sqlcmd + ",ShipAddress_Addr2=@ShipAddress_Addr2"
                        End If

                        If item.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", item.ShipAddress_Addr3)
                            sqlcmd = sqlcmd + ",ShipAddress_Addr3=@ShipAddress_Addr3"
                        End If

                        If item.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", item.ShipAddress_Addr4)
                            sqlcmd = sqlcmd + ",ShipAddress_Addr4=@ShipAddress_Addr4"
                        End If

                        If item.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", item.ShipAddress_Addr5)
                            sqlcmd = sqlcmd + ",ShipAddress_Addr5=@ShipAddress_Addr5"
                        End If

                        If item.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", item.ShipAddress_City)
                            sqlcmd = sqlcmd + ",ShipAddress_City=@ShipAddress_City"
                        End If

                        If item.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", item.ShipAddress_State)
                            sqlcmd = sqlcmd + ",ShipAddress_State=@ShipAddress_State"
                        End If

                        If item.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", item.ShipAddress_PostalCode)
                            sqlcmd = sqlcmd + ",ShipAddress_PostalCode=@ShipAddress_PostalCode"
                        End If

                        If item.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", item.ShipAddress_Country)
                            sqlcmd = sqlcmd + ",ShipAddress_Country=@ShipAddress_Country"
                        End If

                        If item.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", item.ShipAddress_Note)
                            sqlcmd = sqlcmd + ",ShipAddress_Note=@ShipAddress_Note"
                        End If

                        If item.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", item.TermsRef_ListID)
                            ' The terms reference is another ListID and FullName pair written
                            ' independently of each other.
                            sqlcmd = sqlcmd + ",TermsRef_ListID=@TermsRef_ListID"
                        End If

                        If item.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", item.TermsRef_FullName)
                            sqlcmd = sqlcmd + ",TermsRef_FullName=@TermsRef_FullName"
                        End If

                        If item.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(item.DueDate))
                            ' DueDate and ExpectedDate are typed as dates by AddWithValue, so the
                            ' columns receive date values rather than the original text.
                            sqlcmd = sqlcmd + ",DueDate=@DueDate"
                        End If

                        If item.ExpectedDate <> "" Then
                            .Parameters.AddWithValue("@ExpectedDate", Convert.ToDateTime(item.ExpectedDate))
                            sqlcmd = sqlcmd + ",ExpectedDate=@ExpectedDate"
                        End If

                        If item.ShipMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", item.ShipMethodRef_ListID)
                            ' The ship method reference is written as its own pair, each half only
                            ' when it has text.
                            sqlcmd = sqlcmd + ",ShipMethodRef_ListID=@ShipMethodRef_ListID"
                        End If

                        If item.ShipMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", item.ShipMethodRef_FullName)
                            sqlcmd = sqlcmd + ",ShipMethodRef_FullName=@ShipMethodRef_FullName"
                        End If

                        If item.FOB <> "" Then
                            .Parameters.AddWithValue("@FOB", item.FOB)
                            ' FOB is stored as plain text with no parsing.
                            sqlcmd = sqlcmd + ",FOB=@FOB"
                        End If

                        If item.TotalAmount <> "" Then
                            ' Convert.ToDecimal reads the text with the invariant culture, so
                            ' "12.50" gives 12.50 whatever the machine's regional settings.
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(item.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                            ' The decimal result makes AddWithValue send a Decimal parameter, so
                            ' the column receives the exact value without passing through floating
                            ' point.
                            sqlcmd = sqlcmd + ",TotalAmount=@TotalAmount"
                        End If

                        If item.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", item.CurrencyRef_ListID)
                            ' The currency reference is written as a ListID and FullName pair,
                            ' independent of ExchangeRate below.
                            sqlcmd = sqlcmd + ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If

                        If item.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", item.CurrencyRef_FullName)
                            sqlcmd = sqlcmd + ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If

                        If item.ExchangeRate <> "" Then
                            ' ExchangeRate and TotalAmountInHomeCurrency go through the same
                            ' invariant-culture decimal parse as TotalAmount.
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(item.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            sqlcmd = sqlcmd + ",ExchangeRate=@ExchangeRate"
                        End If

                        If item.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(item.TotalAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            ' The home-currency total is written independently of TotalAmount and
                            ' ExchangeRate. The stored row keeps whatever QuickBooks reported and
                            ' never recomputes one from the others.
                            sqlcmd = sqlcmd + ",TotalAmountInHomeCurrency=@TotalAmountInHomeCurrency"
                        End If

                        If item.Memo <> "" Then
                            ' The column is bracketed as [Memo] so it is read as an identifier.
                            ' The parameter is named @FooMemo, and only that name has to match the
                            ' placeholder in the statement text.
                            .Parameters.AddWithValue("@FooMemo", item.Memo)
                            sqlcmd = sqlcmd + ",[Memo]=@FooMemo"
                        End If

                        If item.VendorMsg <> "" Then
                            .Parameters.AddWithValue("@VendorMsg", item.VendorMsg)
                            ' VendorMsg is stored as text exactly as returned.
                            sqlcmd = sqlcmd + ",VendorMsg=@VendorMsg"
                        End If

                        If item.IsToBePrinted <> "" Then
                            ' Convert.ToBoolean accepts only "True" or "False", in any casing and
                            ' with surrounding spaces. Other text such as "1" or "Y" throws and
                            ' skips the order.
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(item.IsToBePrinted))
                            ' The Boolean result makes AddWithValue send a bit parameter, so
                            ' "True" is stored as 1 and "false" as 0.
                            sqlcmd = sqlcmd + ",IsToBePrinted=@IsToBePrinted"
                        End If

                        If item.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(item.IsToBeEmailed))
                            sqlcmd = sqlcmd + ",IsToBeEmailed=@IsToBeEmailed"
                        End If

                        If item.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(item.IsTaxIncluded))
                            sqlcmd = sqlcmd + ",IsTaxIncluded=@IsTaxIncluded"
                        End If

                        If item.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", item.SalesTaxCodeRef_ListID)
                            ' The sales tax code reference is written as its own pair, each half
                            ' skipped when empty.
                            sqlcmd = sqlcmd + ",SalesTaxCodeRef_ListID=@SalesTaxCodeRef_ListID"
                        End If

                        If item.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", item.SalesTaxCodeRef_FullName)
                            sqlcmd = sqlcmd + ",SalesTaxCodeRef_FullName=@SalesTaxCodeRef_FullName"
                        End If

                        If item.Other1 <> "" Then
                            .Parameters.AddWithValue("@Other1", item.Other1)
                            ' Other1 and Other2 are free-text columns copied as they arrive.
                            sqlcmd = sqlcmd + ",Other1=@Other1"
                        End If

                        If item.Other2 <> "" Then
                            .Parameters.AddWithValue("@Other2", item.Other2)
                            sqlcmd = sqlcmd + ",Other2=@Other2"
                        End If

                        If item.IsManuallyClosed <> "" Then
                            .Parameters.AddWithValue("@IsManuallyClosed", Convert.ToBoolean(item.IsManuallyClosed))
                            sqlcmd = sqlcmd + ",IsManuallyClosed=@IsManuallyClosed"
                        End If

                        If item.IsFullyReceived <> "" Then
                            .Parameters.AddWithValue("@IsFullyReceived", Convert.ToBoolean(item.IsFullyReceived))
                            sqlcmd = sqlcmd + ",IsFullyReceived=@IsFullyReceived"
                        End If

                        If item.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", item.ExternalGUID)
                            ' ExternalGUID is stored as text and not parsed as a Guid, so no
                            ' format check is made on it.
                            sqlcmd = sqlcmd + ",ExternalGUID=@ExternalGUID"
                        End If

                        If item.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", item.CustomField1)
                            ' CustomField1 through CustomField15 are fifteen text columns handled
                            ' the same way: each is set only when the order carries a value for
                            ' it.
                            sqlcmd = sqlcmd + ",CustomField1=@CustomField1"
                        End If

                        If item.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", item.CustomField2)
                            sqlcmd = sqlcmd + ",CustomField2=@CustomField2"
                        End If

                        If item.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", item.CustomField3)
                            sqlcmd = sqlcmd + ",CustomField3=@CustomField3"
                        End If

                        If item.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", item.CustomField4)
                            sqlcmd = sqlcmd + ",CustomField4=@CustomField4"
                        End If

                        If item.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", item.CustomField5)
                            sqlcmd = sqlcmd + ",CustomField5=@CustomField5"
                        End If

                        If item.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", item.CustomField6)
                            sqlcmd = sqlcmd + ",CustomField6=@CustomField6"
                        End If

                        If item.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", item.CustomField7)
                            sqlcmd = sqlcmd + ",CustomField7=@CustomField7"
                        End If

                        If item.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", item.CustomField8)
                            sqlcmd = sqlcmd + ",CustomField8=@CustomField8"
                        End If

                        If item.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", item.CustomField9)
                            sqlcmd = sqlcmd + ",CustomField9=@CustomField9"
                        End If

                        If item.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", item.CustomField10)
                            sqlcmd = sqlcmd + ",CustomField10=@CustomField10"
                        End If

                        If item.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", item.CustomField11)
                            sqlcmd = sqlcmd + ",CustomField11=@CustomField11"
                        End If

                        If item.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", item.CustomField12)
                            sqlcmd = sqlcmd + ",CustomField12=@CustomField12"
                        End If

                        If item.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", item.CustomField13)
                            sqlcmd = sqlcmd + ",CustomField13=@CustomField13"
                        End If

                        If item.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", item.CustomField14)
                            sqlcmd = sqlcmd + ",CustomField14=@CustomField14"
                        End If

                        If item.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", item.CustomField15)
                            sqlcmd = sqlcmd + ",CustomField15=@CustomField15"
                        End If

                        ' LSData is the one column written on every update, always as an empty
                        ' string, whatever the order holds. The insert path does not list it, so a
                        ' new row gets the column's default.
                        .Parameters.AddWithValue("@LSData", "")
                        ' LSData is always appended, so the SET list is never empty. An order
                        ' whose other fields are all empty still yields "UPDATE purchaseorder Set
                        ' LSData=@LSData WHERE TxnID=@TxnID" once the Replace below has run.
                        sqlcmd = sqlcmd + ",LSData=@LSData"
                        ' The Replace removes the comma left behind when TimeCreated is missing.
                        ' For example, "UPDATE purchaseorder Set ,TimeModified=@TimeModified,..."
                        ' becomes "UPDATE purchaseorder Set TimeModified=@TimeModified,...". The
                        ' match is exact and case-sensitive, so the opening text of sqlcmd and
                        ' this search text have to stay identical.
                        sqlcmd = sqlcmd.Replace("UPDATE purchaseorder Set ,", "UPDATE purchaseorder Set ")

                        ' UserData follows the skip-when-empty rule, so an existing value survives
                        ' an order that brings none.
                        If item.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", item.UserData)
                            ' UserData is appended after the Replace. By then LSData is already in
                            ' the list, so its leading comma always follows another item.
                            sqlcmd = sqlcmd + ",UserData=@UserData"
                        End If

                        ' The WHERE clause has to be the last text appended. Any SET item added
                        ' below this point would land behind the WHERE and break the statement.
                        .Parameters.AddWithValue("@TxnID", If(item.TxnID, ""))
                        ' The update is keyed on TxnID alone. No other column narrows the match.
                        sqlcmd = sqlcmd + " WHERE TxnID=@TxnID"

                        ' Connection and text are set after all parameters are added. The
                        ' statement runs as plain text on the shared connection.
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        ' The finished text goes to the command, and sqlcmd keeps the same text
                        ' for the log line in the Catch.
                        .CommandText = sqlcmd
                    End With

                    ' The update counter rises only after the statement has run, so a failed
                    ' update is not counted.
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    ' gRowsUpdated counts update statements run, not rows changed, because the
                    ' return value of ExecuteNonQuery is not read. An update whose WHERE matched
                    ' nothing still counts one; this can happen when rows was carried over from
                    ' the previous order.
                    gRowsUpdated = gRowsUpdated + 1

                Else
                    ' Both lists have to start empty; otherwise the previous insert's columns
                    ' would be carried into this statement.
                    sqlcmd2 = ""
                    sqlcmd3 = ""
                    ' The column list in sqlcmd2 and the value list in sqlcmd3 are built in step,
                    ' so each field adds its column name and its placeholder at the same position.
                    ' Fields with no text are left out of both lists, and the new row takes the
                    ' column default for them.
                    sqlcmd = "INSERT INTO purchaseorder ( "
                    ' A new command for each insert keeps parameters from an earlier statement out
                    ' of this one.
                    commandSQL = New SqlCommand()

                    With commandSQL
                        .Parameters.Clear()

                        ' TxnID is the first column and has no leading comma; every later column
                        ' and placeholder starts with one.
                        If item.TxnID <> "" Then
                            ' When TxnID has text it is the first column. When it is empty, the
                            ' first field that has text starts with a comma, and TrimStart at the
                            ' end removes it: ",TimeCreated" becomes "TimeCreated".
                            .Parameters.AddWithValue("@TxnID", item.TxnID)
                            sqlcmd2 = sqlcmd2 + "TxnID"
                            sqlcmd3 = sqlcmd3 + "@TxnID"
                        End If

                        If item.TimeCreated <> "" Then
                            ' Date and number text is parsed here just as on the update path, and
                            ' the same failures skip the order.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(item.TimeCreated))
                            sqlcmd2 = sqlcmd2 + ",TimeCreated"
                            sqlcmd3 = sqlcmd3 + ",@TimeCreated"
                        End If

                        If item.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(item.TimeModified))
                            sqlcmd2 = sqlcmd2 + ",TimeModified"
                            sqlcmd3 = sqlcmd3 + ",@TimeModified"
                        End If

                        If item.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", item.EditSequence)
                            sqlcmd2 = sqlcmd2 + ",EditSequence"
                            sqlcmd3 = sqlcmd3 + ",@EditSequence"
                        End If

                        If item.TxnNumber <> "" Then
                            ' TxnNumber goes through the same Integer.Parse as on the update path,
                            ' so a value outside the Int32 range skips the insert as well.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(item.TxnNumber))
                            sqlcmd2 = sqlcmd2 + ",TxnNumber"
                            sqlcmd3 = sqlcmd3 + ",@TxnNumber"
                        End If

                        If item.VendorRef_ListID <> "" Then
                            .Parameters.AddWithValue("@VendorRef_ListID", item.VendorRef_ListID)
                            sqlcmd2 = sqlcmd2 + ",VendorRef_ListID"
                            sqlcmd3 = sqlcmd3 + ",@VendorRef_ListID"
                        End If

                        If item.VendorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VendorRef_FullName", item.VendorRef_FullName)
                            sqlcmd2 = sqlcmd2 + ",VendorRef_FullName"
                            sqlcmd3 = sqlcmd3 + ",@VendorRef_FullName"
                        End If

                        If item.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", item.ClassRef_ListID)
                            sqlcmd2 = sqlcmd2 + ",ClassRef_ListID"
                            sqlcmd3 = sqlcmd3 + ",@ClassRef_ListID"
                        End If

                        If item.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", item.ClassRef_FullName)
                            sqlcmd2 = sqlcmd2 + ",ClassRef_FullName"
                            sqlcmd3 = sqlcmd3 + ",@ClassRef_FullName"
                        End If

                        If item.InvSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_ListID", item.InvSiteRef_ListID)
                            sqlcmd2 = sqlcmd2 + ",InvSiteRef_ListID"
                            sqlcmd3 = sqlcmd3 + ",@InvSiteRef_ListID"
                        End If

                        If item.InvSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_FullName", item.InvSiteRef_FullName)
                            sqlcmd2 = sqlcmd2 + ",InvSiteRef_FullName"
                            sqlcmd3 = sqlcmd3 + ",@InvSiteRef_FullName"
                        End If

                        If item.InvSiteLocRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", item.InvSiteLocRef_ListID)
                            sqlcmd2 = sqlcmd2 + ",InvSiteLocRef_ListID"
                            sqlcmd3 = sqlcmd3 + ",@InvSiteLocRef_ListID"
                        End If

                        If item.InvSiteLocRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", item.InvSiteLocRef_FullName)
                            sqlcmd2 = sqlcmd2 + ",InvSiteLocRef_FullName"
                            sqlcmd3 = sqlcmd3 + ",@InvSiteLocRef_FullName"
                        End If

                        If item.ShipToEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipToEntityRef_ListID", item.ShipToEntityRef_ListID)
                            sqlcmd2 = sqlcmd2 + ",ShipToEntityRef_ListID"
                            sqlcmd3 = sqlcmd3 + ",@ShipToEntityRef_ListID"
                        End If

                        If item.ShipToEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipToEntityRef_FullName", item.ShipToEntityRef_FullName)
                            sqlcmd2 = sqlcmd2 + ",ShipToEntityRef_FullName"
                            sqlcmd3 = sqlcmd3 + ",@ShipToEntityRef_FullName"
                        End If

                        If item.TemplateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", item.TemplateRef_ListID)
                            sqlcmd2 = sqlcmd2 + ",TemplateRef_ListID"
                            sqlcmd3 = sqlcmd3 + ",@TemplateRef_ListID"
                        End If

                        If item.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", item.TemplateRef_FullName)
                            sqlcmd2 = sqlcmd2 + ",TemplateRef_FullName"
                            sqlcmd3 = sqlcmd3 + ",@TemplateRef_FullName"
                        End If

                        If item.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(item.TxnDate))
                            sqlcmd2 = sqlcmd2 + ",TxnDate"
                            sqlcmd3 = sqlcmd3 + ",@TxnDate"
                        End If

                        If item.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", item.RefNumber)
                            sqlcmd2 = sqlcmd2 + ",RefNumber"
                            sqlcmd3 = sqlcmd3 + ",@RefNumber"
                        End If

                        If item.VendorAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr1", item.VendorAddress_Addr1)
                            sqlcmd2 = sqlcmd2 + ",VendorAddress_Addr1"
                            sqlcmd3 = sqlcmd3 + ",@VendorAddress_Addr1"
                        End If

                        If item.VendorAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr2", item.VendorAddress_Addr2)
                            sqlcmd2 = sqlcmd2 + ",VendorAddress_Addr2"
                            sqlcmd3 = sqlcmd3 + ",@VendorAddress_Addr2"
                        End If

                        If item.VendorAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr3", item.VendorAddress_Addr3)
                            sqlcmd2 = sqlcmd2 + ",VendorAddress_Addr3"
                            sqlcmd3 = sqlcmd3 + ",@VendorAddress_Addr3"
                        End If

                        If item.VendorAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr4", item.VendorAddress_Addr4)
                            sqlcmd2 = sqlcmd2 + ",VendorAddress_Addr4"
                            sqlcmd3 = sqlcmd3 + ",@VendorAddress_Addr4"
                        End If

                        If item.VendorAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr5", item.VendorAddress_Addr5)
                            sqlcmd2 = sqlcmd2 + ",VendorAddress_Addr5"
                            sqlcmd3 = sqlcmd3 + ",@VendorAddress_Addr5"
                        End If

                        If item.VendorAddress_City <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_City", item.VendorAddress_City)
                            sqlcmd2 = sqlcmd2 + ",VendorAddress_City"
                            sqlcmd3 = sqlcmd3 + ",@VendorAddress_City"
                        End If

                        If item.VendorAddress_State <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_State", item.VendorAddress_State)
                            sqlcmd2 = sqlcmd2 + ",VendorAddress_State"
                            sqlcmd3 = sqlcmd3 + ",@VendorAddress_State"
                        End If

                        If item.VendorAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_PostalCode", item.VendorAddress_PostalCode)
                            sqlcmd2 = sqlcmd2 + ",VendorAddress_PostalCode"
                            sqlcmd3 = sqlcmd3 + ",@VendorAddress_PostalCode"
                        End If

                        If item.VendorAddress_Country <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Country", item.VendorAddress_Country)
                            sqlcmd2 = sqlcmd2 + ",VendorAddress_Country"
                            sqlcmd3 = sqlcmd3 + ",@VendorAddress_Country"
                        End If

                        If item.VendorAddress_Note <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Note", item.VendorAddress_Note)
                            sqlcmd2 = sqlcmd2 + ",VendorAddress_Note"
                            sqlcmd3 = sqlcmd3 + ",@VendorAddress_Note"
                        End If

                        If item.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", item.ShipAddress_Addr1)
                            sqlcmd2 = sqlcmd2 + ",ShipAddress_Addr1"
                            sqlcmd3 = sqlcmd3 + ",@ShipAddress_Addr1"
                        End If

                        If item.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", item.ShipAddress_Addr2)
                            sqlcmd2 = sqlcmd2 + ",ShipAddress_Addr2"
                            sqlcmd3 = sqlcmd3 + ",@ShipAddress_Addr2"
                        End If

                        If item.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", item.ShipAddress_Addr3)
                            sqlcmd2 = sqlcmd2 + ",ShipAddress_Addr3"
                            sqlcmd3 = sqlcmd3 + ",@ShipAddress_Addr3"
                        End If

                        If item.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", item.ShipAddress_Addr4)
                            sqlcmd2 = sqlcmd2 + ",ShipAddress_Addr4"
                            sqlcmd3 = sqlcmd3 + ",@ShipAddress_Addr4"
                        End If

                        If item.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", item.ShipAddress_Addr5)
                            sqlcmd2 = sqlcmd2 + ",ShipAddress_Addr5"
                            sqlcmd3 = sqlcmd3 + ",@ShipAddress_Addr5"
                        End If

                        If item.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", item.ShipAddress_City)
                            sqlcmd2 = sqlcmd2 + ",ShipAddress_City"
                            sqlcmd3 = sqlcmd3 + ",@ShipAddress_City"
                        End If

                        If item.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", item.ShipAddress_State)
                            sqlcmd2 = sqlcmd2 + ",ShipAddress_State"
                            sqlcmd3 = sqlcmd3 + ",@ShipAddress_State"
                        End If

                        If item.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", item.ShipAddress_PostalCode)
                            sqlcmd2 = sqlcmd2 + ",ShipAddress_PostalCode"
                            sqlcmd3 = sqlcmd3 + ",@ShipAddress_PostalCode"
                        End If

                        If item.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", item.ShipAddress_Country)
                            sqlcmd2 = sqlcmd2 + ",ShipAddress_Country"
                            sqlcmd3 = sqlcmd3 + ",@ShipAddress_Country"
                        End If

                        If item.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", item.ShipAddress_Note)
                            sqlcmd2 = sqlcmd2 + ",ShipAddress_Note"
                            sqlcmd3 = sqlcmd3 + ",@ShipAddress_Note"
                        End If

                        If item.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", item.TermsRef_ListID)
                            sqlcmd2 = sqlcmd2 + ",TermsRef_ListID"
                            sqlcmd3 = sqlcmd3 + ",@TermsRef_ListID"
                        End If

                        If item.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", item.TermsRef_FullName)
                            sqlcmd2 = sqlcmd2 + ",TermsRef_FullName"
                            sqlcmd3 = sqlcmd3 + ",@TermsRef_FullName"
                        End If

                        If item.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(item.DueDate))
                            sqlcmd2 = sqlcmd2 + ",DueDate"
                            sqlcmd3 = sqlcmd3 + ",@DueDate"
                        End If

                        If item.ExpectedDate <> "" Then
                            .Parameters.AddWithValue("@ExpectedDate", Convert.ToDateTime(item.ExpectedDate))
                            sqlcmd2 = sqlcmd2 + ",ExpectedDate"
                            sqlcmd3 = sqlcmd3 + ",@ExpectedDate"
                        End If

                        If item.ShipMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", item.ShipMethodRef_ListID)
                            sqlcmd2 = sqlcmd2 + ",ShipMethodRef_ListID"
                            sqlcmd3 = sqlcmd3 + ",@ShipMethodRef_ListID"
                        End If

                        If item.ShipMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", item.ShipMethodRef_FullName)
                            sqlcmd2 = sqlcmd2 + ",ShipMethodRef_FullName"
                            sqlcmd3 = sqlcmd3 + ",@ShipMethodRef_FullName"
                        End If

                        If item.FOB <> "" Then
                            .Parameters.AddWithValue("@FOB", item.FOB)
                            sqlcmd2 = sqlcmd2 + ",FOB"
                            sqlcmd3 = sqlcmd3 + ",@FOB"
                        End If

                        If item.TotalAmount <> "" Then
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(item.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                            sqlcmd2 = sqlcmd2 + ",TotalAmount"
                            sqlcmd3 = sqlcmd3 + ",@TotalAmount"
                        End If

                        If item.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", item.CurrencyRef_ListID)
                            sqlcmd2 = sqlcmd2 + ",CurrencyRef_ListID"
                            sqlcmd3 = sqlcmd3 + ",@CurrencyRef_ListID"
                        End If

                        If item.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", item.CurrencyRef_FullName)
                            sqlcmd2 = sqlcmd2 + ",CurrencyRef_FullName"
                            sqlcmd3 = sqlcmd3 + ",@CurrencyRef_FullName"
                        End If

                        If item.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(item.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            sqlcmd2 = sqlcmd2 + ",ExchangeRate"
                            sqlcmd3 = sqlcmd3 + ",@ExchangeRate"
                        End If

                        If item.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(item.TotalAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            sqlcmd2 = sqlcmd2 + ",TotalAmountInHomeCurrency"
                            sqlcmd3 = sqlcmd3 + ",@TotalAmountInHomeCurrency"
                        End If

                        If item.Memo <> "" Then
                            ' The insert uses @FooMemo and [Memo] as the update does, so both
                            ' paths share one parameter name for this column.
                            .Parameters.AddWithValue("@FooMemo", item.Memo)
                            sqlcmd2 = sqlcmd2 + ",[Memo]"
                            sqlcmd3 = sqlcmd3 + ",@FooMemo"
                        End If

                        If item.VendorMsg <> "" Then
                            .Parameters.AddWithValue("@VendorMsg", item.VendorMsg)
                            sqlcmd2 = sqlcmd2 + ",VendorMsg"
                            sqlcmd3 = sqlcmd3 + ",@VendorMsg"
                        End If

                        If item.IsToBePrinted <> "" Then
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(item.IsToBePrinted))
                            sqlcmd2 = sqlcmd2 + ",IsToBePrinted"
                            sqlcmd3 = sqlcmd3 + ",@IsToBePrinted"
                        End If

                        If item.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(item.IsToBeEmailed))
                            sqlcmd2 = sqlcmd2 + ",IsToBeEmailed"
                            sqlcmd3 = sqlcmd3 + ",@IsToBeEmailed"
                        End If

                        If item.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(item.IsTaxIncluded))
                            sqlcmd2 = sqlcmd2 + ",IsTaxIncluded"
                            sqlcmd3 = sqlcmd3 + ",@IsTaxIncluded"
                        End If

                        If item.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", item.SalesTaxCodeRef_ListID)
                            sqlcmd2 = sqlcmd2 + ",SalesTaxCodeRef_ListID"
                            sqlcmd3 = sqlcmd3 + ",@SalesTaxCodeRef_ListID"
                        End If

                        If item.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", item.SalesTaxCodeRef_FullName)
                            sqlcmd2 = sqlcmd2 + ",SalesTaxCodeRef_FullName"
                            sqlcmd3 = sqlcmd3 + ",@SalesTaxCodeRef_FullName"
                        End If

                        If item.Other1 <> "" Then
                            .Parameters.AddWithValue("@Other1", item.Other1)
                            sqlcmd2 = sqlcmd2 + ",Other1"
                            sqlcmd3 = sqlcmd3 + ",@Other1"
                        End If

                        If item.Other2 <> "" Then
                            .Parameters.AddWithValue("@Other2", item.Other2)
                            sqlcmd2 = sqlcmd2 + ",Other2"
                            sqlcmd3 = sqlcmd3 + ",@Other2"
                        End If

                        If item.IsManuallyClosed <> "" Then
                            .Parameters.AddWithValue("@IsManuallyClosed", Convert.ToBoolean(item.IsManuallyClosed))
                            sqlcmd2 = sqlcmd2 + ",IsManuallyClosed"
                            sqlcmd3 = sqlcmd3 + ",@IsManuallyClosed"
                        End If

                        If item.IsFullyReceived <> "" Then
                            .Parameters.AddWithValue("@IsFullyReceived", Convert.ToBoolean(item.IsFullyReceived))
                            sqlcmd2 = sqlcmd2 + ",IsFullyReceived"
                            sqlcmd3 = sqlcmd3 + ",@IsFullyReceived"
                        End If

                        If item.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", item.ExternalGUID)
                            sqlcmd2 = sqlcmd2 + ",ExternalGUID"
                            sqlcmd3 = sqlcmd3 + ",@ExternalGUID"
                        End If

                        If item.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", item.CustomField1)
                            sqlcmd2 = sqlcmd2 + ",CustomField1"
                            sqlcmd3 = sqlcmd3 + ",@CustomField1"
                        End If

                        If item.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", item.CustomField2)
                            sqlcmd2 = sqlcmd2 + ",CustomField2"
                            sqlcmd3 = sqlcmd3 + ",@CustomField2"
                        End If

                        If item.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", item.CustomField3)
                            sqlcmd2 = sqlcmd2 + ",CustomField3"
                            sqlcmd3 = sqlcmd3 + ",@CustomField3"
                        End If

                        If item.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", item.CustomField4)
                            sqlcmd2 = sqlcmd2 + ",CustomField4"
                            sqlcmd3 = sqlcmd3 + ",@CustomField4"
                        End If

                        If item.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", item.CustomField5)
                            sqlcmd2 = sqlcmd2 + ",CustomField5"
                            sqlcmd3 = sqlcmd3 + ",@CustomField5"
                        End If

                        If item.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", item.CustomField6)
                            sqlcmd2 = sqlcmd2 + ",CustomField6"
                            sqlcmd3 = sqlcmd3 + ",@CustomField6"
                        End If

                        If item.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", item.CustomField7)
                            sqlcmd2 = sqlcmd2 + ",CustomField7"
                            sqlcmd3 = sqlcmd3 + ",@CustomField7"
                        End If

                        If item.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", item.CustomField8)
                            sqlcmd2 = sqlcmd2 + ",CustomField8"
                            sqlcmd3 = sqlcmd3 + ",@CustomField8"
                        End If

                        If item.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", item.CustomField9)
                            sqlcmd2 = sqlcmd2 + ",CustomField9"
                            sqlcmd3 = sqlcmd3 + ",@CustomField9"
                        End If

                        If item.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", item.CustomField10)
                            sqlcmd2 = sqlcmd2 + ",CustomField10"
                            sqlcmd3 = sqlcmd3 + ",@CustomField10"
                        End If

                        If item.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", item.CustomField11)
                            sqlcmd2 = sqlcmd2 + ",CustomField11"
                            sqlcmd3 = sqlcmd3 + ",@CustomField11"
                        End If

                        If item.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", item.CustomField12)
                            sqlcmd2 = sqlcmd2 + ",CustomField12"
                            sqlcmd3 = sqlcmd3 + ",@CustomField12"
                        End If

                        If item.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", item.CustomField13)
                            sqlcmd2 = sqlcmd2 + ",CustomField13"
                            sqlcmd3 = sqlcmd3 + ",@CustomField13"
                        End If

                        If item.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", item.CustomField14)
                            sqlcmd2 = sqlcmd2 + ",CustomField14"
                            sqlcmd3 = sqlcmd3 + ",@CustomField14"
                        End If

                        If item.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", item.CustomField15)
                            sqlcmd2 = sqlcmd2 + ",CustomField15"
                            sqlcmd3 = sqlcmd3 + ",@CustomField15"
                        End If

                        If item.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", item.UserData)
                            sqlcmd2 = sqlcmd2 + ",UserData"
                            ' UserData is the last column in the insert list. Unlike the update,
                            ' the insert never names LSData.
                            sqlcmd3 = sqlcmd3 + ",@UserData"
                        End If

                        ' An order carrying only TxnID and TxnDate gives "INSERT INTO
                        ' purchaseorder ( TxnID,TxnDate ) VALUES ( @TxnID,@TxnDate )".
                        sqlcmd = sqlcmd + sqlcmd2.TrimStart(","c) + " ) VALUES ( " + sqlcmd3.TrimStart(","c) + " )"

                        ' The insert runs on the same shared oConnSQL connection as the existence
                        ' query and the updates.
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        ' If every field of the order is empty, both lists are empty and the text
                        ' becomes "INSERT INTO purchaseorder (  ) VALUES (  )". The server rejects
                        ' that, and the order is logged by the Catch.
                        .CommandText = sqlcmd
                    End With

                    ' The insert is a single round trip per order; no batching is done across
                    ' orders.
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    ' The insert counter rises only after the insert succeeds.
                    gRowsAdded = gRowsAdded + 1

                End If
            Catch ex As Exception
                ' If the failure came before a new command was made for this order, commandSQL
                ' still refers to the command disposed at the end of the previous order. The
                ' Dispose here then acts on that object.
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                ' sqlcmd holds the statement as far as it was built when the failure happened.
                ' Only this order is skipped, and the loop carries on with the next one.
                glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" + item.TxnID + ". " + sqlcmd + " " + ex.Message, gMyName, False)
                ' NewError records the table, the stage and the exception message. The statement
                ' text and TxnID go only to the log line above.
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)
            End Try
        Next

        ' if there are any child tables then populate them here

        If gSupportSubTablesPopulate Then
            'linkedTxnList
            For Each item In _purchaseOrderList

                ' Each child table is written in its own pass, after every order row has been
                ' processed. An order whose list is empty only has the child rows it had before
                ' deleted, in the Else branch below.
                If item.linkedTxnList.Count > 0 Then
                    ' The child passes run for every order in the list, including an order whose
                    ' own row failed in the first loop. Its child rows can therefore be written
                    ' even though its parent write did not succeed.
                    Try
                        ' Cancel is checked once per order in this pass, not once per linked
                        ' transaction. Leaving here also skips the line and line group passes,
                        ' while the parent rows already written stay.
                        If gCancel = True Then
                            ' The cancel check comes before BEGIN TRANSACTION, so leaving here
                            ' never leaves a transaction open on the connection.
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' This order's existing linked rows are deleted before the new ones go in,
                        ' so a rerun replaces them rather than adding copies. The delete and the
                        ' inserts run in one transaction. If an insert fails, they are rolled back
                        ' and the order keeps the linked rows it had.
                        ExecSQLServerTxnText("BEGIN TRANSACTION")
                        ' Old rows are removed by the order's TxnID, while each row inserted below
                        ' takes its key values from the linked record itself.
                        DeleteChildRecordFromDB("linkedtxnret", item.TxnID)
                        RaiseEvent StatusEvent("Sending to database: " + "LinkedTxn")

                        Dim linkedTxnCnt As Long = 0
                        ' The total is read once per order and is used only as the denominator for
                        ' RecordEvent.
                        Dim linkedTxnTotal As Long = item.linkedTxnList.Count()
                        For Each linkedTxn In item.linkedTxnList
                            linkedTxnCnt = linkedTxnCnt + 1
                            ' Progress restarts for each order. An order with three linked
                            ' transactions reports (1,3), (2,3), (3,3).
                            RaiseEvent RecordEvent(linkedTxnCnt, linkedTxnTotal)
                            sqlcmd2 = ""
                            sqlcmd3 = ""
                            sqlcmd = "INSERT INTO linkedtxnret ( "
                            ' Each linked row gets its own command and freshly cleared lists, so
                            ' one row's parameters never appear in another's statement.
                            commandSQL = New SqlCommand()

                            With commandSQL
                                .Parameters.Clear()

                                ' This TxnID comes from the linked transaction record, not from
                                ' the order being processed.
                                If linkedTxn.TxnID <> "" Then
                                    ' When the linked TxnID is empty, TrimStart removes the comma
                                    ' that the next field with text brings.
                                    .Parameters.AddWithValue("@TxnID", linkedTxn.TxnID)
                                    sqlcmd2 = sqlcmd2 + "TxnID"
                                    sqlcmd3 = sqlcmd3 + "@TxnID"
                                End If

                                If linkedTxn.TxnType <> "" Then
                                    ' TxnType is stored as text, so no check limits which types
                                    ' reach the column.
                                    .Parameters.AddWithValue("@TxnType", linkedTxn.TxnType)
                                    sqlcmd2 = sqlcmd2 + ",TxnType"
                                    sqlcmd3 = sqlcmd3 + ",@TxnType"
                                End If

                                If linkedTxn.TxnDate <> "" Then
                                    ' The linked transaction date is parsed with the current
                                    ' culture. Text it cannot read ends this order's linked pass.
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(linkedTxn.TxnDate))
                                    sqlcmd2 = sqlcmd2 + ",TxnDate"
                                    sqlcmd3 = sqlcmd3 + ",@TxnDate"
                                End If

                                If linkedTxn.RefNumber <> "" Then
                                    ' The linked RefNumber is stored as text without parsing.
                                    .Parameters.AddWithValue("@RefNumber", linkedTxn.RefNumber)
                                    sqlcmd2 = sqlcmd2 + ",RefNumber"
                                    sqlcmd3 = sqlcmd3 + ",@RefNumber"
                                End If

                                If linkedTxn.LinkType <> "" Then
                                    ' LinkType is copied as text, like TxnType.
                                    .Parameters.AddWithValue("@LinkType", linkedTxn.LinkType)
                                    sqlcmd2 = sqlcmd2 + ",LinkType"
                                    sqlcmd3 = sqlcmd3 + ",@LinkType"
                                End If

                                If linkedTxn.Amount <> "" Then
                                    ' Amount goes through the invariant-culture decimal parse; an
                                    ' unreadable value ends this order's linked pass.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(linkedTxn.Amount, Globalization.CultureInfo.InvariantCulture))
                                    sqlcmd2 = sqlcmd2 + ",Amount"
                                    sqlcmd3 = sqlcmd3 + ",@Amount"
                                End If

                                ' PARENT_IDKEY is written as it is stored on the child record; it
                                ' is not filled in from item.TxnID here.
                                If linkedTxn.PARENT_IDKEY <> "" Then
                                    ' When PARENT_IDKEY is empty, the column is left out and the
                                    ' new row takes the column default.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", linkedTxn.PARENT_IDKEY)
                                    sqlcmd2 = sqlcmd2 + ",PARENT_IDKEY"
                                    sqlcmd3 = sqlcmd3 + ",@PARENT_IDKEY"
                                End If

                                ' -1 marks a missing sequence number, and the column is then left
                                ' out. The number is sent as a string, so SQL Server converts it
                                ' to the column type.
                                If linkedTxn.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", linkedTxn.SeqNum.ToString)
                                    sqlcmd2 = sqlcmd2 + ",SeqNum"
                                    sqlcmd3 = sqlcmd3 + ",@SeqNum"
                                End If

                                ' With only TxnID and TxnType present this gives "INSERT INTO
                                ' linkedtxnret ( TxnID,TxnType ) VALUES ( @TxnID,@TxnType )".
                                sqlcmd = sqlcmd + sqlcmd2.TrimStart(","c) + " ) VALUES ( " + sqlcmd3.TrimStart(","c) + " )"

                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                ' sqlcmd now holds this row's insert, and the Catch logs it if the
                                ' execute below fails.
                                .CommandText = sqlcmd
                            End With

                            ' Each linked row is its own INSERT within the open transaction. An
                            ' order with three linked transactions sends three statements before
                            ' the commit.
                            commandSQL.ExecuteNonQuery()
                            commandSQL.Dispose()

                        Next
                        ' The commit is reached only after every linked row has been inserted, and
                        ' it makes the delete and the inserts permanent together.
                        ExecSQLServerTxnText("COMMIT TRANSACTION")
                    Catch ex As Exception
                        ' commandSQL is either the insert that failed or, when BEGIN or the delete
                        ' threw, the last command created earlier.
                        If commandSQL IsNot Nothing Then commandSQL.Dispose()
                        ' The rollback runs before logging, so this order's transaction is closed
                        ' before the next order begins its own.
                        RollbackSQLServerTxn()
                        ' One failure ends this order's linked transactions and is logged under
                        ' the order's TxnID; the pass continues with the next order.
                        glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" + item.TxnID + ". " + sqlcmd + " " + ex.Message, gMyName, False)
                        ' When the delete fails before any insert is built, sqlcmd still holds the
                        ' last statement of an earlier row, and that is the text that gets logged.
                        NewError(TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)
                    End Try
                Else
                    ' This delete sits outside any Try and any transaction, and no cancel check
                    ' comes before it. An exception here leaves the method altogether, and after a
                    ' cancel, orders with no linked transactions keep having their old rows
                    ' deleted until the next order that has some.
                    DeleteChildRecordFromDB("linkedtxnret", item.TxnID)
                End If
            Next

            'purchaseorderlineret

            For Each item In _purchaseOrderList

                ' Lines follow the same rule as linked transactions. An empty list only deletes
                ' the order's old lines; otherwise they are deleted and the current ones reinserted.
                If item.purchaseOrderLineRetList.Count > 0 Then
                    Try
                        ' A cancel here leaves the lines of this and later orders unwritten and
                        ' skips the group pass. Parent rows and linked transactions already
                        ' written stay.
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' Deleting first means a line no longer present on the order is gone after
                        ' the rewrite, and a rerun does not duplicate lines.
                        ExecSQLServerTxnText("BEGIN TRANSACTION")
                        ' The order's old lines are removed by its TxnID, and the inserts below
                        ' take their keys from each line record.
                        DeleteChildRecordFromDB("purchaseorderlineret", item.TxnID)
                        RaiseEvent StatusEvent("Sending to database: " + "PurchaseOrderLineRet")

                        Dim purchaseOrderLineRetCnt As Long = 0
                        Dim purchaseOrderLineRetTotal As Long = item.purchaseOrderLineRetList.Count()
                        For Each purchaseOrderLineRet In item.purchaseOrderLineRetList
                            purchaseOrderLineRetCnt = purchaseOrderLineRetCnt + 1
                            ' The line counter restarts for each order. Two orders with four and
                            ' two lines report (1,4) to (4,4), then (1,2) and (2,2).
                            RaiseEvent RecordEvent(purchaseOrderLineRetCnt, purchaseOrderLineRetTotal)
                            sqlcmd2 = ""
                            sqlcmd3 = ""
                            sqlcmd = "INSERT INTO purchaseorderlineret ( "
                            ' A new command and cleared lists for each line keep one line's
                            ' columns out of the next.
                            commandSQL = New SqlCommand()

                            With commandSQL
                                .Parameters.Clear()

                                ' TxnLineID is the first column and has no leading comma; every
                                ' later column and placeholder starts with one.
                                If purchaseOrderLineRet.TxnLineID <> "" Then
                                    ' When TxnLineID is empty, TrimStart removes the comma that
                                    ' the next field with text brings.
                                    .Parameters.AddWithValue("@TxnLineID", purchaseOrderLineRet.TxnLineID)
                                    sqlcmd2 = sqlcmd2 + "TxnLineID"
                                    sqlcmd3 = sqlcmd3 + "@TxnLineID"
                                End If

                                If purchaseOrderLineRet.ItemRef_ListID <> "" Then
                                    ' These are the same ItemRef_ListID values that RefreshFromQB
                                    ' adds to gTxnLineItemIDKEY before it writes an order.
                                    .Parameters.AddWithValue("@ItemRef_ListID", purchaseOrderLineRet.ItemRef_ListID)
                                    sqlcmd2 = sqlcmd2 + ",ItemRef_ListID"
                                    sqlcmd3 = sqlcmd3 + ",@ItemRef_ListID"
                                End If

                                If purchaseOrderLineRet.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", purchaseOrderLineRet.ItemRef_FullName)
                                    sqlcmd2 = sqlcmd2 + ",ItemRef_FullName"
                                    sqlcmd3 = sqlcmd3 + ",@ItemRef_FullName"
                                End If

                                If purchaseOrderLineRet.ManufacturerPartNumber <> "" Then
                                    ' The part number is stored as text, so leading zeros are
                                    ' kept.
                                    .Parameters.AddWithValue("@ManufacturerPartNumber", purchaseOrderLineRet.ManufacturerPartNumber)
                                    sqlcmd2 = sqlcmd2 + ",ManufacturerPartNumber"
                                    sqlcmd3 = sqlcmd3 + ",@ManufacturerPartNumber"
                                End If

                                If purchaseOrderLineRet.Desc <> "" Then
                                    ' DESC is a T-SQL keyword, so the column name has to stay
                                    ' bracketed as [Desc]. The parameter is named @FooDesc.
                                    .Parameters.AddWithValue("@FooDesc", purchaseOrderLineRet.Desc)
                                    sqlcmd2 = sqlcmd2 + ",[Desc]"
                                    sqlcmd3 = sqlcmd3 + ",@FooDesc"
                                End If

                                If purchaseOrderLineRet.Quantity <> "" Then
                                    ' Quantity, Rate, Amount, ReceivedQuantity and
                                    ' UnbilledQuantity all pass through Convert.ToDecimal with the
                                    ' invariant culture. One unreadable value ends this order's line
                                    ' pass.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(purchaseOrderLineRet.Quantity, Globalization.CultureInfo.InvariantCulture))
                                    sqlcmd2 = sqlcmd2 + ",Quantity"
                                    sqlcmd3 = sqlcmd3 + ",@Quantity"
                                End If

                                If purchaseOrderLineRet.UnitOfMeasure <> "" Then
                                    ' UnitOfMeasure is stored as text, separate from the override
                                    ' unit set reference that follows.
                                    .Parameters.AddWithValue("@UnitOfMeasure", purchaseOrderLineRet.UnitOfMeasure)
                                    sqlcmd2 = sqlcmd2 + ",UnitOfMeasure"
                                    sqlcmd3 = sqlcmd3 + ",@UnitOfMeasure"
                                End If

                                If purchaseOrderLineRet.OverrideUOMSetRef_ListID <> "" Then
                                    ' The override unit set reference is a ListID and FullName
                                    ' pair, each written only when it has text.
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", purchaseOrderLineRet.OverrideUOMSetRef_ListID)
                                    sqlcmd2 = sqlcmd2 + ",OverrideUOMSetRef_ListID"
                                    sqlcmd3 = sqlcmd3 + ",@OverrideUOMSetRef_ListID"
                                End If

                                If purchaseOrderLineRet.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", purchaseOrderLineRet.OverrideUOMSetRef_FullName)
                                    sqlcmd2 = sqlcmd2 + ",OverrideUOMSetRef_FullName"
                                    sqlcmd3 = sqlcmd3 + ",@OverrideUOMSetRef_FullName"
                                End If

                                If purchaseOrderLineRet.Rate <> "" Then
                                    ' Under the invariant culture a comma is a thousands separator
                                    ' and group sizes are not checked. A Rate of "150,00" is
                                    ' therefore read as 15000, not 150.
                                    .Parameters.AddWithValue("@Rate", Convert.ToDecimal(purchaseOrderLineRet.Rate, Globalization.CultureInfo.InvariantCulture))
                                    sqlcmd2 = sqlcmd2 + ",Rate"
                                    sqlcmd3 = sqlcmd3 + ",@Rate"
                                End If

                                If purchaseOrderLineRet.ClassRef_ListID <> "" Then
                                    ' The line's class reference is separate from the order's
                                    ' ClassRef columns and is stored only on the line row.
                                    .Parameters.AddWithValue("@ClassRef_ListID", purchaseOrderLineRet.ClassRef_ListID)
                                    sqlcmd2 = sqlcmd2 + ",ClassRef_ListID"
                                    sqlcmd3 = sqlcmd3 + ",@ClassRef_ListID"
                                End If

                                If purchaseOrderLineRet.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", purchaseOrderLineRet.ClassRef_FullName)
                                    sqlcmd2 = sqlcmd2 + ",ClassRef_FullName"
                                    sqlcmd3 = sqlcmd3 + ",@ClassRef_FullName"
                                End If

                                If purchaseOrderLineRet.Amount <> "" Then
                                    ' The line Amount is stored as QuickBooks sent it and is not
                                    ' recomputed from Quantity and Rate.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(purchaseOrderLineRet.Amount, Globalization.CultureInfo.InvariantCulture))
                                    sqlcmd2 = sqlcmd2 + ",Amount"
                                    sqlcmd3 = sqlcmd3 + ",@Amount"
                                End If

                                If purchaseOrderLineRet.CustomerRef_ListID <> "" Then
                                    ' The customer reference on a line is written as its own
                                    ' ListID and FullName pair.
                                    .Parameters.AddWithValue("@CustomerRef_ListID", purchaseOrderLineRet.CustomerRef_ListID)
                                    sqlcmd2 = sqlcmd2 + ",CustomerRef_ListID"
                                    sqlcmd3 = sqlcmd3 + ",@CustomerRef_ListID"
                                End If

                                If purchaseOrderLineRet.CustomerRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_FullName", purchaseOrderLineRet.CustomerRef_FullName)
                                    sqlcmd2 = sqlcmd2 + ",CustomerRef_FullName"
                                    sqlcmd3 = sqlcmd3 + ",@CustomerRef_FullName"
                                End If

                                If purchaseOrderLineRet.ServiceDate <> "" Then
                                    ' ServiceDate is parsed with the current culture like the
                                    ' order dates; text it cannot read ends this order's line
                                    ' pass.
                                    .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(purchaseOrderLineRet.ServiceDate))
                                    sqlcmd2 = sqlcmd2 + ",ServiceDate"
                                    sqlcmd3 = sqlcmd3 + ",@ServiceDate"
                                End If

                                If purchaseOrderLineRet.SalesTaxCodeRef_ListID <> "" Then
                                    ' The line's sales tax code reference follows the same
                                    ' per-half rule as the order's.
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", purchaseOrderLineRet.SalesTaxCodeRef_ListID)
                                    sqlcmd2 = sqlcmd2 + ",SalesTaxCodeRef_ListID"
                                    sqlcmd3 = sqlcmd3 + ",@SalesTaxCodeRef_ListID"
                                End If

                                If purchaseOrderLineRet.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", purchaseOrderLineRet.SalesTaxCodeRef_FullName)
                                    sqlcmd2 = sqlcmd2 + ",SalesTaxCodeRef_FullName"
                                    sqlcmd3 = sqlcmd3 + ",@SalesTaxCodeRef_FullName"
                                End If

                                If purchaseOrderLineRet.ReceivedQuantity <> "" Then
                                    .Parameters.AddWithValue("@ReceivedQuantity", Convert.ToDecimal(purchaseOrderLineRet.ReceivedQuantity, Globalization.CultureInfo.InvariantCulture))
                                    sqlcmd2 = sqlcmd2 + ",ReceivedQuantity"
                                    ' ReceivedQuantity and UnbilledQuantity are independent
                                    ' columns; neither is derived from the other or from Quantity.
                                    sqlcmd3 = sqlcmd3 + ",@ReceivedQuantity"
                                End If

                                If purchaseOrderLineRet.IsBilled <> "" Then
                                    ' IsBilled and IsManuallyClosed accept only "True" or "False"
                                    ' text. Anything else throws and ends this order's line pass.
                                    .Parameters.AddWithValue("@IsBilled", Convert.ToBoolean(purchaseOrderLineRet.IsBilled))
                                    sqlcmd2 = sqlcmd2 + ",IsBilled"
                                    sqlcmd3 = sqlcmd3 + ",@IsBilled"
                                End If

                                If purchaseOrderLineRet.Other1 <> "" Then
                                    ' Other1 and Other2 on a line are free text copied as they
                                    ' arrive, separate from the order's own Other columns.
                                    .Parameters.AddWithValue("@Other1", purchaseOrderLineRet.Other1)
                                    sqlcmd2 = sqlcmd2 + ",Other1"
                                    sqlcmd3 = sqlcmd3 + ",@Other1"
                                End If

                                If purchaseOrderLineRet.Other2 <> "" Then
                                    .Parameters.AddWithValue("@Other2", purchaseOrderLineRet.Other2)
                                    sqlcmd2 = sqlcmd2 + ",Other2"
                                    sqlcmd3 = sqlcmd3 + ",@Other2"
                                End If

                                If purchaseOrderLineRet.IsManuallyClosed <> "" Then
                                    .Parameters.AddWithValue("@IsManuallyClosed", Convert.ToBoolean(purchaseOrderLineRet.IsManuallyClosed))
                                    sqlcmd2 = sqlcmd2 + ",IsManuallyClosed"
                                    sqlcmd3 = sqlcmd3 + ",@IsManuallyClosed"
                                End If

                                If purchaseOrderLineRet.UnbilledQuantity <> "" Then
                                    .Parameters.AddWithValue("@UnbilledQuantity", Convert.ToDecimal(purchaseOrderLineRet.UnbilledQuantity, Globalization.CultureInfo.InvariantCulture))
                                    sqlcmd2 = sqlcmd2 + ",UnbilledQuantity"
                                    sqlcmd3 = sqlcmd3 + ",@UnbilledQuantity"
                                End If

                                If purchaseOrderLineRet.InvSiteLocRef_ListID <> "" Then
                                    ' The line's site location reference is written as its own
                                    ' pair, each half only when it has text.
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", purchaseOrderLineRet.InvSiteLocRef_ListID)
                                    sqlcmd2 = sqlcmd2 + ",InvSiteLocRef_ListID"
                                    sqlcmd3 = sqlcmd3 + ",@InvSiteLocRef_ListID"
                                End If

                                If purchaseOrderLineRet.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", purchaseOrderLineRet.InvSiteLocRef_FullName)
                                    sqlcmd2 = sqlcmd2 + ",InvSiteLocRef_FullName"
                                    sqlcmd3 = sqlcmd3 + ",@InvSiteLocRef_FullName"
                                End If

                                If purchaseOrderLineRet.CustomField1 <> "" Then
                                    ' Lines carry their own fifteen CustomField columns, written
                                    ' only when non-empty, just as on the order.
                                    .Parameters.AddWithValue("@CustomField1", purchaseOrderLineRet.CustomField1)
                                    sqlcmd2 = sqlcmd2 + ",CustomField1"
                                    sqlcmd3 = sqlcmd3 + ",@CustomField1"
                                End If

                                If purchaseOrderLineRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", purchaseOrderLineRet.CustomField2)
                                    sqlcmd2 = sqlcmd2 + ",CustomField2"
                                    sqlcmd3 = sqlcmd3 + ",@CustomField2"
                                End If

                                If purchaseOrderLineRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", purchaseOrderLineRet.CustomField3)
                                    sqlcmd2 = sqlcmd2 + ",CustomField3"
                                    sqlcmd3 = sqlcmd3 + ",@CustomField3"
                                End If

                                If purchaseOrderLineRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", purchaseOrderLineRet.CustomField4)
                                    sqlcmd2 = sqlcmd2 + ",CustomField4"
                                    sqlcmd3 = sqlcmd3 + ",@CustomField4"
                                End If

                                If purchaseOrderLineRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", purchaseOrderLineRet.CustomField5)
                                    sqlcmd2 = sqlcmd2 + ",CustomField5"
                                    sqlcmd3 = sqlcmd3 + ",@CustomField5"
                                End If

                                If purchaseOrderLineRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", purchaseOrderLineRet.CustomField6)
                                    sqlcmd2 = sqlcmd2 + ",CustomField6"
                                    sqlcmd3 = sqlcmd3 + ",@CustomField6"
                                End If

                                If purchaseOrderLineRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", purchaseOrderLineRet.CustomField7)
                                    sqlcmd2 = sqlcmd2 + ",CustomField7"
                                    sqlcmd3 = sqlcmd3 + ",@CustomField7"
                                End If

                                If purchaseOrderLineRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", purchaseOrderLineRet.CustomField8)
                                    sqlcmd2 = sqlcmd2 + ",CustomField8"
                                    sqlcmd3 = sqlcmd3 + ",@CustomField8"
                                End If

                                If purchaseOrderLineRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", purchaseOrderLineRet.CustomField9)
                                    sqlcmd2 = sqlcmd2 + ",CustomField9"
                                    sqlcmd3 = sqlcmd3 + ",@CustomField9"
                                End If

                                If purchaseOrderLineRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", purchaseOrderLineRet.CustomField10)
                                    sqlcmd2 = sqlcmd2 + ",CustomField10"
                                    sqlcmd3 = sqlcmd3 + ",@CustomField10"
                                End If

                                If purchaseOrderLineRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", purchaseOrderLineRet.CustomField11)
                                    sqlcmd2 = sqlcmd2 + ",CustomField11"
                                    sqlcmd3 = sqlcmd3 + ",@CustomField11"
                                End If

                                If purchaseOrderLineRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", purchaseOrderLineRet.CustomField12)
                                    sqlcmd2 = sqlcmd2 + ",CustomField12"
                                    sqlcmd3 = sqlcmd3 + ",@CustomField12"
                                End If

                                If purchaseOrderLineRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", purchaseOrderLineRet.CustomField13)
                                    sqlcmd2 = sqlcmd2 + ",CustomField13"
                                    sqlcmd3 = sqlcmd3 + ",@CustomField13"
                                End If

                                If purchaseOrderLineRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", purchaseOrderLineRet.CustomField14)
                                    sqlcmd2 = sqlcmd2 + ",CustomField14"
                                    sqlcmd3 = sqlcmd3 + ",@CustomField14"
                                End If

                                If purchaseOrderLineRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", purchaseOrderLineRet.CustomField15)
                                    sqlcmd2 = sqlcmd2 + ",CustomField15"
                                    sqlcmd3 = sqlcmd3 + ",@CustomField15"
                                End If

                                If purchaseOrderLineRet.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY is written as stored on the line record; the
                                    ' order's TxnID is not copied into it here.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", purchaseOrderLineRet.PARENT_IDKEY)
                                    sqlcmd2 = sqlcmd2 + ",PARENT_IDKEY"
                                    sqlcmd3 = sqlcmd3 + ",@PARENT_IDKEY"
                                End If

                                ' GroupPARENT_IDKEY is written only when it has text. A line with
                                ' an empty value stores the column default.
                                If purchaseOrderLineRet.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", purchaseOrderLineRet.GroupPARENT_IDKEY)
                                    sqlcmd2 = sqlcmd2 + ",GroupPARENT_IDKEY"
                                    sqlcmd3 = sqlcmd3 + ",@GroupPARENT_IDKEY"
                                End If

                                ' The same -1 rule as for linked transactions applies: -1 leaves
                                ' SeqNum out, and any other value is sent as a string.
                                If purchaseOrderLineRet.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", purchaseOrderLineRet.SeqNum.ToString)
                                    sqlcmd2 = sqlcmd2 + ",SeqNum"
                                    sqlcmd3 = sqlcmd3 + ",@SeqNum"
                                End If

                                ' A line with only TxnLineID and ItemRef_ListID gives "INSERT INTO
                                ' purchaseorderlineret ( TxnLineID,ItemRef_ListID ) VALUES (
                                ' @TxnLineID,@ItemRef_ListID )".
                                sqlcmd = sqlcmd + sqlcmd2.TrimStart(","c) + " ) VALUES ( " + sqlcmd3.TrimStart(","c) + " )"

                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = sqlcmd
                            End With

                            ' Each line is one INSERT inside the order's transaction.
                            commandSQL.ExecuteNonQuery()
                            commandSQL.Dispose()

                        Next
                        ' The commit is reached only when every line of the order has been
                        ' inserted, so the old lines are either fully replaced or left as they
                        ' were.
                        ExecSQLServerTxnText("COMMIT TRANSACTION")
                    Catch ex As Exception
                        ' commandSQL may be the line insert that failed or an older command if the
                        ' failure came from BEGIN or the delete.
                        If commandSQL IsNot Nothing Then commandSQL.Dispose()
                        RollbackSQLServerTxn()
                        ' One failure ends this order's remaining lines and is logged under the
                        ' order's TxnID. The delete and the lines inserted before the failure are
                        ' rolled back.
                        glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" + item.TxnID + ". " + sqlcmd + " " + ex.Message, gMyName, False)
                        ' A parse failure in any line rolls back the whole order's line pass. One
                        ' bad Quantity on the fifth of ten lines leaves all ten old lines in
                        ' place.
                        NewError(TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)
                    End Try
                Else
                    ' As in the linked pass, this delete has no Try, no transaction and no cancel
                    ' check before it, so an exception here leaves the method.
                    DeleteChildRecordFromDB("purchaseorderlineret", item.TxnID)
                End If
            Next

            'purchaseorderlinegroupret

            For Each item In _purchaseOrderList

                ' Groups use the same delete-when-empty and delete-then-insert rules. Since each
                ' table is its own pass, the lines of every order are written before any group.
                If item.purchaseOrderLineGroupRetList.Count > 0 Then
                    Try
                        ' A cancel here leaves the groups of this and later orders unwritten.
                        ' Everything written in the earlier passes stays.
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            ' Because this check comes before BEGIN TRANSACTION, no transaction is
                            ' left open when the method exits here.
                            Exit Sub
                        End If

                        ' The order's old groups are removed before reinserting, so a rerun leaves
                        ' one copy of each current group.
                        ExecSQLServerTxnText("BEGIN TRANSACTION")
                        ' The order's old groups are removed by its TxnID, and the inserts take
                        ' their keys from each group record.
                        DeleteChildRecordFromDB("purchaseorderlinegroupret", item.TxnID)
                        RaiseEvent StatusEvent("Sending to database: " + "PurchaseOrderLineGroupRet")

                        Dim purchaseOrderLineGroupRetCnt As Long = 0
                        Dim purchaseOrderLineGroupRetTotal As Long = item.purchaseOrderLineGroupRetList.Count()
                        For Each purchaseOrderLineGroupRet In item.purchaseOrderLineGroupRetList
                            purchaseOrderLineGroupRetCnt = purchaseOrderLineGroupRetCnt + 1
                            ' The group counter restarts for each order, like the line and linked
                            ' counters.
                            RaiseEvent RecordEvent(purchaseOrderLineGroupRetCnt, purchaseOrderLineGroupRetTotal)
                            sqlcmd2 = ""
                            sqlcmd3 = ""
                            sqlcmd = "INSERT INTO purchaseorderlinegroupret ( "
                            ' Each group gets its own command and cleared lists before its
                            ' statement is built.
                            commandSQL = New SqlCommand()

                            With commandSQL
                                .Parameters.Clear()

                                ' TxnLineID is the first column and has no leading comma; every
                                ' later column and placeholder starts with one.
                                If purchaseOrderLineGroupRet.TxnLineID <> "" Then
                                    ' When TxnLineID is empty, TrimStart removes the comma that
                                    ' the next field with text brings.
                                    .Parameters.AddWithValue("@TxnLineID", purchaseOrderLineGroupRet.TxnLineID)
                                    sqlcmd2 = sqlcmd2 + "TxnLineID"
                                    sqlcmd3 = sqlcmd3 + "@TxnLineID"
                                End If

                                If purchaseOrderLineGroupRet.ItemGroupRef_ListID <> "" Then
                                    ' The item group reference is a ListID and FullName pair, each
                                    ' written only when it has text.
                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", purchaseOrderLineGroupRet.ItemGroupRef_ListID)
                                    sqlcmd2 = sqlcmd2 + ",ItemGroupRef_ListID"
                                    sqlcmd3 = sqlcmd3 + ",@ItemGroupRef_ListID"
                                End If

                                If purchaseOrderLineGroupRet.ItemGroupRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", purchaseOrderLineGroupRet.ItemGroupRef_FullName)
                                    sqlcmd2 = sqlcmd2 + ",ItemGroupRef_FullName"
                                    sqlcmd3 = sqlcmd3 + ",@ItemGroupRef_FullName"
                                End If

                                If purchaseOrderLineGroupRet.Desc <> "" Then
                                    .Parameters.AddWithValue("@FooDesc", purchaseOrderLineGroupRet.Desc)
                                    ' [Desc] stays bracketed because DESC is a T-SQL keyword.
                                    sqlcmd2 = sqlcmd2 + ",[Desc]"
                                    sqlcmd3 = sqlcmd3 + ",@FooDesc"
                                End If

                                If purchaseOrderLineGroupRet.Quantity <> "" Then
                                    ' Quantity for a group is parsed with the invariant culture,
                                    ' so "2.5" reads as 2.5 on any machine.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(purchaseOrderLineGroupRet.Quantity, Globalization.CultureInfo.InvariantCulture))
                                    sqlcmd2 = sqlcmd2 + ",Quantity"
                                    sqlcmd3 = sqlcmd3 + ",@Quantity"
                                End If

                                If purchaseOrderLineGroupRet.IsPrintItemsInGroup <> "" Then
                                    ' IsPrintItemsInGroup accepts only "True" or "False" text; any
                                    ' other value throws and rolls back this order's group pass.
                                    .Parameters.AddWithValue("@IsPrintItemsInGroup", Convert.ToBoolean(purchaseOrderLineGroupRet.IsPrintItemsInGroup))
                                    sqlcmd2 = sqlcmd2 + ",IsPrintItemsInGroup"
                                    sqlcmd3 = sqlcmd3 + ",@IsPrintItemsInGroup"
                                End If

                                If purchaseOrderLineGroupRet.TotalAmount <> "" Then
                                    ' TotalAmount and Quantity go through the same
                                    ' invariant-culture decimal parse as the line amounts.
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(purchaseOrderLineGroupRet.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                                    sqlcmd2 = sqlcmd2 + ",TotalAmount"
                                    sqlcmd3 = sqlcmd3 + ",@TotalAmount"
                                End If

                                If purchaseOrderLineGroupRet.ServiceDate <> "" Then
                                    ' A ServiceDate that cannot be parsed ends this order's group
                                    ' pass.
                                    .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(purchaseOrderLineGroupRet.ServiceDate))
                                    sqlcmd2 = sqlcmd2 + ",ServiceDate"
                                    sqlcmd3 = sqlcmd3 + ",@ServiceDate"
                                End If

                                If purchaseOrderLineGroupRet.CustomField1 <> "" Then
                                    ' Groups have their own fifteen CustomField columns, each
                                    ' skipped when empty.
                                    .Parameters.AddWithValue("@CustomField1", purchaseOrderLineGroupRet.CustomField1)
                                    sqlcmd2 = sqlcmd2 + ",CustomField1"
                                    sqlcmd3 = sqlcmd3 + ",@CustomField1"
                                End If

                                If purchaseOrderLineGroupRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", purchaseOrderLineGroupRet.CustomField2)
                                    sqlcmd2 = sqlcmd2 + ",CustomField2"
                                    sqlcmd3 = sqlcmd3 + ",@CustomField2"
                                End If

                                If purchaseOrderLineGroupRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", purchaseOrderLineGroupRet.CustomField3)
                                    sqlcmd2 = sqlcmd2 + ",CustomField3"
                                    sqlcmd3 = sqlcmd3 + ",@CustomField3"
                                End If

                                If purchaseOrderLineGroupRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", purchaseOrderLineGroupRet.CustomField4)
                                    sqlcmd2 = sqlcmd2 + ",CustomField4"
                                    sqlcmd3 = sqlcmd3 + ",@CustomField4"
                                End If

                                If purchaseOrderLineGroupRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", purchaseOrderLineGroupRet.CustomField5)
                                    sqlcmd2 = sqlcmd2 + ",CustomField5"
                                    sqlcmd3 = sqlcmd3 + ",@CustomField5"
                                End If

                                If purchaseOrderLineGroupRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", purchaseOrderLineGroupRet.CustomField6)
                                    sqlcmd2 = sqlcmd2 + ",CustomField6"
                                    sqlcmd3 = sqlcmd3 + ",@CustomField6"
                                End If

                                If purchaseOrderLineGroupRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", purchaseOrderLineGroupRet.CustomField7)
                                    sqlcmd2 = sqlcmd2 + ",CustomField7"
                                    sqlcmd3 = sqlcmd3 + ",@CustomField7"
                                End If

                                If purchaseOrderLineGroupRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", purchaseOrderLineGroupRet.CustomField8)
                                    sqlcmd2 = sqlcmd2 + ",CustomField8"
                                    sqlcmd3 = sqlcmd3 + ",@CustomField8"
                                End If

                                If purchaseOrderLineGroupRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", purchaseOrderLineGroupRet.CustomField9)
                                    sqlcmd2 = sqlcmd2 + ",CustomField9"
                                    sqlcmd3 = sqlcmd3 + ",@CustomField9"
                                End If

                                If purchaseOrderLineGroupRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", purchaseOrderLineGroupRet.CustomField10)
                                    sqlcmd2 = sqlcmd2 + ",CustomField10"
                                    sqlcmd3 = sqlcmd3 + ",@CustomField10"
                                End If

                                If purchaseOrderLineGroupRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", purchaseOrderLineGroupRet.CustomField11)
                                    sqlcmd2 = sqlcmd2 + ",CustomField11"
                                    sqlcmd3 = sqlcmd3 + ",@CustomField11"
                                End If

                                If purchaseOrderLineGroupRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", purchaseOrderLineGroupRet.CustomField12)
                                    sqlcmd2 = sqlcmd2 + ",CustomField12"
                                    sqlcmd3 = sqlcmd3 + ",@CustomField12"
                                End If

                                If purchaseOrderLineGroupRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", purchaseOrderLineGroupRet.CustomField13)
                                    sqlcmd2 = sqlcmd2 + ",CustomField13"
                                    sqlcmd3 = sqlcmd3 + ",@CustomField13"
                                End If

                                If purchaseOrderLineGroupRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", purchaseOrderLineGroupRet.CustomField14)
                                    sqlcmd2 = sqlcmd2 + ",CustomField14"
                                    sqlcmd3 = sqlcmd3 + ",@CustomField14"
                                End If

                                If purchaseOrderLineGroupRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", purchaseOrderLineGroupRet.CustomField15)
                                    sqlcmd2 = sqlcmd2 + ",CustomField15"
                                    sqlcmd3 = sqlcmd3 + ",@CustomField15"
                                End If

                                If purchaseOrderLineGroupRet.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY is taken from the group record as stored, not
                                    ' filled in from the order.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", purchaseOrderLineGroupRet.PARENT_IDKEY)
                                    sqlcmd2 = sqlcmd2 + ",PARENT_IDKEY"
                                    sqlcmd3 = sqlcmd3 + ",@PARENT_IDKEY"
                                End If

                                If purchaseOrderLineGroupRet.GroupPARENT_IDKEY <> "" Then
                                    ' GroupPARENT_IDKEY on a group is written only when it has
                                    ' text; otherwise the column default applies.
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", purchaseOrderLineGroupRet.GroupPARENT_IDKEY)
                                    sqlcmd2 = sqlcmd2 + ",GroupPARENT_IDKEY"
                                    sqlcmd3 = sqlcmd3 + ",@GroupPARENT_IDKEY"
                                End If

                                ' -1 leaves SeqNum out, as in the other child tables.
                                If purchaseOrderLineGroupRet.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", purchaseOrderLineGroupRet.SeqNum.ToString)
                                    sqlcmd2 = sqlcmd2 + ",SeqNum"
                                    sqlcmd3 = sqlcmd3 + ",@SeqNum"
                                End If

                                ' A group with only TxnLineID and Quantity gives "INSERT INTO
                                ' purchaseorderlinegroupret ( TxnLineID,Quantity ) VALUES (
                                ' @TxnLineID,@Quantity )".
                                sqlcmd = sqlcmd + sqlcmd2.TrimStart(","c) + " ) VALUES ( " + sqlcmd3.TrimStart(","c) + " )"

                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = sqlcmd
                            End With

                            ' Each group is one INSERT inside the order's transaction.
                            commandSQL.ExecuteNonQuery()
                            commandSQL.Dispose()

                        Next
                        ' The commit makes the order's group delete and inserts permanent
                        ' together, and only after every group has gone in.
                        ExecSQLServerTxnText("COMMIT TRANSACTION")
                    Catch ex As Exception
                        ' commandSQL may be the group insert that failed or an earlier command if
                        ' BEGIN or the delete threw.
                        If commandSQL IsNot Nothing Then commandSQL.Dispose()
                        ' Rolling back restores the order's previous groups before the pass moves
                        ' on to the next order.
                        RollbackSQLServerTxn()
                        ' One failure ends this order's remaining groups; the pass goes on with
                        ' the next order.
                        glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" + item.TxnID + ". " + sqlcmd + " " + ex.Message, gMyName, False)
                        ' The logged statement is the last one built, which is the failing group's
                        ' insert unless the failure came before any insert for this order.
                        NewError(TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)
                    End Try
                Else
                    ' This final delete is also outside any Try, so an exception here leaves the
                    ' method rather than being logged in it.
                    DeleteChildRecordFromDB("purchaseorderlinegroupret", item.TxnID)
                End If
            Next

        End If

    End Sub

End Class
