Partial Public Class PurchaseOrders

    ''' <summary>
    ''' Writes each purchase order in the list to the Access database. First every order's main row
    ''' goes into purchaseorder: the row is updated when one with the same TxnID is found and
    ''' inserted otherwise. When sub-table population is on, three more passes then rewrite
    ''' linkedtxnret, purchaseorderlineret and purchaseorderlinegroupret for each order. A failure
    ''' on one order is logged and the loop moves on. Cancelling stops at the next check and skips
    ''' every later pass.
    ''' </summary>
    Private Sub AccessPopulate(ByVal _purchaseOrderList As List(Of PurchaseOrder))
        ' sql is used only for the existence query, and every order that runs the lookup sets it
        ' to the same text. No later step reads it.
        Dim sql As String = ""
        ' tSQL carries the statement being built for whichever table is being written. It lives
        ' outside every loop so each Catch can log the text reached when the failure came. It
        ' holds placeholders only, never values, because every value travels as a parameter.
        Dim tSQL As String = ""
        ' sql2 collects column names and sql3 the matching placeholders for every INSERT in this
        ' method, both for purchaseorder and for the three sub-tables. Each user empties both
        ' before appending, because every append adds onto what is already there.
        Dim sql2 As String = ""
        Dim sql3 As String = ""
        ' count is declared outside the loop and only the lookup below refreshes it. When the
        ' lookup does not run for an order, that order sees the value left by the previous one,
        ' which is 0 before any lookup has run.
        Dim count As Object = 0

        ' Main-table pass. Each order has its own Try, so one bad order does not stop the rest of
        ' the list.
        For Each a As PurchaseOrder In _purchaseOrderList

            ' Everything from the cancel check to the row counters sits inside this Try. An
            ' exception from any step of the order, including one thrown by a StatusEvent or
            ' RecordEvent handler, is caught below and the next order is tried.
            Try 'Main Table

                ' Cancellation is checked once per order, before anything is written for it.
                ' Orders already written stay written, and none of the sub-table passes run after
                ' this exit.
                If gCancel Then
                    ' RaiseEvent calls the CancelEvent handlers synchronously, so they run before
                    ' the Exit Sub. They see gRecordSent, gRowsUpdated and gRowsAdded as they
                    ' stood after the previous order.
                    RaiseEvent CancelEvent()
                    ' Leaving from inside the Try skips the Catch, so a cancel is neither logged
                    ' nor reported through NewError.
                    Exit Sub
                End If

                ' The counter is raised before the write, so orders that fail below still count as
                ' sent in the progress figures.
                gRecordSent += 1

                ' Cleared so that the error log for this order never shows SQL left over from the
                ' previous order. If the failure comes before any SQL is built, the log shows an
                ' empty statement.
                tSQL = ""

                ' The status text names the main table and is raised once per order, before any
                ' database work, so a listener sees it repeated for each order in the list.
                RaiseEvent StatusEvent("Sending to database: PurchaseOrder")
                ' Reports the running position against the overall total. For example, the fifth
                ' order out of twenty raises RecordEvent(5, 20).
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The existence lookup runs only when user data fields are supported, gAppendData
                ' is empty or RefreshFromQB is writing. Otherwise count is not refreshed for this
                ' order.
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    ' COUNT(*) returns zero when no row in purchaseorder carries this TxnID, and a
                    ' number above one if several rows do. The branch below treats every value
                    ' above zero alike.
                    sql = "SELECT COUNT(*) FROM purchaseorder WHERE TxnID = @TxnID"
                    ' oConnAccess must already be open. ExecuteScalar throws on a closed
                    ' connection, and that throw lands in the Catch below.
                    commandAccess = New OleDb.OleDbCommand(sql, oConnAccess)
                    ' A Nothing TxnID is searched for as an empty string.
                    commandAccess.Parameters.AddWithValue("@TxnID", If(a.TxnID, ""))
                    ' ExecuteScalar returns the single count value boxed as Object, and it is kept
                    ' unconverted. The later test count > 0 is late bound and so compiles only
                    ' with Option Strict Off. Declaring count as a numeric type would need an
                    ' explicit conversion here instead.
                    count = commandAccess.ExecuteScalar
                    ' The lookup command is disposed at once because commandAccess gets a new
                    ' command in whichever branch follows. If ExecuteScalar throws, this line is
                    ' skipped and the Catch disposes the command instead.
                    commandAccess.Dispose()
                End If

                ' count is an Object holding the COUNT(*) result, so this comparison is late
                ' bound. Any positive count takes the update branch. Zero, or a count left at 0
                ' because no lookup ran, takes the insert branch.
                If count > 0 Then 'have record, do update

                    ' The SET list is built only from non-empty fields. A field that is empty or
                    ' Nothing leaves its stored column unchanged rather than clearing it. In VB a
                    ' Nothing string compares equal to "", so both cases are skipped alike.
                    tSQL = "UPDATE purchaseorder Set "
                    ' OLE DB parameters are positional: the provider ignores the @names and binds
                    ' values in the order they were added. Each field therefore adds its parameter
                    ' and its SQL text together, so the two stay in step. Example: with
                    ' TimeCreated, RefNumber and TxnID present, the text is "UPDATE purchaseorder
                    ' Set TimeCreated=@TimeCreated,RefNumber=@RefNumber,LSData=@LSData WHERE
                    ' TxnID=@TxnID". The four values are added in that same order.
                    commandAccess = New OleDb.OleDbCommand
                    ' Each leading dot inside this With block refers to the command just created.
                    ' The parameters, the connection and the text therefore all end up on the
                    ' object that executes after End With.
                    With commandAccess
                        .Parameters.Clear()
                        ' TimeCreated is the only assignment written without a leading comma, so
                        ' it has to stay first. Every later field puts its own comma in front.
                        If a.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture. Text it cannot
                            ' read throws, which sends the whole order to the Catch with nothing
                            ' written for it.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(a.TimeCreated))
                            ' When TimeCreated is empty, the first field present starts with a
                            ' comma right after Set, and the Replace after LSData removes it.
                            ' Example: with only TimeModified and RefNumber present, the text
                            ' begins "UPDATE purchaseorder Set ,TimeModified=@TimeModified" and
                            ' later becomes "Set TimeModified=@TimeModified".
                            tSQL = tSQL & "TimeCreated=@TimeCreated"
                        End If
                        If a.TimeModified <> "" Then
                            ' TimeModified, like the other dates, parses with the current culture.
                            ' Text whose day and month order suits one regional setting can read
                            ' as a different date, or fail, under another. Text carrying a UTC
                            ' offset is shifted to the machine's local time before the value is
                            ' bound.
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(a.TimeModified))
                            tSQL = tSQL & ",TimeModified=@TimeModified"
                        End If
                        If a.EditSequence <> "" Then
                            ' EditSequence is bound as the raw string with no parsing, so any
                            ' non-empty text reaches the column unchanged. The same holds for
                            ' every field in this statement that is not wrapped in a Convert or
                            ' Parse call.
                            .Parameters.AddWithValue("@EditSequence", a.EditSequence)
                            tSQL = tSQL & ",EditSequence=@EditSequence"
                        End If
                        If a.TxnNumber <> "" Then
                            ' Int32.Parse throws on text that is not a whole number or lies
                            ' outside the Int32 range, and that also skips the order.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(a.TxnNumber))
                            ' A parameter's position equals the number of fields present before
                            ' it, plus one. Example: with TimeCreated empty but TimeModified and
                            ' EditSequence present, TxnNumber is the third parameter and matches
                            ' the third placeholder, because both counts shift together.
                            tSQL = tSQL & ",TxnNumber=@TxnNumber"
                        End If

                        If a.VendorRef_ListID <> "" Then
                            ' AddWithValue infers the OLE DB parameter type from the .NET type of
                            ' the value. Strings such as this ListID go as text, while the
                            ' converted dates, decimals, integers and booleans go typed. Changing
                            ' a Convert or Parse call changes the type the provider receives.
                            .Parameters.AddWithValue("@VendorRef_ListID", a.VendorRef_ListID)
                            tSQL = tSQL & ",VendorRef_ListID=@VendorRef_ListID"
                        End If

                        If a.VendorRef_FullName <> "" Then
                            ' The ListID and FullName of a reference are tested separately. An
                            ' order with a FullName but an empty ListID rewrites only the name
                            ' column, and the ListID stored by an earlier run stays beside it.
                            .Parameters.AddWithValue("@VendorRef_FullName", a.VendorRef_FullName)
                            tSQL = tSQL & ",VendorRef_FullName=@VendorRef_FullName"
                        End If

                        If a.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", a.ClassRef_ListID)
                            tSQL = tSQL & ",ClassRef_ListID=@ClassRef_ListID"
                        End If

                        If a.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", a.ClassRef_FullName)
                            tSQL = tSQL & ",ClassRef_FullName=@ClassRef_FullName"
                        End If

                        If a.InvSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_ListID", a.InvSiteRef_ListID)
                            tSQL = tSQL & ",InvSiteRef_ListID=@InvSiteRef_ListID"
                        End If

                        If a.InvSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_FullName", a.InvSiteRef_FullName)
                            tSQL = tSQL & ",InvSiteRef_FullName=@InvSiteRef_FullName"
                        End If

                        If a.InvSiteLocRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", a.InvSiteLocRef_ListID)
                            tSQL = tSQL & ",InvSiteLocRef_ListID=@InvSiteLocRef_ListID"
                        End If

                        If a.InvSiteLocRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", a.InvSiteLocRef_FullName)
                            tSQL = tSQL & ",InvSiteLocRef_FullName=@InvSiteLocRef_FullName"
                        End If

                        If a.ShipToEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipToEntityRef_ListID", a.ShipToEntityRef_ListID)
                            tSQL = tSQL & ",ShipToEntityRef_ListID=@ShipToEntityRef_ListID"
                        End If

                        If a.ShipToEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipToEntityRef_FullName", a.ShipToEntityRef_FullName)
                            tSQL = tSQL & ",ShipToEntityRef_FullName=@ShipToEntityRef_FullName"
                        End If

                        If a.TemplateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", a.TemplateRef_ListID)
                            tSQL = tSQL & ",TemplateRef_ListID=@TemplateRef_ListID"
                        End If

                        If a.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", a.TemplateRef_FullName)
                            tSQL = tSQL & ",TemplateRef_FullName=@TemplateRef_FullName"
                        End If

                        If a.TxnDate <> "" Then
                            ' The <> "" test lets through text made only of spaces. For TxnDate
                            ' that text reaches Convert.ToDateTime, which cannot read it and
                            ' throws, so an order whose date is a single space writes nothing to
                            ' purchaseorder.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(a.TxnDate))
                            tSQL = tSQL & ",TxnDate=@TxnDate"
                        End If

                        If a.RefNumber <> "" Then
                            ' String fields such as RefNumber are not trimmed. Leading and
                            ' trailing spaces are stored as given, and a value of one space
                            ' replaces whatever the column held.
                            .Parameters.AddWithValue("@RefNumber", a.RefNumber)
                            tSQL = tSQL & ",RefNumber=@RefNumber"
                        End If

                        If a.VendorAddress_Addr1 <> "" Then
                            ' Each address part is handled on its own, and nothing in this block
                            ' keeps the lines together. When the current order has Addr2 empty, an
                            ' update can replace Addr1 while Addr2 keeps the text stored by an
                            ' earlier run.
                            .Parameters.AddWithValue("@VendorAddress_Addr1", a.VendorAddress_Addr1)
                            tSQL = tSQL & ",VendorAddress_Addr1=@VendorAddress_Addr1"
                        End If

                        If a.VendorAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr2", a.VendorAddress_Addr2)
                            tSQL = tSQL & ",VendorAddress_Addr2=@VendorAddress_Addr2"
                        End If

                        If a.VendorAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr3", a.VendorAddress_Addr3)
                            tSQL = tSQL & ",VendorAddress_Addr3=@VendorAddress_Addr3"
                        End If

                        If a.VendorAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr4", a.VendorAddress_Addr4)
                            tSQL = tSQL & ",VendorAddress_Addr4=@VendorAddress_Addr4"
                        End If

                        If a.VendorAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr5", a.VendorAddress_Addr5)
                            tSQL = tSQL & ",VendorAddress_Addr5=@VendorAddress_Addr5"
                        End If

                        If a.VendorAddress_City <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_City", a.VendorAddress_City)
                            tSQL = tSQL & ",VendorAddress_City=@VendorAddress_City"
                        End If

                        If a.VendorAddress_State <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_State", a.VendorAddress_State)
                            tSQL = tSQL & ",VendorAddress_State=@VendorAddress_State"
                        End If

                        If a.VendorAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_PostalCode", a.VendorAddress_PostalCode)
                            tSQL = tSQL & ",VendorAddress_PostalCode=@VendorAddress_PostalCode"
                        End If

                        If a.VendorAddress_Country <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Country", a.VendorAddress_Country)
                            tSQL = tSQL & ",VendorAddress_Country=@VendorAddress_Country"
                        End If

                        If a.VendorAddress_Note <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Note", a.VendorAddress_Note)
                            tSQL = tSQL & ",VendorAddress_Note=@VendorAddress_Note"
                        End If

                        If a.ShipAddress_Addr1 <> "" Then
                            ' Because each field's position shifts with the fields before it, a
                            ' new column must add its parameter and its SQL text in the same If
                            ' block, at the same point in the sequence. Splitting the two, or
                            ' moving only one of them, binds every later value one slot away from
                            ' its column.
                            .Parameters.AddWithValue("@ShipAddress_Addr1", a.ShipAddress_Addr1)
                            tSQL = tSQL & ",ShipAddress_Addr1=@ShipAddress_Addr1"
                        End If

                        If a.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", a.ShipAddress_Addr2)
                            tSQL = tSQL & ",ShipAddress_Addr2=@ShipAddress_Addr2"
                        End If

                        If a.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", a.ShipAddress_Addr3)
                            tSQL = tSQL & ",ShipAddress_Addr3=@ShipAddress_Addr3"
                        End If

                        If a.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", a.ShipAddress_Addr4)
                            tSQL = tSQL & ",ShipAddress_Addr4=@ShipAddress_Addr4"
                        End If

                        If a.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", a.ShipAddress_Addr5)
                            tSQL = tSQL & ",ShipAddress_Addr5=@ShipAddress_Addr5"
                        End If

                        If a.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", a.ShipAddress_City)
                            tSQL = tSQL & ",ShipAddress_City=@ShipAddress_City"
                        End If

                        If a.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", a.ShipAddress_State)
                            tSQL = tSQL & ",ShipAddress_State=@ShipAddress_State"
                        End If

                        If a.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", a.ShipAddress_PostalCode)
                            tSQL = tSQL & ",ShipAddress_PostalCode=@ShipAddress_PostalCode"
                        End If

                        If a.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", a.ShipAddress_Country)
                            tSQL = tSQL & ",ShipAddress_Country=@ShipAddress_Country"
                        End If

                        If a.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", a.ShipAddress_Note)
                            tSQL = tSQL & ",ShipAddress_Note=@ShipAddress_Note"
                        End If

                        If a.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", a.TermsRef_ListID)
                            tSQL = tSQL & ",TermsRef_ListID=@TermsRef_ListID"
                        End If

                        If a.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", a.TermsRef_FullName)
                            tSQL = tSQL & ",TermsRef_FullName=@TermsRef_FullName"
                        End If

                        If a.DueDate <> "" Then
                            ' All conversions happen while the parameter list is still being
                            ' built, before ExecuteNonQuery. A DueDate or ExpectedDate that cannot
                            ' be read therefore leaves this order's purchaseorder row exactly as
                            ' it was, not partly updated.
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(a.DueDate))
                            tSQL = tSQL & ",DueDate=@DueDate"
                        End If

                        If a.ExpectedDate <> "" Then
                            .Parameters.AddWithValue("@ExpectedDate", Convert.ToDateTime(a.ExpectedDate))
                            tSQL = tSQL & ",ExpectedDate=@ExpectedDate"
                        End If

                        If a.ShipMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", a.ShipMethodRef_ListID)
                            tSQL = tSQL & ",ShipMethodRef_ListID=@ShipMethodRef_ListID"
                        End If

                        If a.ShipMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", a.ShipMethodRef_FullName)
                            tSQL = tSQL & ",ShipMethodRef_FullName=@ShipMethodRef_FullName"
                        End If

                        If a.FOB <> "" Then
                            .Parameters.AddWithValue("@FOB", a.FOB)
                            tSQL = tSQL & ",FOB=@FOB"
                        End If

                        If a.TotalAmount <> "" Then
                            ' Convert.ToDecimal uses the invariant culture's decimal and group
                            ' separators, so the same text gives the same value whatever the
                            ' machine's settings.
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(a.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                            ' Group separators are accepted anywhere in the integer part. Example:
                            ' "1,234.50" binds 1234.50, but "1234,50" binds 123450, because the
                            ' comma is read as a group separator rather than a decimal point.
                            ' Exponent forms such as "1E3" throw and drop the order.
                            tSQL = tSQL & ",TotalAmount=@TotalAmount"
                        End If

                        If a.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", a.CurrencyRef_ListID)
                            tSQL = tSQL & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If

                        If a.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", a.CurrencyRef_FullName)
                            tSQL = tSQL & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If

                        If a.ExchangeRate <> "" Then
                            ' ExchangeRate and TotalAmountInHomeCurrency go through the same
                            ' invariant parsing as TotalAmount. No rounding happens in this code:
                            ' the decimal is bound with the digits the text carried.
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(a.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            tSQL = tSQL & ",ExchangeRate=@ExchangeRate"
                        End If

                        If a.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(a.TotalAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            tSQL = tSQL & ",TotalAmountInHomeCurrency=@TotalAmountInHomeCurrency"
                        End If

                        ' Memo is bracketed because it is a reserved word in Access SQL. The
                        ' parameter's name has no effect on binding, since OLE DB binds by
                        ' position.
                        If a.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", a.Memo)
                            tSQL = tSQL & ",[Memo]=@FooMemo"
                        End If

                        If a.VendorMsg <> "" Then
                            .Parameters.AddWithValue("@VendorMsg", a.VendorMsg)
                            tSQL = tSQL & ",VendorMsg=@VendorMsg"
                        End If

                        If a.IsToBePrinted <> "" Then
                            ' Convert.ToBoolean on a string accepts only "True" or "False", in any
                            ' letter case. Values such as "1", "0" or "Y" throw and skip the
                            ' order.
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(a.IsToBePrinted))
                            tSQL = tSQL & ",IsToBePrinted=@IsToBePrinted"
                        End If

                        If a.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(a.IsToBeEmailed))
                            ' The flags are parsed one by one, in this order. Example:
                            ' IsToBePrinted "true" converts, but IsToBeEmailed "yes" then throws,
                            ' and the whole order is dropped even though every earlier field was
                            ' valid.
                            tSQL = tSQL & ",IsToBeEmailed=@IsToBeEmailed"
                        End If

                        If a.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(a.IsTaxIncluded))
                            tSQL = tSQL & ",IsTaxIncluded=@IsTaxIncluded"
                        End If

                        If a.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", a.SalesTaxCodeRef_ListID)
                            tSQL = tSQL & ",SalesTaxCodeRef_ListID=@SalesTaxCodeRef_ListID"
                        End If

                        If a.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", a.SalesTaxCodeRef_FullName)
                            tSQL = tSQL & ",SalesTaxCodeRef_FullName=@SalesTaxCodeRef_FullName"
                        End If

                        If a.Other1 <> "" Then
                            .Parameters.AddWithValue("@Other1", a.Other1)
                            tSQL = tSQL & ",Other1=@Other1"
                        End If

                        If a.Other2 <> "" Then
                            .Parameters.AddWithValue("@Other2", a.Other2)
                            tSQL = tSQL & ",Other2=@Other2"
                        End If

                        If a.IsManuallyClosed <> "" Then
                            .Parameters.AddWithValue("@IsManuallyClosed", Convert.ToBoolean(a.IsManuallyClosed))
                            tSQL = tSQL & ",IsManuallyClosed=@IsManuallyClosed"
                        End If

                        If a.IsFullyReceived <> "" Then
                            .Parameters.AddWithValue("@IsFullyReceived", Convert.ToBoolean(a.IsFullyReceived))
                            ' IsManuallyClosed and IsFullyReceived are parsed independently of
                            ' each other, and nothing here checks that their values agree.
                            tSQL = tSQL & ",IsFullyReceived=@IsFullyReceived"
                        End If

                        If a.ExternalGUID <> "" Then
                            ' ExternalGUID is bound as plain text. Its format is not checked here,
                            ' so any non-empty string is written.
                            .Parameters.AddWithValue("@ExternalGUID", a.ExternalGUID)
                            tSQL = tSQL & ",ExternalGUID=@ExternalGUID"
                        End If

                        If a.CustomField1 <> "" Then
                            ' The fifteen custom fields follow the same pattern. The numbers in
                            ' their placeholder names do nothing for binding; only the order in
                            ' which the blocks run decides which value lands in which column.
                            .Parameters.AddWithValue("@CustomField1", a.CustomField1)
                            tSQL = tSQL & ",CustomField1=@CustomField1"
                        End If

                        If a.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", a.CustomField2)
                            tSQL = tSQL & ",CustomField2=@CustomField2"
                        End If

                        If a.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", a.CustomField3)
                            tSQL = tSQL & ",CustomField3=@CustomField3"
                        End If

                        If a.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", a.CustomField4)
                            tSQL = tSQL & ",CustomField4=@CustomField4"
                        End If

                        If a.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", a.CustomField5)
                            tSQL = tSQL & ",CustomField5=@CustomField5"
                        End If

                        If a.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", a.CustomField6)
                            tSQL = tSQL & ",CustomField6=@CustomField6"
                        End If

                        If a.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", a.CustomField7)
                            tSQL = tSQL & ",CustomField7=@CustomField7"
                        End If

                        If a.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", a.CustomField8)
                            tSQL = tSQL & ",CustomField8=@CustomField8"
                        End If

                        If a.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", a.CustomField9)
                            tSQL = tSQL & ",CustomField9=@CustomField9"
                        End If

                        If a.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", a.CustomField10)
                            tSQL = tSQL & ",CustomField10=@CustomField10"
                        End If

                        If a.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", a.CustomField11)
                            tSQL = tSQL & ",CustomField11=@CustomField11"
                        End If

                        If a.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", a.CustomField12)
                            tSQL = tSQL & ",CustomField12=@CustomField12"
                        End If

                        If a.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", a.CustomField13)
                            tSQL = tSQL & ",CustomField13=@CustomField13"
                        End If

                        If a.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", a.CustomField14)
                            tSQL = tSQL & ",CustomField14=@CustomField14"
                        End If

                        If a.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", a.CustomField15)
                            tSQL = tSQL & ",CustomField15=@CustomField15"
                        End If
                        ' LSData is always written as an empty string on update, whatever the
                        ' order holds. The insert branch never sets it.
                        .Parameters.AddWithValue("@LSData", "")
                        tSQL = tSQL & ",LSData=@LSData"
                        ' Example: with every optional field empty the text is "UPDATE
                        ' purchaseorder Set ,LSData=@LSData", and this Replace makes it "UPDATE
                        ' purchaseorder Set LSData=@LSData". LSData is appended unconditionally,
                        ' so the SET list is never empty. The Replace runs before UserData is
                        ' added, which is enough because only the first assignment can carry the
                        ' stray comma.
                        tSQL = tSQL.Replace("UPDATE purchaseorder Set ,", "UPDATE purchaseorder Set ")

                        ' UserData comes after LSData, both in the SQL text and in the parameter
                        ' list, which keeps the positional binding in step.
                        If a.UserData <> "" Then
                            ' UserData is written whenever the order holds a non-empty value.
                            ' gSupportUserDataField plays no part here; together with the other
                            ' flags it only decides whether the existence lookup ran.
                            .Parameters.AddWithValue("@UserData", a.UserData)
                            tSQL = tSQL & ",UserData=@UserData"
                        End If

                        ' TxnID is added last because the WHERE placeholder is the last one in the
                        ' text. Adding it any earlier would bind its value to whichever assignment
                        ' sits in that position.
                        .Parameters.AddWithValue("@TxnID", If(a.TxnID, ""))
                        ' The WHERE value uses the same Nothing-to-empty rule as the lookup, so
                        ' the lookup and this update search for the same key.
                        tSQL = tSQL & " WHERE TxnID=@TxnID"

                        ' The command is assembled on its own and only then given its connection
                        ' and text. Nothing runs until ExecuteNonQuery.
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        ' CommandText is assigned only after the last append. Strings are
                        ' immutable, so text appended to tSQL after this point would not reach the
                        ' command.
                        .CommandText = tSQL
                    End With
                    ' This call is the only point where the main row changes. Any failure before
                    ' it leaves purchaseorder untouched for this order.
                    commandAccess.ExecuteNonQuery()
                    ' The command is disposed here on the success path. When something throws
                    ' earlier, the Catch disposes it instead.
                    commandAccess.Dispose()

                    ' This counter is reached only when ExecuteNonQuery did not throw.
                    gRowsUpdated += 1
                Else

                    ' sql2 collects the column names and sql3 the matching placeholders. Both must
                    ' grow in the same order as the parameters.
                    sql2 = ""
                    sql3 = ""
                    ' Columns for empty or Nothing fields are left out of the statement, so Access
                    ' gives them their column default or Null.
                    tSQL = "INSERT INTO purchaseorder ( "
                    ' A fresh command for the insert means no parameter from the lookup or from an
                    ' earlier order can carry over into this statement.
                    commandAccess = New OleDb.OleDbCommand
                    With commandAccess
                        .Parameters.Clear()
                        ' TxnID is the only column written without a leading comma, so it has to
                        ' stay first in both lists.
                        If a.TxnID <> "" Then
                            ' Unlike the lookup and the update, the insert leaves TxnID out when
                            ' it is empty or Nothing, and the row is then inserted without one.
                            ' sql2 and sql3 then start with a comma, which the TrimStart below
                            ' removes. Example: with only TimeCreated present they are
                            ' ",TimeCreated" and ",@TimeCreated".
                            .Parameters.AddWithValue("@TxnID", a.TxnID)
                            sql2 = sql2 & "TxnID"
                            sql3 = sql3 & "@TxnID"
                        End If
                        If a.TimeCreated <> "" Then
                            ' Same parsing rules as in the update branch. A value that fails to
                            ' convert means no row is inserted for this order.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(a.TimeCreated))
                            sql2 = sql2 & ",TimeCreated"
                            sql3 = sql3 & ",@TimeCreated"
                        End If
                        If a.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(a.TimeModified))
                            sql2 = sql2 & ",TimeModified"
                            sql3 = sql3 & ",@TimeModified"
                        End If
                        If a.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", a.EditSequence)
                            sql2 = sql2 & ",EditSequence"
                            sql3 = sql3 & ",@EditSequence"
                        End If
                        If a.TxnNumber <> "" Then
                            ' Int32.Parse here throws on non-integer or out-of-range text, and
                            ' then no row is inserted.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(a.TxnNumber))
                            sql2 = sql2 & ",TxnNumber"
                            sql3 = sql3 & ",@TxnNumber"
                        End If

                        If a.VendorRef_ListID <> "" Then
                            .Parameters.AddWithValue("@VendorRef_ListID", a.VendorRef_ListID)
                            ' Column names are listed explicitly, so the order of columns in the
                            ' Access table does not matter. What has to match is the order of
                            ' names in sql2, placeholders in sql3 and parameters in the command.
                            sql2 = sql2 & ",VendorRef_ListID"
                            sql3 = sql3 & ",@VendorRef_ListID"
                        End If

                        If a.VendorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VendorRef_FullName", a.VendorRef_FullName)
                            sql2 = sql2 & ",VendorRef_FullName"
                            sql3 = sql3 & ",@VendorRef_FullName"
                        End If

                        If a.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", a.ClassRef_ListID)
                            sql2 = sql2 & ",ClassRef_ListID"
                            sql3 = sql3 & ",@ClassRef_ListID"
                        End If

                        If a.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", a.ClassRef_FullName)
                            sql2 = sql2 & ",ClassRef_FullName"
                            sql3 = sql3 & ",@ClassRef_FullName"
                        End If

                        If a.InvSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_ListID", a.InvSiteRef_ListID)
                            sql2 = sql2 & ",InvSiteRef_ListID"
                            sql3 = sql3 & ",@InvSiteRef_ListID"
                        End If

                        If a.InvSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_FullName", a.InvSiteRef_FullName)
                            sql2 = sql2 & ",InvSiteRef_FullName"
                            sql3 = sql3 & ",@InvSiteRef_FullName"
                        End If

                        If a.InvSiteLocRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", a.InvSiteLocRef_ListID)
                            sql2 = sql2 & ",InvSiteLocRef_ListID"
                            sql3 = sql3 & ",@InvSiteLocRef_ListID"
                        End If

                        If a.InvSiteLocRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", a.InvSiteLocRef_FullName)
                            sql2 = sql2 & ",InvSiteLocRef_FullName"
                            sql3 = sql3 & ",@InvSiteLocRef_FullName"
                        End If

                        If a.ShipToEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipToEntityRef_ListID", a.ShipToEntityRef_ListID)
                            sql2 = sql2 & ",ShipToEntityRef_ListID"
                            sql3 = sql3 & ",@ShipToEntityRef_ListID"
                        End If

                        If a.ShipToEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipToEntityRef_FullName", a.ShipToEntityRef_FullName)
                            sql2 = sql2 & ",ShipToEntityRef_FullName"
                            sql3 = sql3 & ",@ShipToEntityRef_FullName"
                        End If

                        If a.TemplateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", a.TemplateRef_ListID)
                            sql2 = sql2 & ",TemplateRef_ListID"
                            sql3 = sql3 & ",@TemplateRef_ListID"
                        End If

                        If a.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", a.TemplateRef_FullName)
                            sql2 = sql2 & ",TemplateRef_FullName"
                            sql3 = sql3 & ",@TemplateRef_FullName"
                        End If

                        If a.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(a.TxnDate))
                            ' Here too, text made only of spaces passes the empty test and then
                            ' fails in Convert.ToDateTime, and no row is inserted for the order.
                            sql2 = sql2 & ",TxnDate"
                            sql3 = sql3 & ",@TxnDate"
                        End If

                        If a.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", a.RefNumber)
                            sql2 = sql2 & ",RefNumber"
                            sql3 = sql3 & ",@RefNumber"
                        End If

                        If a.VendorAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr1", a.VendorAddress_Addr1)
                            sql2 = sql2 & ",VendorAddress_Addr1"
                            sql3 = sql3 & ",@VendorAddress_Addr1"
                        End If

                        If a.VendorAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr2", a.VendorAddress_Addr2)
                            sql2 = sql2 & ",VendorAddress_Addr2"
                            sql3 = sql3 & ",@VendorAddress_Addr2"
                        End If

                        If a.VendorAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr3", a.VendorAddress_Addr3)
                            sql2 = sql2 & ",VendorAddress_Addr3"
                            sql3 = sql3 & ",@VendorAddress_Addr3"
                        End If

                        If a.VendorAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr4", a.VendorAddress_Addr4)
                            sql2 = sql2 & ",VendorAddress_Addr4"
                            sql3 = sql3 & ",@VendorAddress_Addr4"
                        End If

                        If a.VendorAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr5", a.VendorAddress_Addr5)
                            sql2 = sql2 & ",VendorAddress_Addr5"
                            sql3 = sql3 & ",@VendorAddress_Addr5"
                        End If

                        If a.VendorAddress_City <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_City", a.VendorAddress_City)
                            sql2 = sql2 & ",VendorAddress_City"
                            sql3 = sql3 & ",@VendorAddress_City"
                        End If

                        If a.VendorAddress_State <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_State", a.VendorAddress_State)
                            sql2 = sql2 & ",VendorAddress_State"
                            sql3 = sql3 & ",@VendorAddress_State"
                        End If

                        If a.VendorAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_PostalCode", a.VendorAddress_PostalCode)
                            sql2 = sql2 & ",VendorAddress_PostalCode"
                            sql3 = sql3 & ",@VendorAddress_PostalCode"
                        End If

                        If a.VendorAddress_Country <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Country", a.VendorAddress_Country)
                            sql2 = sql2 & ",VendorAddress_Country"
                            sql3 = sql3 & ",@VendorAddress_Country"
                        End If

                        If a.VendorAddress_Note <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Note", a.VendorAddress_Note)
                            sql2 = sql2 & ",VendorAddress_Note"
                            sql3 = sql3 & ",@VendorAddress_Note"
                        End If

                        If a.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", a.ShipAddress_Addr1)
                            sql2 = sql2 & ",ShipAddress_Addr1"
                            sql3 = sql3 & ",@ShipAddress_Addr1"
                        End If

                        If a.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", a.ShipAddress_Addr2)
                            sql2 = sql2 & ",ShipAddress_Addr2"
                            sql3 = sql3 & ",@ShipAddress_Addr2"
                        End If

                        If a.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", a.ShipAddress_Addr3)
                            sql2 = sql2 & ",ShipAddress_Addr3"
                            sql3 = sql3 & ",@ShipAddress_Addr3"
                        End If

                        If a.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", a.ShipAddress_Addr4)
                            sql2 = sql2 & ",ShipAddress_Addr4"
                            sql3 = sql3 & ",@ShipAddress_Addr4"
                        End If

                        If a.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", a.ShipAddress_Addr5)
                            sql2 = sql2 & ",ShipAddress_Addr5"
                            sql3 = sql3 & ",@ShipAddress_Addr5"
                        End If

                        If a.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", a.ShipAddress_City)
                            sql2 = sql2 & ",ShipAddress_City"
                            sql3 = sql3 & ",@ShipAddress_City"
                        End If

                        If a.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", a.ShipAddress_State)
                            sql2 = sql2 & ",ShipAddress_State"
                            sql3 = sql3 & ",@ShipAddress_State"
                        End If

                        If a.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", a.ShipAddress_PostalCode)
                            sql2 = sql2 & ",ShipAddress_PostalCode"
                            sql3 = sql3 & ",@ShipAddress_PostalCode"
                        End If

                        If a.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", a.ShipAddress_Country)
                            sql2 = sql2 & ",ShipAddress_Country"
                            sql3 = sql3 & ",@ShipAddress_Country"
                        End If

                        If a.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", a.ShipAddress_Note)
                            sql2 = sql2 & ",ShipAddress_Note"
                            sql3 = sql3 & ",@ShipAddress_Note"
                        End If

                        If a.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", a.TermsRef_ListID)
                            sql2 = sql2 & ",TermsRef_ListID"
                            sql3 = sql3 & ",@TermsRef_ListID"
                        End If

                        If a.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", a.TermsRef_FullName)
                            sql2 = sql2 & ",TermsRef_FullName"
                            sql3 = sql3 & ",@TermsRef_FullName"
                        End If

                        If a.DueDate <> "" Then
                            ' A date that fails to convert is found after some parameters were
                            ' already added, but nothing has been sent yet. The Catch discards the
                            ' command and purchaseorder gains no row.
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(a.DueDate))
                            sql2 = sql2 & ",DueDate"
                            sql3 = sql3 & ",@DueDate"
                        End If

                        If a.ExpectedDate <> "" Then
                            .Parameters.AddWithValue("@ExpectedDate", Convert.ToDateTime(a.ExpectedDate))
                            sql2 = sql2 & ",ExpectedDate"
                            sql3 = sql3 & ",@ExpectedDate"
                        End If

                        If a.ShipMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", a.ShipMethodRef_ListID)
                            sql2 = sql2 & ",ShipMethodRef_ListID"
                            sql3 = sql3 & ",@ShipMethodRef_ListID"
                        End If

                        If a.ShipMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", a.ShipMethodRef_FullName)
                            sql2 = sql2 & ",ShipMethodRef_FullName"
                            sql3 = sql3 & ",@ShipMethodRef_FullName"
                        End If

                        If a.FOB <> "" Then
                            .Parameters.AddWithValue("@FOB", a.FOB)
                            sql2 = sql2 & ",FOB"
                            sql3 = sql3 & ",@FOB"
                        End If

                        If a.TotalAmount <> "" Then
                            ' Invariant-culture decimal parsing, the same as for the update.
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(a.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                            sql2 = sql2 & ",TotalAmount"
                            sql3 = sql3 & ",@TotalAmount"
                        End If

                        If a.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", a.CurrencyRef_ListID)
                            sql2 = sql2 & ",CurrencyRef_ListID"
                            sql3 = sql3 & ",@CurrencyRef_ListID"
                        End If

                        If a.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", a.CurrencyRef_FullName)
                            sql2 = sql2 & ",CurrencyRef_FullName"
                            sql3 = sql3 & ",@CurrencyRef_FullName"
                        End If

                        If a.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(a.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            sql2 = sql2 & ",ExchangeRate"
                            sql3 = sql3 & ",@ExchangeRate"
                        End If

                        If a.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(a.TotalAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            sql2 = sql2 & ",TotalAmountInHomeCurrency"
                            sql3 = sql3 & ",@TotalAmountInHomeCurrency"
                        End If

                        If a.Memo <> "" Then
                            ' Bracketed because Memo is reserved in Access SQL. The column name
                            ' sits in sql2 and the placeholder in sql3 at the same position.
                            .Parameters.AddWithValue("@FooMemo", a.Memo)
                            sql2 = sql2 & ",[Memo]"
                            sql3 = sql3 & ",@FooMemo"
                        End If

                        If a.VendorMsg <> "" Then
                            .Parameters.AddWithValue("@VendorMsg", a.VendorMsg)
                            sql2 = sql2 & ",VendorMsg"
                            sql3 = sql3 & ",@VendorMsg"
                        End If

                        If a.IsToBePrinted <> "" Then
                            ' Only "True" or "False" convert, in any letter case. Other text
                            ' throws before the INSERT runs.
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(a.IsToBePrinted))
                            sql2 = sql2 & ",IsToBePrinted"
                            sql3 = sql3 & ",@IsToBePrinted"
                        End If

                        If a.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(a.IsToBeEmailed))
                            sql2 = sql2 & ",IsToBeEmailed"
                            sql3 = sql3 & ",@IsToBeEmailed"
                        End If

                        If a.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(a.IsTaxIncluded))
                            sql2 = sql2 & ",IsTaxIncluded"
                            sql3 = sql3 & ",@IsTaxIncluded"
                        End If

                        If a.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", a.SalesTaxCodeRef_ListID)
                            sql2 = sql2 & ",SalesTaxCodeRef_ListID"
                            sql3 = sql3 & ",@SalesTaxCodeRef_ListID"
                        End If

                        If a.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", a.SalesTaxCodeRef_FullName)
                            sql2 = sql2 & ",SalesTaxCodeRef_FullName"
                            sql3 = sql3 & ",@SalesTaxCodeRef_FullName"
                        End If

                        If a.Other1 <> "" Then
                            .Parameters.AddWithValue("@Other1", a.Other1)
                            sql2 = sql2 & ",Other1"
                            sql3 = sql3 & ",@Other1"
                        End If

                        If a.Other2 <> "" Then
                            .Parameters.AddWithValue("@Other2", a.Other2)
                            sql2 = sql2 & ",Other2"
                            sql3 = sql3 & ",@Other2"
                        End If

                        If a.IsManuallyClosed <> "" Then
                            .Parameters.AddWithValue("@IsManuallyClosed", Convert.ToBoolean(a.IsManuallyClosed))
                            sql2 = sql2 & ",IsManuallyClosed"
                            sql3 = sql3 & ",@IsManuallyClosed"
                        End If

                        If a.IsFullyReceived <> "" Then
                            .Parameters.AddWithValue("@IsFullyReceived", Convert.ToBoolean(a.IsFullyReceived))
                            sql2 = sql2 & ",IsFullyReceived"
                            sql3 = sql3 & ",@IsFullyReceived"
                        End If

                        If a.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", a.ExternalGUID)
                            sql2 = sql2 & ",ExternalGUID"
                            sql3 = sql3 & ",@ExternalGUID"
                        End If

                        If a.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", a.CustomField1)
                            sql2 = sql2 & ",CustomField1"
                            sql3 = sql3 & ",@CustomField1"
                        End If

                        If a.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", a.CustomField2)
                            sql2 = sql2 & ",CustomField2"
                            sql3 = sql3 & ",@CustomField2"
                        End If

                        If a.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", a.CustomField3)
                            sql2 = sql2 & ",CustomField3"
                            sql3 = sql3 & ",@CustomField3"
                        End If

                        If a.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", a.CustomField4)
                            sql2 = sql2 & ",CustomField4"
                            sql3 = sql3 & ",@CustomField4"
                        End If

                        If a.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", a.CustomField5)
                            sql2 = sql2 & ",CustomField5"
                            sql3 = sql3 & ",@CustomField5"
                        End If

                        If a.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", a.CustomField6)
                            sql2 = sql2 & ",CustomField6"
                            sql3 = sql3 & ",@CustomField6"
                        End If

                        If a.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", a.CustomField7)
                            sql2 = sql2 & ",CustomField7"
                            sql3 = sql3 & ",@CustomField7"
                        End If

                        If a.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", a.CustomField8)
                            sql2 = sql2 & ",CustomField8"
                            sql3 = sql3 & ",@CustomField8"
                        End If

                        If a.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", a.CustomField9)
                            sql2 = sql2 & ",CustomField9"
                            sql3 = sql3 & ",@CustomField9"
                        End If

                        If a.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", a.CustomField10)
                            sql2 = sql2 & ",CustomField10"
                            sql3 = sql3 & ",@CustomField10"
                        End If

                        If a.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", a.CustomField11)
                            sql2 = sql2 & ",CustomField11"
                            sql3 = sql3 & ",@CustomField11"
                        End If

                        If a.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", a.CustomField12)
                            sql2 = sql2 & ",CustomField12"
                            sql3 = sql3 & ",@CustomField12"
                        End If

                        If a.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", a.CustomField13)
                            sql2 = sql2 & ",CustomField13"
                            sql3 = sql3 & ",@CustomField13"
                        End If

                        If a.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", a.CustomField14)
                            sql2 = sql2 & ",CustomField14"
                            sql3 = sql3 & ",@CustomField14"
                        End If

                        If a.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", a.CustomField15)
                            sql2 = sql2 & ",CustomField15"
                            sql3 = sql3 & ",@CustomField15"
                        End If

                        If a.UserData <> "" Then
                            ' UserData is the last column of the insert. LSData has no part in
                            ' this branch, so the last placeholder is @UserData when UserData is
                            ' present, and otherwise the last field that was present.
                            .Parameters.AddWithValue("@UserData", a.UserData)
                            sql2 = sql2 & ",UserData"
                            sql3 = sql3 & ",@UserData"
                        End If

                        ' Example: with TxnID, TimeCreated and Memo present, the text becomes
                        ' "INSERT INTO purchaseorder ( TxnID,TimeCreated,[Memo] ) VALUES (
                        ' @TxnID,@TimeCreated,@FooMemo )", and the three values were added in that
                        ' order. Column and placeholder counts always match because each field
                        ' appends to both lists.
                        tSQL = tSQL & sql2.TrimStart(","c) & " ) VALUES ( " & sql3.TrimStart(","c) & " )"

                        ' The insert runs on the same oConnAccess connection as the lookup and
                        ' every other statement in this method.
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = tSQL
                    End With
                    ' A failing INSERT, such as one breaking a constraint on the table, throws
                    ' here. The order then counts toward gRecordSent, which was raised earlier,
                    ' but toward neither gRowsAdded nor gRowsUpdated.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()

                    ' Counted only when the insert did not throw.
                    gRowsAdded += 1

                End If
            Catch ex As Exception
                ' commandAccess outlives each order, so here it holds the command last assigned.
                ' That is the lookup command if ExecuteScalar failed, or the half-built command if
                ' a conversion failed. The Nothing check covers a failure before any command has
                ' been assigned.
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                ' The log line carries the order's TxnID and whatever SQL text had been built when
                ' the failure came. The exception is not rethrown, so the loop continues with the
                ' next order.
                glog.LogEntry(gError, "Error Populating Access db. TxnID:" & a.TxnID & ". " & tSQL & " " & ex.Message, gMyName, False)
                ' The failure goes out twice: to glog with the TxnID and the SQL text, and through
                ' NewError with the message only. When a.TxnID is Nothing, the & operator joins it
                ' as empty text, so building the log line does not itself throw.
                NewError(TableNameQB, "Populating Access", ex.Message, "", Nothing)
            End Try

        Next

        ' The sub-table passes start only after every main row has been tried. They cover every
        ' order in the list, including orders whose main-row write failed above. Each pass walks
        ' the whole list again, in this order: linked transactions, then lines, then line groups.
        If gSupportSubTablesPopulate Then
            'SubTables 
            For Each a As PurchaseOrder In _purchaseOrderList

                ' An order with an empty linked-transaction list only has the rows already stored
                ' for it in linkedtxnret deleted, in the Else branch below.
                If a.linkedTxnList.Count > 0 Then

                    ' The Try wraps the whole order rather than each row. That is why one bad
                    ' linked transaction ends the rest of that order's list.
                    Try
                        ' Cancel is checked only for orders that have linked transactions. Exiting
                        ' here skips this order, the rest of this pass and both later passes.
                        ' Everything written so far, including all main rows, stays.
                        If gCancel Then
                            ' Orders with an empty list go to the Else branch and never reach this
                            ' check. A cancel requested while such orders are walked is seen only
                            ' at the next order that has linked transactions, in this pass or a
                            ' later one. The empty-list orders passed on the way still have their
                            ' stored rows deleted.
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' Existing rows for this order are deleted before the new ones are
                        ' inserted, so after a clean run the table holds exactly this list. The
                        ' delete and each insert run as separate statements. If an insert throws,
                        ' the rows inserted before it stay and the remaining ones for this order
                        ' are not written.
                        DeleteChildRecordFromDB("linkedtxnret", a.TxnID)

                        ' Raised once per order that has linked transactions, after its old rows
                        ' were deleted and before the first new one is written.
                        RaiseEvent StatusEvent("Sending to database: LinkedTxn")
                        ' Progress here is counted per order: recordCount starts again at 0 for
                        ' each order and out is that order's list size. An order with three linked
                        ' transactions raises RecordEvent(1, 3), (2, 3) and (3, 3). The main-table
                        ' pass reported against the overall total instead.
                        Dim recordCount As Int64 = 0
                        ' The list size is read once, before the loop, and serves as the second
                        ' argument of every RecordEvent for this order.
                        Dim out As Int64 = CType(a.linkedTxnList.Count, Int64)

                        ' A handler that adds to or removes from this list while it is being
                        ' walked makes the next step of the For Each throw. The Catch then ends
                        ' this order's linked-transaction inserts.
                        For Each sd As LinkedTxn In a.linkedTxnList
                            recordCount += 1
                            ' RecordEvent fires before the row is built, so a listener sees
                            ' position n even when row n then fails.
                            RaiseEvent RecordEvent(recordCount, out)

                            ' Reset for every row, so each statement starts from an empty column
                            ' list and the log shows only the failing row's SQL.
                            sql2 = ""
                            sql3 = ""
                            ' Each row gets its own INSERT text and its own round trip on
                            ' oConnAccess; nothing is batched.
                            tSQL = "INSERT INTO linkedtxnret ( "
                            ' A new command is made for each row. The one before it was disposed
                            ' right after its ExecuteNonQuery.
                            commandAccess = New OleDb.OleDbCommand
                            With commandAccess
                                .Parameters.Clear()
                                ' sd.TxnID comes from the linked-transaction item, not from the
                                ' order a. It is the first column and carries no leading comma, so
                                ' it has to stay first.
                                If sd.TxnID <> "" Then
                                    .Parameters.AddWithValue("@TxnID", sd.TxnID)
                                    sql2 = sql2 & "TxnID"
                                    sql3 = sql3 & "@TxnID"
                                End If
                                If sd.TxnType <> "" Then
                                    .Parameters.AddWithValue("@TxnType", sd.TxnType)
                                    sql2 = sql2 & ",TxnType"
                                    sql3 = sql3 & ",@TxnType"
                                End If
                                If sd.TxnDate <> "" Then
                                    ' A date the current culture cannot parse throws and ends this
                                    ' order's linked-transaction inserts.
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(sd.TxnDate))
                                    sql2 = sql2 & ",TxnDate"
                                    sql3 = sql3 & ",@TxnDate"
                                End If
                                If sd.RefNumber <> "" Then
                                    .Parameters.AddWithValue("@RefNumber", sd.RefNumber)
                                    sql2 = sql2 & ",RefNumber"
                                    sql3 = sql3 & ",@RefNumber"
                                End If
                                If sd.LinkType <> "" Then
                                    .Parameters.AddWithValue("@LinkType", sd.LinkType)
                                    sql2 = sql2 & ",LinkType"
                                    sql3 = sql3 & ",@LinkType"
                                End If
                                If sd.Amount <> "" Then
                                    ' Invariant-culture decimal parsing. A failure ends the
                                    ' inserts for this order.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(sd.Amount, Globalization.CultureInfo.InvariantCulture))
                                    sql2 = sql2 & ",Amount"
                                    sql3 = sql3 & ",@Amount"
                                End If
                                If sd.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY is copied from the item as it stands. This code
                                    ' neither sets it nor compares it with the order's TxnID.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", sd.PARENT_IDKEY)
                                    sql2 = sql2 & ",PARENT_IDKEY"
                                    sql3 = sql3 & ",@PARENT_IDKEY"
                                End If
                                ' A SeqNum of -1 means no sequence number, and the column is left
                                ' out. Any other value is passed in its string form.
                                If sd.SeqNum <> -1 Then
                                    ' SeqNum is tested as a number but bound as text through
                                    ' ToString, so AddWithValue infers a string parameter for it.
                                    ' Example: SeqNum 0 is written as "0"; only -1 leaves the
                                    ' column out.
                                    .Parameters.AddWithValue("@SeqNum", sd.SeqNum.ToString)
                                    sql2 = sql2 & ",SeqNum"
                                    sql3 = sql3 & ",@SeqNum"
                                End If
                                ' The column list and placeholder list close together, so their
                                ' counts match by construction.
                                tSQL = tSQL & sql2.TrimStart(","c) & " ) VALUES ( " & sql3.TrimStart(","c) & " )"

                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = tSQL
                            End With
                            ' Example: with three linked transactions and a failure on the second,
                            ' the first stays inserted and the third is never sent.
                            commandAccess.ExecuteNonQuery()
                            commandAccess.Dispose()

                        Next
                    Catch ex As Exception
                        ' Any failure in this order lands here, including one from
                        ' DeleteChildRecordFromDB or from a RecordEvent handler. If it came before
                        ' the current row reset tSQL, the log shows the previous statement, from
                        ' an earlier row or an earlier order, rather than the one that failed.
                        If commandAccess IsNot Nothing Then commandAccess.Dispose()
                        ' A failure drops the rest of this order's linked transactions. The pass
                        ' continues with the next order.
                        glog.LogEntry(gError, "Error Populating Access db. TxnID:" & a.TxnID & ". " & tSQL & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Access", ex.Message, "", Nothing)
                    End Try
                Else
                    ' This delete sits outside any Try in the pass, so an exception from it is not
                    ' caught here. It leaves AccessPopulate to its caller, and the remaining
                    ' orders and the later passes are not processed. No cancel check runs on this
                    ' path.
                    DeleteChildRecordFromDB("linkedtxnret", a.TxnID)
                End If

            Next

            'SubTables 
            For Each a As PurchaseOrder In _purchaseOrderList

                ' An empty line list skips the inserts; the Else branch below deletes any line
                ' rows already stored for this order.
                If a.purchaseOrderLineRetList.Count > 0 Then

                    Try
                        ' Same cancel rule as the linked-transaction pass. Leaving here also skips
                        ' the line-group pass.
                        If gCancel Then
                            ' Cancelling here keeps the main rows and every linked-transaction row
                            ' written in the previous pass, for all orders.
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' Line rows for this order are cleared before reinserting. An insert
                        ' failure part way through leaves only the lines inserted before it.
                        DeleteChildRecordFromDB("purchaseorderlineret", a.TxnID)

                        ' Raised once per order that has lines, after its old line rows were
                        ' deleted.
                        RaiseEvent StatusEvent("Sending to database: PurchaseOrderLineRet")
                        ' Per-order progress, for example RecordEvent(2, 5) for the second of five
                        ' lines.
                        Dim recordCount As Int64 = 0
                        Dim out As Int64 = CType(a.purchaseOrderLineRetList.Count, Int64)

                        ' Lines are inserted in the order the list holds them, each as its own
                        ' statement.
                        For Each da As PurchaseOrderLineRet In a.purchaseOrderLineRetList
                            recordCount += 1
                            RaiseEvent RecordEvent(recordCount, out)

                            sql2 = ""
                            sql3 = ""
                            tSQL = "INSERT INTO purchaseorderlineret ( "
                            commandAccess = New OleDb.OleDbCommand
                            With commandAccess
                                .Parameters.Clear()
                                ' TxnLineID is the first column and the only one without a leading
                                ' comma.
                                If da.TxnLineID <> "" Then
                                    ' When TxnLineID is empty, the first column present starts
                                    ' sql2 with a comma. TrimStart removes it, the same way as for
                                    ' TxnID in the other inserts.
                                    .Parameters.AddWithValue("@TxnLineID", da.TxnLineID)
                                    sql2 = sql2 & "TxnLineID"
                                    sql3 = sql3 & "@TxnLineID"
                                End If
                                If da.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", da.ItemRef_ListID)
                                    sql2 = sql2 & ",ItemRef_ListID"
                                    sql3 = sql3 & ",@ItemRef_ListID"
                                End If
                                If da.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", da.ItemRef_FullName)
                                    sql2 = sql2 & ",ItemRef_FullName"
                                    sql3 = sql3 & ",@ItemRef_FullName"
                                End If
                                If da.ManufacturerPartNumber <> "" Then
                                    .Parameters.AddWithValue("@ManufacturerPartNumber", da.ManufacturerPartNumber)
                                    sql2 = sql2 & ",ManufacturerPartNumber"
                                    sql3 = sql3 & ",@ManufacturerPartNumber"
                                End If
                                If da.Desc <> "" Then
                                    ' Desc is bracketed because DESC is an SQL keyword. The
                                    ' placeholder sits at the same position in sql3.
                                    .Parameters.AddWithValue("@FooDesc", da.Desc)
                                    sql2 = sql2 & ",[Desc]"
                                    sql3 = sql3 & ",@FooDesc"
                                End If
                                If da.Quantity <> "" Then
                                    ' Quantity, Rate, Amount and the other numeric fields parse
                                    ' with the invariant culture. A failure stops this order's
                                    ' remaining lines.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(da.Quantity, Globalization.CultureInfo.InvariantCulture))
                                    ' Example: Quantity "2.5" binds 2.5, while "2,5" binds 25,
                                    ' because the invariant culture reads the comma as a group
                                    ' separator, not a decimal point.
                                    sql2 = sql2 & ",Quantity"
                                    sql3 = sql3 & ",@Quantity"
                                End If
                                If da.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", da.UnitOfMeasure)
                                    sql2 = sql2 & ",UnitOfMeasure"
                                    sql3 = sql3 & ",@UnitOfMeasure"
                                End If
                                If da.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", da.OverrideUOMSetRef_ListID)
                                    sql2 = sql2 & ",OverrideUOMSetRef_ListID"
                                    sql3 = sql3 & ",@OverrideUOMSetRef_ListID"
                                End If
                                If da.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", da.OverrideUOMSetRef_FullName)
                                    sql2 = sql2 & ",OverrideUOMSetRef_FullName"
                                    sql3 = sql3 & ",@OverrideUOMSetRef_FullName"
                                End If
                                If da.Rate <> "" Then
                                    .Parameters.AddWithValue("@Rate", Convert.ToDecimal(da.Rate, Globalization.CultureInfo.InvariantCulture))
                                    sql2 = sql2 & ",Rate"
                                    sql3 = sql3 & ",@Rate"
                                End If
                                If da.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", da.ClassRef_ListID)
                                    sql2 = sql2 & ",ClassRef_ListID"
                                    sql3 = sql3 & ",@ClassRef_ListID"
                                End If
                                If da.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", da.ClassRef_FullName)
                                    sql2 = sql2 & ",ClassRef_FullName"
                                    sql3 = sql3 & ",@ClassRef_FullName"
                                End If
                                If da.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(da.Amount, Globalization.CultureInfo.InvariantCulture))
                                    sql2 = sql2 & ",Amount"
                                    sql3 = sql3 & ",@Amount"
                                End If
                                If da.CustomerRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_ListID", da.CustomerRef_ListID)
                                    sql2 = sql2 & ",CustomerRef_ListID"
                                    sql3 = sql3 & ",@CustomerRef_ListID"
                                End If
                                If da.CustomerRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_FullName", da.CustomerRef_FullName)
                                    sql2 = sql2 & ",CustomerRef_FullName"
                                    sql3 = sql3 & ",@CustomerRef_FullName"
                                End If
                                If da.ServiceDate <> "" Then
                                    ' A date that cannot be parsed throws and ends this order's
                                    ' line inserts.
                                    .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(da.ServiceDate))
                                    sql2 = sql2 & ",ServiceDate"
                                    sql3 = sql3 & ",@ServiceDate"
                                End If
                                If da.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", da.SalesTaxCodeRef_ListID)
                                    sql2 = sql2 & ",SalesTaxCodeRef_ListID"
                                    sql3 = sql3 & ",@SalesTaxCodeRef_ListID"
                                End If
                                If da.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", da.SalesTaxCodeRef_FullName)
                                    sql2 = sql2 & ",SalesTaxCodeRef_FullName"
                                    sql3 = sql3 & ",@SalesTaxCodeRef_FullName"
                                End If
                                If da.ReceivedQuantity <> "" Then
                                    .Parameters.AddWithValue("@ReceivedQuantity", Convert.ToDecimal(da.ReceivedQuantity, Globalization.CultureInfo.InvariantCulture))
                                    sql2 = sql2 & ",ReceivedQuantity"
                                    sql3 = sql3 & ",@ReceivedQuantity"
                                End If
                                If da.IsBilled <> "" Then
                                    ' Only "True" or "False" convert, in any letter case. Other
                                    ' text ends this order's line inserts.
                                    .Parameters.AddWithValue("@IsBilled", Convert.ToBoolean(da.IsBilled))
                                    sql2 = sql2 & ",IsBilled"
                                    sql3 = sql3 & ",@IsBilled"
                                End If
                                If da.Other1 <> "" Then
                                    .Parameters.AddWithValue("@Other1", da.Other1)
                                    sql2 = sql2 & ",Other1"
                                    sql3 = sql3 & ",@Other1"
                                End If
                                If da.Other2 <> "" Then
                                    .Parameters.AddWithValue("@Other2", da.Other2)
                                    sql2 = sql2 & ",Other2"
                                    sql3 = sql3 & ",@Other2"
                                End If
                                If da.IsManuallyClosed <> "" Then
                                    .Parameters.AddWithValue("@IsManuallyClosed", Convert.ToBoolean(da.IsManuallyClosed))
                                    sql2 = sql2 & ",IsManuallyClosed"
                                    sql3 = sql3 & ",@IsManuallyClosed"
                                End If
                                If da.UnbilledQuantity <> "" Then
                                    ' ReceivedQuantity and UnbilledQuantity are parsed
                                    ' independently, and no check here ties either of them to
                                    ' Quantity.
                                    .Parameters.AddWithValue("@UnbilledQuantity", Convert.ToDecimal(da.UnbilledQuantity, Globalization.CultureInfo.InvariantCulture))
                                    sql2 = sql2 & ",UnbilledQuantity"
                                    sql3 = sql3 & ",@UnbilledQuantity"
                                End If
                                If da.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", da.InvSiteLocRef_ListID)
                                    sql2 = sql2 & ",InvSiteLocRef_ListID"
                                    sql3 = sql3 & ",@InvSiteLocRef_ListID"
                                End If
                                If da.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", da.InvSiteLocRef_FullName)
                                    sql2 = sql2 & ",InvSiteLocRef_FullName"
                                    sql3 = sql3 & ",@InvSiteLocRef_FullName"
                                End If
                                If da.CustomField1 <> "" Then
                                    ' Line custom fields follow the same append pattern as the
                                    ' order's and go only to this line's row. purchaseorder is not
                                    ' touched in this pass.
                                    .Parameters.AddWithValue("@CustomField1", da.CustomField1)
                                    sql2 = sql2 & ",CustomField1"
                                    sql3 = sql3 & ",@CustomField1"
                                End If
                                If da.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", da.CustomField2)
                                    sql2 = sql2 & ",CustomField2"
                                    sql3 = sql3 & ",@CustomField2"
                                End If
                                If da.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", da.CustomField3)
                                    sql2 = sql2 & ",CustomField3"
                                    sql3 = sql3 & ",@CustomField3"
                                End If
                                If da.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", da.CustomField4)
                                    sql2 = sql2 & ",CustomField4"
                                    sql3 = sql3 & ",@CustomField4"
                                End If
                                If da.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", da.CustomField5)
                                    sql2 = sql2 & ",CustomField5"
                                    sql3 = sql3 & ",@CustomField5"
                                End If
                                If da.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", da.CustomField6)
                                    sql2 = sql2 & ",CustomField6"
                                    sql3 = sql3 & ",@CustomField6"
                                End If
                                If da.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", da.CustomField7)
                                    sql2 = sql2 & ",CustomField7"
                                    sql3 = sql3 & ",@CustomField7"
                                End If
                                If da.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", da.CustomField8)
                                    sql2 = sql2 & ",CustomField8"
                                    sql3 = sql3 & ",@CustomField8"
                                End If
                                If da.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", da.CustomField9)
                                    sql2 = sql2 & ",CustomField9"
                                    sql3 = sql3 & ",@CustomField9"
                                End If
                                If da.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", da.CustomField10)
                                    sql2 = sql2 & ",CustomField10"
                                    sql3 = sql3 & ",@CustomField10"
                                End If
                                If da.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", da.CustomField11)
                                    sql2 = sql2 & ",CustomField11"
                                    sql3 = sql3 & ",@CustomField11"
                                End If
                                If da.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", da.CustomField12)
                                    sql2 = sql2 & ",CustomField12"
                                    sql3 = sql3 & ",@CustomField12"
                                End If
                                If da.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", da.CustomField13)
                                    sql2 = sql2 & ",CustomField13"
                                    sql3 = sql3 & ",@CustomField13"
                                End If
                                If da.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", da.CustomField14)
                                    sql2 = sql2 & ",CustomField14"
                                    sql3 = sql3 & ",@CustomField14"
                                End If
                                If da.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", da.CustomField15)
                                    sql2 = sql2 & ",CustomField15"
                                    sql3 = sql3 & ",@CustomField15"
                                End If
                                If da.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", da.PARENT_IDKEY)
                                    sql2 = sql2 & ",PARENT_IDKEY"
                                    sql3 = sql3 & ",@PARENT_IDKEY"
                                End If
                                If da.GroupPARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY and GroupPARENT_IDKEY are written as given when
                                    ' non-empty. A line whose GroupPARENT_IDKEY is empty gets no
                                    ' value for that column from this statement.
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", da.GroupPARENT_IDKEY)
                                    sql2 = sql2 & ",GroupPARENT_IDKEY"
                                    sql3 = sql3 & ",@GroupPARENT_IDKEY"
                                End If
                                ' -1 means no sequence number, and the column is left out.
                                ' Otherwise the value is passed as a string.
                                If da.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", da.SeqNum.ToString)
                                    sql2 = sql2 & ",SeqNum"
                                    sql3 = sql3 & ",@SeqNum"
                                End If
                                ' Column and placeholder lists close together, in the order the
                                ' parameters were added.
                                tSQL = tSQL & sql2.TrimStart(","c) & " ) VALUES ( " & sql3.TrimStart(","c) & " )"

                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = tSQL
                            End With
                            ' The For Each moves to the next line only after this call returns, so
                            ' lines are written strictly one after another.
                            commandAccess.ExecuteNonQuery()
                            commandAccess.Dispose()

                        Next
                    Catch ex As Exception
                        ' As in the linked-transaction pass, the logged SQL belongs to the failing
                        ' line only when the failure came after tSQL was reset for that line.
                        If commandAccess IsNot Nothing Then commandAccess.Dispose()
                        ' The remaining lines for this order are dropped, and the pass goes on to
                        ' the next order.
                        glog.LogEntry(gError, "Error Populating Access db. TxnID:" & a.TxnID & ". " & tSQL & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Access", ex.Message, "", Nothing)
                    End Try
                Else
                    ' This delete is also outside any Try. An exception from it leaves the method,
                    ' and the line-group pass does not run.
                    DeleteChildRecordFromDB("purchaseorderlineret", a.TxnID)
                End If

            Next

            'SubTables 
            For Each a As PurchaseOrder In _purchaseOrderList

                ' An empty group list only has the group rows already stored for this order
                ' deleted, in the Else branch below.
                If a.purchaseOrderLineGroupRetList.Count > 0 Then

                    Try
                        ' Last cancel point. Exiting here leaves the main rows, linked
                        ' transactions and lines already written.
                        If gCancel Then
                            ' Every CancelEvent raise in this method is followed at once by Exit
                            ' Sub. CancelEvent therefore fires at most once per call, whichever of
                            ' the four checks notices the cancel.
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' Group rows for this order are cleared, then reinserted one at a time. A
                        ' failure leaves the groups inserted before it.
                        DeleteChildRecordFromDB("purchaseorderlinegroupret", a.TxnID)

                        ' Raised once per order that has line groups, after its old group rows
                        ' were deleted.
                        RaiseEvent StatusEvent("Sending to database: PurchaseOrderLineGroupRet")
                        ' Per-order progress, counted against this order's group count.
                        Dim recordCount As Int64 = 0
                        Dim out As Int64 = CType(a.purchaseOrderLineGroupRetList.Count, Int64)

                        ' Groups are inserted in list order, one statement each, the same way as
                        ' lines.
                        For Each dd As PurchaseOrderLineGroupRet In a.purchaseOrderLineGroupRetList
                            recordCount += 1
                            RaiseEvent RecordEvent(recordCount, out)

                            sql2 = ""
                            sql3 = ""
                            ' Group rows carry their own Quantity and TotalAmount as given.
                            ' Nothing in this method derives them from the lines written in the
                            ' previous pass.
                            tSQL = "INSERT INTO purchaseorderlinegroupret ( "
                            commandAccess = New OleDb.OleDbCommand
                            With commandAccess
                                .Parameters.Clear()
                                ' TxnLineID is the first column and the only one without a leading
                                ' comma.
                                If dd.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", dd.TxnLineID)
                                    sql2 = sql2 & "TxnLineID"
                                    sql3 = sql3 & "@TxnLineID"
                                End If
                                If dd.ItemGroupRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", dd.ItemGroupRef_ListID)
                                    sql2 = sql2 & ",ItemGroupRef_ListID"
                                    sql3 = sql3 & ",@ItemGroupRef_ListID"
                                End If
                                If dd.ItemGroupRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", dd.ItemGroupRef_FullName)
                                    sql2 = sql2 & ",ItemGroupRef_FullName"
                                    sql3 = sql3 & ",@ItemGroupRef_FullName"
                                End If
                                ' Bracketed because DESC is an SQL keyword.
                                If dd.Desc <> "" Then
                                    .Parameters.AddWithValue("@FooDesc", dd.Desc)
                                    sql2 = sql2 & ",[Desc]"
                                    sql3 = sql3 & ",@FooDesc"
                                End If
                                If dd.Quantity <> "" Then
                                    ' Invariant-culture decimal parsing. A failure ends this
                                    ' order's group inserts.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(dd.Quantity, Globalization.CultureInfo.InvariantCulture))
                                    sql2 = sql2 & ",Quantity"
                                    sql3 = sql3 & ",@Quantity"
                                End If
                                If dd.IsPrintItemsInGroup <> "" Then
                                    ' Only "True" or "False" convert, in any letter case.
                                    .Parameters.AddWithValue("@IsPrintItemsInGroup", Convert.ToBoolean(dd.IsPrintItemsInGroup))
                                    sql2 = sql2 & ",IsPrintItemsInGroup"
                                    sql3 = sql3 & ",@IsPrintItemsInGroup"
                                End If
                                If dd.TotalAmount <> "" Then
                                    ' Example: "-12.00" binds -12.00, since the invariant parsing
                                    ' accepts a leading minus sign. "(12.00)" throws because
                                    ' parentheses are not accepted as a sign.
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(dd.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                                    sql2 = sql2 & ",TotalAmount"
                                    sql3 = sql3 & ",@TotalAmount"
                                End If
                                If dd.ServiceDate <> "" Then
                                    ' ServiceDate uses the current-culture parse, unlike the
                                    ' invariant numeric fields beside it. The same group row can
                                    ' therefore convert on one machine and fail on another whose
                                    ' date order differs from the text's.
                                    .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(dd.ServiceDate))
                                    sql2 = sql2 & ",ServiceDate"
                                    sql3 = sql3 & ",@ServiceDate"
                                End If
                                If dd.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", dd.CustomField1)
                                    sql2 = sql2 & ",CustomField1"
                                    sql3 = sql3 & ",@CustomField1"
                                End If
                                If dd.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", dd.CustomField2)
                                    sql2 = sql2 & ",CustomField2"
                                    sql3 = sql3 & ",@CustomField2"
                                End If
                                If dd.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", dd.CustomField3)
                                    sql2 = sql2 & ",CustomField3"
                                    sql3 = sql3 & ",@CustomField3"
                                End If
                                If dd.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", dd.CustomField4)
                                    sql2 = sql2 & ",CustomField4"
                                    sql3 = sql3 & ",@CustomField4"
                                End If
                                If dd.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", dd.CustomField5)
                                    sql2 = sql2 & ",CustomField5"
                                    sql3 = sql3 & ",@CustomField5"
                                End If
                                If dd.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", dd.CustomField6)
                                    sql2 = sql2 & ",CustomField6"
                                    sql3 = sql3 & ",@CustomField6"
                                End If
                                If dd.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", dd.CustomField7)
                                    sql2 = sql2 & ",CustomField7"
                                    sql3 = sql3 & ",@CustomField7"
                                End If
                                If dd.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", dd.CustomField8)
                                    sql2 = sql2 & ",CustomField8"
                                    sql3 = sql3 & ",@CustomField8"
                                End If
                                If dd.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", dd.CustomField9)
                                    sql2 = sql2 & ",CustomField9"
                                    sql3 = sql3 & ",@CustomField9"
                                End If
                                If dd.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", dd.CustomField10)
                                    sql2 = sql2 & ",CustomField10"
                                    sql3 = sql3 & ",@CustomField10"
                                End If
                                If dd.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", dd.CustomField11)
                                    sql2 = sql2 & ",CustomField11"
                                    sql3 = sql3 & ",@CustomField11"
                                End If
                                If dd.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", dd.CustomField12)
                                    sql2 = sql2 & ",CustomField12"
                                    sql3 = sql3 & ",@CustomField12"
                                End If
                                If dd.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", dd.CustomField13)
                                    sql2 = sql2 & ",CustomField13"
                                    sql3 = sql3 & ",@CustomField13"
                                End If
                                If dd.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", dd.CustomField14)
                                    sql2 = sql2 & ",CustomField14"
                                    sql3 = sql3 & ",@CustomField14"
                                End If
                                If dd.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", dd.CustomField15)
                                    sql2 = sql2 & ",CustomField15"
                                    sql3 = sql3 & ",@CustomField15"
                                End If
                                If dd.PARENT_IDKEY <> "" Then
                                    ' The group row's PARENT_IDKEY and GroupPARENT_IDKEY are bound
                                    ' as given. This code makes no link between them and the line
                                    ' rows of the same order.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", dd.PARENT_IDKEY)
                                    sql2 = sql2 & ",PARENT_IDKEY"
                                    sql3 = sql3 & ",@PARENT_IDKEY"
                                End If
                                If dd.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", dd.GroupPARENT_IDKEY)
                                    sql2 = sql2 & ",GroupPARENT_IDKEY"
                                    sql3 = sql3 & ",@GroupPARENT_IDKEY"
                                End If
                                ' -1 means no sequence number. Any other value is passed as its
                                ' string form.
                                If dd.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", dd.SeqNum.ToString)
                                    sql2 = sql2 & ",SeqNum"
                                    sql3 = sql3 & ",@SeqNum"
                                End If
                                ' Example: a group with TxnLineID, Quantity and SeqNum 3 gives
                                ' "INSERT INTO purchaseorderlinegroupret (
                                ' TxnLineID,Quantity,SeqNum ) VALUES (
                                ' @TxnLineID,@Quantity,@SeqNum )". It is bound to its three values
                                ' in that order, with SeqNum sent as "3".
                                tSQL = tSQL & sql2.TrimStart(","c) & " ) VALUES ( " & sql3.TrimStart(","c) & " )"

                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = tSQL
                            End With
                            ' The affected-row count that ExecuteNonQuery returns is not read,
                            ' here or for any other statement in this method.
                            commandAccess.ExecuteNonQuery()
                            commandAccess.Dispose()

                        Next
                    Catch ex As Exception
                        ' Here commandAccess holds this group's command. If the failure came
                        ' before the first group, it holds the command last used in an earlier
                        ' pass, which was already disposed after its statement ran.
                        If commandAccess IsNot Nothing Then commandAccess.Dispose()
                        ' The remaining groups for this order are dropped, and the pass continues
                        ' with the next order.
                        glog.LogEntry(gError, "Error Populating Access db. TxnID:" & a.TxnID & ". " & tSQL & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Access", ex.Message, "", Nothing)
                    End Try
                Else
                    ' As in the other two passes, this delete runs outside the Try. An exception
                    ' from it ends the method, and the remaining orders are not processed.
                    DeleteChildRecordFromDB("purchaseorderlinegroupret", a.TxnID)
                End If

            Next

        End If

    End Sub

End Class
