Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Imports Oracle.ManagedDataAccess.Types
Imports DBConnectionSetup = SDKDatabase.DBConnectionSetup
Imports ErrorClass = SDKDatabase.ErrorClass
Imports ErrorClassNameSpace = SDKDatabase.ErrorClassNameSpace
Imports SDKNameSpace = SDKDatabase.SDKNameSpace

Partial Public Class PurchaseOrders


#Region "Database Setup"

    ''' <summary>
    ''' Writes each purchase order to the purchaseorder table. A row whose TxnID is already stored
    ''' is updated; otherwise a new row is inserted. When sub tables are enabled, it then replaces
    ''' each order's linked transactions, lines and line groups. A failure on one record is logged
    ''' and reported, and processing moves on to the next record. Cancellation leaves the whole
    ''' method, including every sub table pass that has not run yet.
    ''' </summary>
    Private Sub MySQLServerPopulate(_purchaseOrderList As List(Of PurchaseOrder))
        ' These buffers are shared by the parent pass and all three sub table passes. Each pass
        ' resets them before it builds a statement, and the catch blocks log whatever sSQLIns
        ' holds at that moment.
        Dim sSQLCmd As String = ""
        ' sSQLIns is built by string concatenation. It starts with the statement verb and table
        ' name and ends with either a WHERE clause or a closed VALUES list. Each row or order
        ' starts it again from a fresh literal.
        Dim sSQLIns As String = ""
        ' sSQLField gathers the comma-joined column names for an INSERT. Only the INSERT paths use
        ' it. The UPDATE path writes name=@name pairs straight into sSQLIns instead.
        Dim sSQLField As String = ""
        ' sSQLValue gathers the @ placeholders for an INSERT, one for each name in sSQLField and
        ' in the same order. The two strings are always extended together.
        Dim sSQLValue As String = ""
        ' iCount is declared once for the whole method and starts at 0. It is assigned only inside
        ' the existence check, so its value decides the UPDATE or INSERT path.
        Dim iCount As Object = 0

        'Loop through our datatable, create SQL statement and save to DB.
        For Each purchaseOrderObject In _purchaseOrderList
            ' The Try covers one order at a time. An exception from parsing a field, from the
            ' existence query or from the write ends only the current order, and the For Each goes
            ' on with the next one.
            Try
                ' Cancellation is checked once per order, before any database call for it. An
                ' order whose statement has already started finishes before the flag is seen. Exit
                ' Sub here also skips all three sub table passes.
                If gCancel = True Then
                    ' CancelEvent is raised before the method returns, so a handler learns that
                    ' the run stopped. gRecordSent has not yet been raised for this order, so the
                    ' progress count stops at the last order that was attempted.
                    RaiseEvent CancelEvent()
                    ' Exit Sub is used rather than Exit For. Leaving only the loop would fall
                    ' through into the sub table passes below, which would then write child rows
                    ' after a cancel.
                    Exit Sub
                End If

                ' gRecordSent grows before the write, so the reported progress counts records
                ' attempted, including ones that later fail.
                gRecordSent = gRecordSent + 1
                ' Cleared so that an error during the existence check logs an empty statement, not
                ' the text left over from the previous record.
                sSQLIns = ""
                ' The status text is the same for every parent row. It names the table being sent,
                ' not the order.
                RaiseEvent StatusEvent("Sending to database: PurchaseOrder")
                ' RecordEvent is raised after the increment, so the first order of a fresh count
                ' reports 1, not 0. Example: with gRecordSent at 3 and gtotalRecord at 10, this
                ' order reports 4 of 10.
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The existence lookup runs only when user data fields are supported, no append mode
                ' is set or RefreshFromQB is writing. Its result in iCount decides below between the
                ' UPDATE path and the INSERT path.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    ' COUNT(*) always returns one row, even when nothing matches. ExecuteScalar
                    ' therefore gets a number here, and a TxnID with no stored row gives 0, which
                    ' leads to the INSERT branch.
                    sSQLCmd = "SELECT COUNT(*) FROM purchaseorder WHERE TxnID = @TxnID"

                    'See if this record already exist in the database.
                    commandMySQL = New MySqlCommand(sSQLCmd, oConnMySQL)
                    ' TxnID is passed as a parameter, so any quotes in it reach MySQL as data and
                    ' not as SQL text.
                    commandMySQL.Parameters.AddWithValue("@TxnID", purchaseOrderObject.TxnID)
                    ' COUNT(*) comes back from MySQL as a 64-bit integer boxed in iCount. Because
                    ' iCount is an Object, the "> 0" test below is resolved at run time.
                    iCount = commandMySQL.ExecuteScalar()
                    ' The lookup command is disposed as soon as its count is read. commandMySQL is
                    ' reassigned below to a new command for the write, so this one variable holds
                    ' the two commands in turn.
                    commandMySQL.Dispose()
                End If

                ' A count above zero means a row with this TxnID is already stored. Since the
                ' match is by count rather than by a key lookup, duplicate rows with one TxnID
                ' would all be changed by the UPDATE.
                If iCount > 0 Then
                    'Already exist in the db, do this instead.
                    sSQLIns = "UPDATE purchaseorder Set "
                    ' Only non-empty source fields are written. On this UPDATE path, a field left
                    ' empty keeps whatever the stored row already holds for that column.
                    commandMySQL = New MySqlCommand
                    ' Inside the With block, each field calls .Parameters.AddWithValue on the new
                    ' command. The connection and text are attached only after the statement is
                    ' complete.
                    With commandMySQL
                        ' A newly created command starts with no parameters, so Clear leaves it as
                        ' it is. Every parameter bound to the UPDATE comes from the field blocks
                        ' below.
                        .Parameters.Clear()

                        ' The SET list begins with TimeCreated and no leading comma; every later
                        ' field puts its own comma in front of itself. Example: with TimeCreated,
                        ' RefNumber and TxnID filled, the final text is "UPDATE purchaseorder Set
                        ' TimeCreated=@TimeCreated,RefNumber=@RefNumber,LSData=@LSData WHERE
                        ' TxnID=@TxnID".
                        If purchaseOrderObject.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture's date format.
                            ' Text it cannot read throws FormatException, which is caught below,
                            ' so the whole order is skipped and not just this field.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(purchaseOrderObject.TimeCreated))
                            ' TimeCreated is the only SET entry written without a leading comma.
                            ' When it is empty, the first filled field starts with a comma, and
                            ' the Replace after LSData removes it.
                            sSQLIns = sSQLIns & "TimeCreated=@TimeCreated"
                        End If
                        ' TimeModified and every field after it are tested for empty text first,
                        ' so an order with only a few fields filled changes only those columns.
                        If purchaseOrderObject.TimeModified <> "" Then
                            ' TimeModified uses the same culture-dependent parsing as TimeCreated.
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(purchaseOrderObject.TimeModified))
                            ' Example: TimeCreated empty and TimeModified filled gives "UPDATE
                            ' purchaseorder Set ,TimeModified=@TimeModified" at this point. The
                            ' stray comma after Set is removed later by the Replace.
                            sSQLIns = sSQLIns & ",TimeModified=@TimeModified"
                        End If
                        ' EditSequence is bound as text without parsing, so any value that is not
                        ' empty reaches the column exactly as given.
                        If purchaseOrderObject.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", purchaseOrderObject.EditSequence)
                            sSQLIns = sSQLIns & ",EditSequence=@EditSequence"
                        End If
                        ' TxnNumber is the only Int32 field in the parent row. Example: " 00042 "
                        ' parses to 42, since leading zeros and surrounding spaces are allowed,
                        ' while "42.0" raises FormatException.
                        If purchaseOrderObject.TxnNumber <> "" Then
                            ' Int32.Parse throws FormatException for text that is not a whole
                            ' number and OverflowException above 2,147,483,647. Either one ends
                            ' this record in the catch below.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(purchaseOrderObject.TxnNumber))
                            ' The parameter holds an Int32, so AddWithValue binds it as an integer
                            ' rather than as the original text.
                            sSQLIns = sSQLIns & ",TxnNumber=@TxnNumber"
                        End If
                        ' The vendor ListID and FullName are tested separately, so an update may
                        ' change one of them and keep the other as stored. The same holds for each
                        ' ListID and FullName pair below.
                        If purchaseOrderObject.VendorRef_ListID <> "" Then
                            .Parameters.AddWithValue("@VendorRef_ListID", purchaseOrderObject.VendorRef_ListID)
                            sSQLIns = sSQLIns & ",VendorRef_ListID=@VendorRef_ListID"
                        End If
                        ' VendorRef_FullName is bound as plain text and is written whether or not
                        ' VendorRef_ListID was filled.
                        If purchaseOrderObject.VendorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VendorRef_FullName", purchaseOrderObject.VendorRef_FullName)
                            sSQLIns = sSQLIns & ",VendorRef_FullName=@VendorRef_FullName"
                        End If
                        ' The ClassRef pair follows the same rule as the vendor pair: each column
                        ' is set only when its own text is filled.
                        If purchaseOrderObject.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", purchaseOrderObject.ClassRef_ListID)
                            sSQLIns = sSQLIns & ",ClassRef_ListID=@ClassRef_ListID"
                        End If
                        If purchaseOrderObject.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", purchaseOrderObject.ClassRef_FullName)
                            sSQLIns = sSQLIns & ",ClassRef_FullName=@ClassRef_FullName"
                        End If
                        ' The InvSiteRef pair is written column by column, so a site name can
                        ' change while the stored ListID is kept.
                        If purchaseOrderObject.InvSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_ListID", purchaseOrderObject.InvSiteRef_ListID)
                            sSQLIns = sSQLIns & ",InvSiteRef_ListID=@InvSiteRef_ListID"
                        End If
                        If purchaseOrderObject.InvSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_FullName", purchaseOrderObject.InvSiteRef_FullName)
                            sSQLIns = sSQLIns & ",InvSiteRef_FullName=@InvSiteRef_FullName"
                        End If
                        ' The InvSiteLocRef pair is tested on its own, separate from the
                        ' InvSiteRef pair above. Either pair may be written without the other.
                        If purchaseOrderObject.InvSiteLocRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", purchaseOrderObject.InvSiteLocRef_ListID)
                            sSQLIns = sSQLIns & ",InvSiteLocRef_ListID=@InvSiteLocRef_ListID"
                        End If
                        If purchaseOrderObject.InvSiteLocRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", purchaseOrderObject.InvSiteLocRef_FullName)
                            sSQLIns = sSQLIns & ",InvSiteLocRef_FullName=@InvSiteLocRef_FullName"
                        End If
                        ' The ShipToEntityRef pair is written only where filled. An empty value
                        ' keeps the stored text instead of clearing it.
                        If purchaseOrderObject.ShipToEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipToEntityRef_ListID", purchaseOrderObject.ShipToEntityRef_ListID)
                            sSQLIns = sSQLIns & ",ShipToEntityRef_ListID=@ShipToEntityRef_ListID"
                        End If
                        If purchaseOrderObject.ShipToEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipToEntityRef_FullName", purchaseOrderObject.ShipToEntityRef_FullName)
                            sSQLIns = sSQLIns & ",ShipToEntityRef_FullName=@ShipToEntityRef_FullName"
                        End If
                        ' The TemplateRef pair follows the same filled-only rule as the other
                        ' reference pairs.
                        If purchaseOrderObject.TemplateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", purchaseOrderObject.TemplateRef_ListID)
                            sSQLIns = sSQLIns & ",TemplateRef_ListID=@TemplateRef_ListID"
                        End If
                        If purchaseOrderObject.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", purchaseOrderObject.TemplateRef_FullName)
                            sSQLIns = sSQLIns & ",TemplateRef_FullName=@TemplateRef_FullName"
                        End If
                        If purchaseOrderObject.TxnDate <> "" Then
                            ' TxnDate, DueDate and ExpectedDate are all parsed with
                            ' Convert.ToDateTime; one unreadable date skips the whole order.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(purchaseOrderObject.TxnDate))
                            ' The column name and the parameter name match here. That is the
                            ' pattern each SET entry follows, and it is what lets parameters bind
                            ' by name.
                            sSQLIns = sSQLIns & ",TxnDate=@TxnDate"
                        End If
                        ' RefNumber is bound as text, so leading zeros and letters in it are kept
                        ' exactly and never read as a number.
                        If purchaseOrderObject.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", purchaseOrderObject.RefNumber)
                            sSQLIns = sSQLIns & ",RefNumber=@RefNumber"
                        End If
                        ' The vendor address is written one part at a time. Example: a filled City
                        ' with an empty Addr2 changes City and keeps whatever Addr2 already holds.
                        If purchaseOrderObject.VendorAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr1", purchaseOrderObject.VendorAddress_Addr1)
                            sSQLIns = sSQLIns & ",VendorAddress_Addr1=@VendorAddress_Addr1"
                        End If
                        If purchaseOrderObject.VendorAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr2", purchaseOrderObject.VendorAddress_Addr2)
                            sSQLIns = sSQLIns & ",VendorAddress_Addr2=@VendorAddress_Addr2"
                        End If
                        If purchaseOrderObject.VendorAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr3", purchaseOrderObject.VendorAddress_Addr3)
                            sSQLIns = sSQLIns & ",VendorAddress_Addr3=@VendorAddress_Addr3"
                        End If
                        If purchaseOrderObject.VendorAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr4", purchaseOrderObject.VendorAddress_Addr4)
                            sSQLIns = sSQLIns & ",VendorAddress_Addr4=@VendorAddress_Addr4"
                        End If
                        ' Addr1 through Addr5 are each tested on their own, so an address that
                        ' shrinks from three lines to two keeps the stored Addr3 on update.
                        If purchaseOrderObject.VendorAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr5", purchaseOrderObject.VendorAddress_Addr5)
                            sSQLIns = sSQLIns & ",VendorAddress_Addr5=@VendorAddress_Addr5"
                        End If
                        If purchaseOrderObject.VendorAddress_City <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_City", purchaseOrderObject.VendorAddress_City)
                            sSQLIns = sSQLIns & ",VendorAddress_City=@VendorAddress_City"
                        End If
                        If purchaseOrderObject.VendorAddress_State <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_State", purchaseOrderObject.VendorAddress_State)
                            sSQLIns = sSQLIns & ",VendorAddress_State=@VendorAddress_State"
                        End If
                        ' PostalCode is bound as text, so codes with letters, spaces or leading
                        ' zeros are stored unchanged.
                        If purchaseOrderObject.VendorAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_PostalCode", purchaseOrderObject.VendorAddress_PostalCode)
                            sSQLIns = sSQLIns & ",VendorAddress_PostalCode=@VendorAddress_PostalCode"
                        End If
                        If purchaseOrderObject.VendorAddress_Country <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Country", purchaseOrderObject.VendorAddress_Country)
                            sSQLIns = sSQLIns & ",VendorAddress_Country=@VendorAddress_Country"
                        End If
                        ' VendorAddress_Note is the last vendor address part. Like the others, it
                        ' is skipped when empty.
                        If purchaseOrderObject.VendorAddress_Note <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Note", purchaseOrderObject.VendorAddress_Note)
                            sSQLIns = sSQLIns & ",VendorAddress_Note=@VendorAddress_Note"
                        End If
                        ' The ship address parts follow the vendor address rule: each part is
                        ' written only when filled, and an empty part keeps its stored value.
                        If purchaseOrderObject.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", purchaseOrderObject.ShipAddress_Addr1)
                            sSQLIns = sSQLIns & ",ShipAddress_Addr1=@ShipAddress_Addr1"
                        End If
                        If purchaseOrderObject.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", purchaseOrderObject.ShipAddress_Addr2)
                            sSQLIns = sSQLIns & ",ShipAddress_Addr2=@ShipAddress_Addr2"
                        End If
                        If purchaseOrderObject.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", purchaseOrderObject.ShipAddress_Addr3)
                            sSQLIns = sSQLIns & ",ShipAddress_Addr3=@ShipAddress_Addr3"
                        End If
                        If purchaseOrderObject.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", purchaseOrderObject.ShipAddress_Addr4)
                            sSQLIns = sSQLIns & ",ShipAddress_Addr4=@ShipAddress_Addr4"
                        End If
                        If purchaseOrderObject.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", purchaseOrderObject.ShipAddress_Addr5)
                            sSQLIns = sSQLIns & ",ShipAddress_Addr5=@ShipAddress_Addr5"
                        End If
                        ' ShipAddress_City, State and PostalCode are separate SET entries.
                        ' Changing one does not touch the others.
                        If purchaseOrderObject.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", purchaseOrderObject.ShipAddress_City)
                            sSQLIns = sSQLIns & ",ShipAddress_City=@ShipAddress_City"
                        End If
                        If purchaseOrderObject.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", purchaseOrderObject.ShipAddress_State)
                            sSQLIns = sSQLIns & ",ShipAddress_State=@ShipAddress_State"
                        End If
                        If purchaseOrderObject.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", purchaseOrderObject.ShipAddress_PostalCode)
                            sSQLIns = sSQLIns & ",ShipAddress_PostalCode=@ShipAddress_PostalCode"
                        End If
                        If purchaseOrderObject.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", purchaseOrderObject.ShipAddress_Country)
                            sSQLIns = sSQLIns & ",ShipAddress_Country=@ShipAddress_Country"
                        End If
                        ' ShipAddress_Note ends the ship address group. After it come the terms,
                        ' dates and shipping fields.
                        If purchaseOrderObject.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", purchaseOrderObject.ShipAddress_Note)
                            sSQLIns = sSQLIns & ",ShipAddress_Note=@ShipAddress_Note"
                        End If
                        ' The TermsRef pair is written only where filled, with the same
                        ' independent handling as the other reference pairs.
                        If purchaseOrderObject.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", purchaseOrderObject.TermsRef_ListID)
                            sSQLIns = sSQLIns & ",TermsRef_ListID=@TermsRef_ListID"
                        End If
                        If purchaseOrderObject.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", purchaseOrderObject.TermsRef_FullName)
                            sSQLIns = sSQLIns & ",TermsRef_FullName=@TermsRef_FullName"
                        End If
                        If purchaseOrderObject.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(purchaseOrderObject.DueDate))
                            sSQLIns = sSQLIns & ",DueDate=@DueDate"
                        End If
                        ' ExpectedDate is the last parent date field. It goes through the same
                        ' Convert.ToDateTime call as TxnDate and DueDate.
                        If purchaseOrderObject.ExpectedDate <> "" Then
                            .Parameters.AddWithValue("@ExpectedDate", Convert.ToDateTime(purchaseOrderObject.ExpectedDate))
                            sSQLIns = sSQLIns & ",ExpectedDate=@ExpectedDate"
                        End If
                        ' The ShipMethodRef pair follows the filled-only rule, one column at a
                        ' time.
                        If purchaseOrderObject.ShipMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", purchaseOrderObject.ShipMethodRef_ListID)
                            sSQLIns = sSQLIns & ",ShipMethodRef_ListID=@ShipMethodRef_ListID"
                        End If
                        If purchaseOrderObject.ShipMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", purchaseOrderObject.ShipMethodRef_FullName)
                            sSQLIns = sSQLIns & ",ShipMethodRef_FullName=@ShipMethodRef_FullName"
                        End If
                        ' FOB is bound as plain text and is not parsed.
                        If purchaseOrderObject.FOB <> "" Then
                            .Parameters.AddWithValue("@FOB", purchaseOrderObject.FOB)
                            sSQLIns = sSQLIns & ",FOB=@FOB"
                        End If
                        If purchaseOrderObject.TotalAmount <> "" Then
                            ' Convert.ToDecimal follows the invariant culture's decimal separator,
                            ' so "1500.50" reads the same on every machine. Text it cannot parse
                            ' skips the record.
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(purchaseOrderObject.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                            ' AddWithValue receives a Decimal here, so the parameter is bound as a
                            ' decimal value and not as the source text.
                            sSQLIns = sSQLIns & ",TotalAmount=@TotalAmount"
                        End If
                        ' The CurrencyRef pair is tested separately, so the currency name and its
                        ' ListID can be updated on their own.
                        If purchaseOrderObject.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", purchaseOrderObject.CurrencyRef_ListID)
                            sSQLIns = sSQLIns & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If
                        If purchaseOrderObject.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", purchaseOrderObject.CurrencyRef_FullName)
                            sSQLIns = sSQLIns & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If
                        If purchaseOrderObject.ExchangeRate <> "" Then
                            ' ExchangeRate and TotalAmountInHomeCurrency follow the same decimal
                            ' parsing as TotalAmount, so one bad number skips the record.
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(purchaseOrderObject.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            ' ExchangeRate sits between the currency reference and the home
                            ' currency total in the SET list. The order in the text does not
                            ' affect binding, since every entry uses a named parameter.
                            sSQLIns = sSQLIns & ",ExchangeRate=@ExchangeRate"
                        End If
                        If purchaseOrderObject.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(purchaseOrderObject.TotalAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            sSQLIns = sSQLIns & ",TotalAmountInHomeCurrency=@TotalAmountInHomeCurrency"
                        End If
                        ' Memo is bound as text, so quotes and commas in it reach the column as
                        ' data and do not change the statement.
                        If purchaseOrderObject.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", purchaseOrderObject.Memo)
                            sSQLIns = sSQLIns & ",Memo=@Memo"
                        End If
                        ' VendorMsg is bound as plain text, like Memo.
                        If purchaseOrderObject.VendorMsg <> "" Then
                            .Parameters.AddWithValue("@VendorMsg", purchaseOrderObject.VendorMsg)
                            sSQLIns = sSQLIns & ",VendorMsg=@VendorMsg"
                        End If
                        If purchaseOrderObject.IsToBePrinted <> "" Then
                            ' Convert.ToBoolean accepts only "True" or "False", in any letter case
                            ' and with surrounding white space. Values such as "1", "0" or "Y"
                            ' throw FormatException, and the record is skipped.
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(purchaseOrderObject.IsToBePrinted))
                            sSQLIns = sSQLIns & ",IsToBePrinted=@IsToBePrinted"
                        End If
                        ' IsToBeEmailed accepts the same text as IsToBePrinted. Example: " FALSE "
                        ' and "true" both parse, while "yes" ends this order in the catch.
                        If purchaseOrderObject.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(purchaseOrderObject.IsToBeEmailed))
                            sSQLIns = sSQLIns & ",IsToBeEmailed=@IsToBeEmailed"
                        End If
                        ' IsTaxIncluded is converted the same way. AddWithValue then receives a
                        ' Boolean, so the driver binds it as a Boolean value.
                        If purchaseOrderObject.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(purchaseOrderObject.IsTaxIncluded))
                            sSQLIns = sSQLIns & ",IsTaxIncluded=@IsTaxIncluded"
                        End If
                        ' The SalesTaxCodeRef pair is written only where filled, each column on
                        ' its own.
                        If purchaseOrderObject.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", purchaseOrderObject.SalesTaxCodeRef_ListID)
                            sSQLIns = sSQLIns & ",SalesTaxCodeRef_ListID=@SalesTaxCodeRef_ListID"
                        End If
                        If purchaseOrderObject.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", purchaseOrderObject.SalesTaxCodeRef_FullName)
                            sSQLIns = sSQLIns & ",SalesTaxCodeRef_FullName=@SalesTaxCodeRef_FullName"
                        End If
                        ' Other1 and Other2 are bound as plain text without any conversion.
                        If purchaseOrderObject.Other1 <> "" Then
                            .Parameters.AddWithValue("@Other1", purchaseOrderObject.Other1)
                            sSQLIns = sSQLIns & ",Other1=@Other1"
                        End If
                        If purchaseOrderObject.Other2 <> "" Then
                            .Parameters.AddWithValue("@Other2", purchaseOrderObject.Other2)
                            sSQLIns = sSQLIns & ",Other2=@Other2"
                        End If
                        If purchaseOrderObject.IsManuallyClosed <> "" Then
                            ' IsManuallyClosed and IsFullyReceived follow the same "True"/"False"
                            ' rule as the other flags.
                            .Parameters.AddWithValue("@IsManuallyClosed", Convert.ToBoolean(purchaseOrderObject.IsManuallyClosed))
                            sSQLIns = sSQLIns & ",IsManuallyClosed=@IsManuallyClosed"
                        End If
                        If purchaseOrderObject.IsFullyReceived <> "" Then
                            .Parameters.AddWithValue("@IsFullyReceived", Convert.ToBoolean(purchaseOrderObject.IsFullyReceived))
                            sSQLIns = sSQLIns & ",IsFullyReceived=@IsFullyReceived"
                        End If
                        ' ExternalGUID is bound as text rather than parsed into a Guid, so any
                        ' value format reaches the column as given.
                        If purchaseOrderObject.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", purchaseOrderObject.ExternalGUID)
                            sSQLIns = sSQLIns & ",ExternalGUID=@ExternalGUID"
                        End If
                        ' The fifteen custom fields are each tested on their own and appended in
                        ' number order. On update, an empty custom field keeps its stored value.
                        If purchaseOrderObject.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", purchaseOrderObject.CustomField1)
                            sSQLIns = sSQLIns & ",CustomField1=@CustomField1"
                        End If
                        If purchaseOrderObject.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", purchaseOrderObject.CustomField2)
                            sSQLIns = sSQLIns & ",CustomField2=@CustomField2"
                        End If
                        If purchaseOrderObject.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", purchaseOrderObject.CustomField3)
                            sSQLIns = sSQLIns & ",CustomField3=@CustomField3"
                        End If
                        If purchaseOrderObject.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", purchaseOrderObject.CustomField4)
                            sSQLIns = sSQLIns & ",CustomField4=@CustomField4"
                        End If
                        If purchaseOrderObject.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", purchaseOrderObject.CustomField5)
                            sSQLIns = sSQLIns & ",CustomField5=@CustomField5"
                        End If
                        ' CustomField6 through CustomField15 repeat the same block. A new custom
                        ' field needs its own block here and a matching one on the insert path.
                        If purchaseOrderObject.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", purchaseOrderObject.CustomField6)
                            sSQLIns = sSQLIns & ",CustomField6=@CustomField6"
                        End If
                        If purchaseOrderObject.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", purchaseOrderObject.CustomField7)
                            sSQLIns = sSQLIns & ",CustomField7=@CustomField7"
                        End If
                        If purchaseOrderObject.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", purchaseOrderObject.CustomField8)
                            sSQLIns = sSQLIns & ",CustomField8=@CustomField8"
                        End If
                        If purchaseOrderObject.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", purchaseOrderObject.CustomField9)
                            sSQLIns = sSQLIns & ",CustomField9=@CustomField9"
                        End If
                        If purchaseOrderObject.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", purchaseOrderObject.CustomField10)
                            sSQLIns = sSQLIns & ",CustomField10=@CustomField10"
                        End If
                        If purchaseOrderObject.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", purchaseOrderObject.CustomField11)
                            sSQLIns = sSQLIns & ",CustomField11=@CustomField11"
                        End If
                        If purchaseOrderObject.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", purchaseOrderObject.CustomField12)
                            sSQLIns = sSQLIns & ",CustomField12=@CustomField12"
                        End If
                        If purchaseOrderObject.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", purchaseOrderObject.CustomField13)
                            sSQLIns = sSQLIns & ",CustomField13=@CustomField13"
                        End If
                        If purchaseOrderObject.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", purchaseOrderObject.CustomField14)
                            sSQLIns = sSQLIns & ",CustomField14=@CustomField14"
                        End If
                        If purchaseOrderObject.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", purchaseOrderObject.CustomField15)
                            ' CustomField15 is the last optional SET entry before the fixed LSData
                            ' entry.
                            sSQLIns = sSQLIns & ",CustomField15=@CustomField15"
                        End If
                        ' LSData is written on every update, always as an empty string, so
                        ' whatever that column held before is overwritten. The INSERT path never
                        ' names LSData, so new rows get the column default.
                        .Parameters.AddWithValue("@LSData", "")
                        ' LSData is added after every optional field, so the SET list is never
                        ' empty. Example: with no field filled, the text here is "UPDATE
                        ' purchaseorder Set ,LSData=@LSData", which stays valid once the Replace
                        ' has run.
                        sSQLIns = sSQLIns & ",LSData=@LSData"
                        ' The Replace matches only when the first entry after Set began with a
                        ' comma, which is the case when TimeCreated was empty. Example: "UPDATE
                        ' purchaseorder Set ,LSData=@LSData" becomes "UPDATE purchaseorder Set
                        ' LSData=@LSData". When TimeCreated is filled, the text is left unchanged.
                        sSQLIns = sSQLIns.Replace("UPDATE purchaseorder Set ,", "UPDATE purchaseorder Set ")

                        'With an UPDATE, this needs to be last
                        If purchaseOrderObject.UserData <> "" Then
                            ' UserData is written only when non-empty, so on update an empty value
                            ' keeps the stored one.
                            .Parameters.AddWithValue("@UserData", purchaseOrderObject.UserData)
                            ' UserData is appended after the Replace. Its leading comma is still
                            ' correct, because LSData is always ahead of it in the list.
                            sSQLIns = sSQLIns & ",UserData=@UserData"
                        End If
                        ' The WHERE clause is appended after every SET field, UserData included,
                        ' because nothing may follow it in the statement. It matches on the same
                        ' TxnID that the existence check counted.
                        .Parameters.AddWithValue("@TxnID", If(purchaseOrderObject.TxnID, ""))
                        ' The leading space keeps WHERE apart from the last SET entry. Example:
                        ' "...,UserData=@UserData WHERE TxnID=@TxnID".
                        sSQLIns = sSQLIns & " WHERE TxnID=@TxnID"

                        ' The connection and text are set only after all parameters are added.
                        ' Parameters match the @ names in the text by name, so the order of the
                        ' AddWithValue calls does not matter.
                        .Connection = oConnMySQL
                        ' CommandType.Text tells the driver that CommandText is a SQL statement
                        ' and not the name of a stored procedure.
                        .CommandType = CommandType.Text
                        ' The finished statement is also kept in sSQLIns. If ExecuteNonQuery
                        ' fails, this is the text the catch writes to the log.
                        .CommandText = sSQLIns
                    End With

                    'Update to database if duplicate record is found.
                    commandMySQL.ExecuteNonQuery()
                    ' The command is disposed once the update has run, and a new one is made for
                    ' the next record.
                    commandMySQL.Dispose()
                    ' gRowsUpdated grows only when ExecuteNonQuery returns without an exception; a
                    ' failed update goes straight to the catch.
                    GlobalVariable.gRowsUpdated += 1
                Else
                    'Does not exist, insert.
                    sSQLField = ""
                    ' Both lists are cleared for each insert. Without this, column names from an
                    ' earlier order's insert would carry into this one.
                    sSQLValue = ""

                    ' The column list opens with "( " here and is closed later by " ) VALUES ( ".
                    ' The final text therefore has a space inside each parenthesis.
                    sSQLIns = "INSERT INTO purchaseorder ( "

                    ' A new command is built for the insert. The lookup command has already been
                    ' disposed, so the two never share parameters.
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        ' The parameter list starts empty on the new command. Every placeholder
                        ' bound to the insert comes from the field blocks below.
                        .Parameters.Clear()
                        ' TxnID opens both lists with no comma; each later field adds ",Name" to
                        ' the column list and ",@Name" to the value list. Example: with TxnID,
                        ' TxnDate and Memo filled, the text is "INSERT INTO purchaseorder (
                        ' TxnID,TxnDate,Memo ) VALUES ( @TxnID,@TxnDate,@Memo )". Columns left out
                        ' take the table's default.
                        If purchaseOrderObject.TxnID <> "" Then
                            ' TxnID is the first column and the only one added without a comma.
                            ' When TxnID is empty, the first filled field starts with a comma, and
                            ' TrimStart removes it when the text is assembled.
                            .Parameters.AddWithValue("@TxnID", purchaseOrderObject.TxnID)
                            ' On the insert path TxnID is an ordinary optional column. An empty
                            ' TxnID leaves that column to the table default.
                            sSQLField = sSQLField & "TxnID"
                            sSQLValue = sSQLValue & "@TxnID"
                        End If
                        If purchaseOrderObject.TimeCreated <> "" Then
                            ' Every date in the insert path uses the same culture-dependent
                            ' parsing as the update path, so both paths accept the same text.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(purchaseOrderObject.TimeCreated))
                            ' The column name and the placeholder are added together. Keeping
                            ' these two lines side by side is what keeps the lists paired.
                            sSQLField = sSQLField & ",TimeCreated"
                            sSQLValue = sSQLValue & ",@TimeCreated"
                        End If
                        If purchaseOrderObject.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(purchaseOrderObject.TimeModified))
                            sSQLField = sSQLField & ",TimeModified"
                            sSQLValue = sSQLValue & ",@TimeModified"
                        End If
                        ' EditSequence is inserted as text, the same as on the update path.
                        If purchaseOrderObject.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", purchaseOrderObject.EditSequence)
                            sSQLField = sSQLField & ",EditSequence"
                            sSQLValue = sSQLValue & ",@EditSequence"
                        End If
                        If purchaseOrderObject.TxnNumber <> "" Then
                            ' TxnNumber must be a whole number within the Int32 range, the same as
                            ' on the update path.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(purchaseOrderObject.TxnNumber))
                            ' The Int32 value bound above goes into the TxnNumber column, paired
                            ' with @TxnNumber in the value list.
                            sSQLField = sSQLField & ",TxnNumber"
                            sSQLValue = sSQLValue & ",@TxnNumber"
                        End If
                        ' The vendor reference pair is tested separately on insert as well. An
                        ' empty ListID leaves that column to its default even when FullName is
                        ' filled.
                        If purchaseOrderObject.VendorRef_ListID <> "" Then
                            .Parameters.AddWithValue("@VendorRef_ListID", purchaseOrderObject.VendorRef_ListID)
                            sSQLField = sSQLField & ",VendorRef_ListID"
                            sSQLValue = sSQLValue & ",@VendorRef_ListID"
                        End If
                        If purchaseOrderObject.VendorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VendorRef_FullName", purchaseOrderObject.VendorRef_FullName)
                            sSQLField = sSQLField & ",VendorRef_FullName"
                            sSQLValue = sSQLValue & ",@VendorRef_FullName"
                        End If
                        ' The ClassRef, InvSiteRef and InvSiteLocRef pairs below follow the same
                        ' per-column rule as the vendor pair.
                        If purchaseOrderObject.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", purchaseOrderObject.ClassRef_ListID)
                            sSQLField = sSQLField & ",ClassRef_ListID"
                            sSQLValue = sSQLValue & ",@ClassRef_ListID"
                        End If
                        If purchaseOrderObject.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", purchaseOrderObject.ClassRef_FullName)
                            sSQLField = sSQLField & ",ClassRef_FullName"
                            sSQLValue = sSQLValue & ",@ClassRef_FullName"
                        End If
                        If purchaseOrderObject.InvSiteRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_ListID", purchaseOrderObject.InvSiteRef_ListID)
                            sSQLField = sSQLField & ",InvSiteRef_ListID"
                            sSQLValue = sSQLValue & ",@InvSiteRef_ListID"
                        End If
                        If purchaseOrderObject.InvSiteRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteRef_FullName", purchaseOrderObject.InvSiteRef_FullName)
                            sSQLField = sSQLField & ",InvSiteRef_FullName"
                            sSQLValue = sSQLValue & ",@InvSiteRef_FullName"
                        End If
                        If purchaseOrderObject.InvSiteLocRef_ListID <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_ListID", purchaseOrderObject.InvSiteLocRef_ListID)
                            sSQLField = sSQLField & ",InvSiteLocRef_ListID"
                            sSQLValue = sSQLValue & ",@InvSiteLocRef_ListID"
                        End If
                        If purchaseOrderObject.InvSiteLocRef_FullName <> "" Then
                            .Parameters.AddWithValue("@InvSiteLocRef_FullName", purchaseOrderObject.InvSiteLocRef_FullName)
                            sSQLField = sSQLField & ",InvSiteLocRef_FullName"
                            sSQLValue = sSQLValue & ",@InvSiteLocRef_FullName"
                        End If
                        ' The ShipToEntityRef pair adds a column only when its own text is filled.
                        If purchaseOrderObject.ShipToEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipToEntityRef_ListID", purchaseOrderObject.ShipToEntityRef_ListID)
                            sSQLField = sSQLField & ",ShipToEntityRef_ListID"
                            sSQLValue = sSQLValue & ",@ShipToEntityRef_ListID"
                        End If
                        If purchaseOrderObject.ShipToEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipToEntityRef_FullName", purchaseOrderObject.ShipToEntityRef_FullName)
                            sSQLField = sSQLField & ",ShipToEntityRef_FullName"
                            sSQLValue = sSQLValue & ",@ShipToEntityRef_FullName"
                        End If
                        ' The TemplateRef pair follows the same filled-only rule on insert.
                        If purchaseOrderObject.TemplateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", purchaseOrderObject.TemplateRef_ListID)
                            sSQLField = sSQLField & ",TemplateRef_ListID"
                            sSQLValue = sSQLValue & ",@TemplateRef_ListID"
                        End If
                        If purchaseOrderObject.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", purchaseOrderObject.TemplateRef_FullName)
                            sSQLField = sSQLField & ",TemplateRef_FullName"
                            sSQLValue = sSQLValue & ",@TemplateRef_FullName"
                        End If
                        ' TxnDate is added to the column list only after a successful
                        ' Convert.ToDateTime. A failed parse throws before either list changes.
                        If purchaseOrderObject.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(purchaseOrderObject.TxnDate))
                            sSQLField = sSQLField & ",TxnDate"
                            sSQLValue = sSQLValue & ",@TxnDate"
                        End If
                        ' RefNumber is inserted as text, so its exact characters are kept.
                        If purchaseOrderObject.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", purchaseOrderObject.RefNumber)
                            sSQLField = sSQLField & ",RefNumber"
                            sSQLValue = sSQLValue & ",@RefNumber"
                        End If
                        ' Empty address parts are left out of the insert, so those columns take
                        ' the table default instead of an empty string.
                        If purchaseOrderObject.VendorAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr1", purchaseOrderObject.VendorAddress_Addr1)
                            sSQLField = sSQLField & ",VendorAddress_Addr1"
                            sSQLValue = sSQLValue & ",@VendorAddress_Addr1"
                        End If
                        If purchaseOrderObject.VendorAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr2", purchaseOrderObject.VendorAddress_Addr2)
                            sSQLField = sSQLField & ",VendorAddress_Addr2"
                            sSQLValue = sSQLValue & ",@VendorAddress_Addr2"
                        End If
                        If purchaseOrderObject.VendorAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr3", purchaseOrderObject.VendorAddress_Addr3)
                            sSQLField = sSQLField & ",VendorAddress_Addr3"
                            sSQLValue = sSQLValue & ",@VendorAddress_Addr3"
                        End If
                        If purchaseOrderObject.VendorAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr4", purchaseOrderObject.VendorAddress_Addr4)
                            sSQLField = sSQLField & ",VendorAddress_Addr4"
                            sSQLValue = sSQLValue & ",@VendorAddress_Addr4"
                        End If
                        If purchaseOrderObject.VendorAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr5", purchaseOrderObject.VendorAddress_Addr5)
                            sSQLField = sSQLField & ",VendorAddress_Addr5"
                            sSQLValue = sSQLValue & ",@VendorAddress_Addr5"
                        End If
                        ' City, State, PostalCode and Country are added one by one, each only when
                        ' filled.
                        If purchaseOrderObject.VendorAddress_City <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_City", purchaseOrderObject.VendorAddress_City)
                            sSQLField = sSQLField & ",VendorAddress_City"
                            sSQLValue = sSQLValue & ",@VendorAddress_City"
                        End If
                        If purchaseOrderObject.VendorAddress_State <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_State", purchaseOrderObject.VendorAddress_State)
                            sSQLField = sSQLField & ",VendorAddress_State"
                            sSQLValue = sSQLValue & ",@VendorAddress_State"
                        End If
                        If purchaseOrderObject.VendorAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_PostalCode", purchaseOrderObject.VendorAddress_PostalCode)
                            sSQLField = sSQLField & ",VendorAddress_PostalCode"
                            sSQLValue = sSQLValue & ",@VendorAddress_PostalCode"
                        End If
                        If purchaseOrderObject.VendorAddress_Country <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Country", purchaseOrderObject.VendorAddress_Country)
                            sSQLField = sSQLField & ",VendorAddress_Country"
                            sSQLValue = sSQLValue & ",@VendorAddress_Country"
                        End If
                        If purchaseOrderObject.VendorAddress_Note <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Note", purchaseOrderObject.VendorAddress_Note)
                            sSQLField = sSQLField & ",VendorAddress_Note"
                            sSQLValue = sSQLValue & ",@VendorAddress_Note"
                        End If
                        ' The ship address parts follow the vendor address rule on insert.
                        If purchaseOrderObject.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", purchaseOrderObject.ShipAddress_Addr1)
                            sSQLField = sSQLField & ",ShipAddress_Addr1"
                            sSQLValue = sSQLValue & ",@ShipAddress_Addr1"
                        End If
                        If purchaseOrderObject.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", purchaseOrderObject.ShipAddress_Addr2)
                            sSQLField = sSQLField & ",ShipAddress_Addr2"
                            sSQLValue = sSQLValue & ",@ShipAddress_Addr2"
                        End If
                        If purchaseOrderObject.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", purchaseOrderObject.ShipAddress_Addr3)
                            sSQLField = sSQLField & ",ShipAddress_Addr3"
                            sSQLValue = sSQLValue & ",@ShipAddress_Addr3"
                        End If
                        If purchaseOrderObject.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", purchaseOrderObject.ShipAddress_Addr4)
                            sSQLField = sSQLField & ",ShipAddress_Addr4"
                            sSQLValue = sSQLValue & ",@ShipAddress_Addr4"
                        End If
                        If purchaseOrderObject.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", purchaseOrderObject.ShipAddress_Addr5)
                            sSQLField = sSQLField & ",ShipAddress_Addr5"
                            sSQLValue = sSQLValue & ",@ShipAddress_Addr5"
                        End If
                        ' Each ship address part adds a column and a placeholder in the same
                        ' block, keeping the nth column paired with the nth value.
                        If purchaseOrderObject.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", purchaseOrderObject.ShipAddress_City)
                            sSQLField = sSQLField & ",ShipAddress_City"
                            sSQLValue = sSQLValue & ",@ShipAddress_City"
                        End If
                        If purchaseOrderObject.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", purchaseOrderObject.ShipAddress_State)
                            sSQLField = sSQLField & ",ShipAddress_State"
                            sSQLValue = sSQLValue & ",@ShipAddress_State"
                        End If
                        If purchaseOrderObject.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", purchaseOrderObject.ShipAddress_PostalCode)
                            sSQLField = sSQLField & ",ShipAddress_PostalCode"
                            sSQLValue = sSQLValue & ",@ShipAddress_PostalCode"
                        End If
                        If purchaseOrderObject.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", purchaseOrderObject.ShipAddress_Country)
                            sSQLField = sSQLField & ",ShipAddress_Country"
                            sSQLValue = sSQLValue & ",@ShipAddress_Country"
                        End If
                        If purchaseOrderObject.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", purchaseOrderObject.ShipAddress_Note)
                            sSQLField = sSQLField & ",ShipAddress_Note"
                            sSQLValue = sSQLValue & ",@ShipAddress_Note"
                        End If
                        ' The TermsRef pair is added column by column.
                        If purchaseOrderObject.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", purchaseOrderObject.TermsRef_ListID)
                            sSQLField = sSQLField & ",TermsRef_ListID"
                            sSQLValue = sSQLValue & ",@TermsRef_ListID"
                        End If
                        If purchaseOrderObject.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", purchaseOrderObject.TermsRef_FullName)
                            sSQLField = sSQLField & ",TermsRef_FullName"
                            sSQLValue = sSQLValue & ",@TermsRef_FullName"
                        End If
                        ' DueDate and ExpectedDate are parsed before their names go into the
                        ' lists, so a parse failure never leaves a half-added column.
                        If purchaseOrderObject.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(purchaseOrderObject.DueDate))
                            sSQLField = sSQLField & ",DueDate"
                            sSQLValue = sSQLValue & ",@DueDate"
                        End If
                        If purchaseOrderObject.ExpectedDate <> "" Then
                            .Parameters.AddWithValue("@ExpectedDate", Convert.ToDateTime(purchaseOrderObject.ExpectedDate))
                            sSQLField = sSQLField & ",ExpectedDate"
                            sSQLValue = sSQLValue & ",@ExpectedDate"
                        End If
                        ' The ShipMethodRef pair follows the same independent handling as on
                        ' update.
                        If purchaseOrderObject.ShipMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", purchaseOrderObject.ShipMethodRef_ListID)
                            sSQLField = sSQLField & ",ShipMethodRef_ListID"
                            sSQLValue = sSQLValue & ",@ShipMethodRef_ListID"
                        End If
                        If purchaseOrderObject.ShipMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", purchaseOrderObject.ShipMethodRef_FullName)
                            sSQLField = sSQLField & ",ShipMethodRef_FullName"
                            sSQLValue = sSQLValue & ",@ShipMethodRef_FullName"
                        End If
                        ' FOB is inserted as plain text.
                        If purchaseOrderObject.FOB <> "" Then
                            .Parameters.AddWithValue("@FOB", purchaseOrderObject.FOB)
                            sSQLField = sSQLField & ",FOB"
                            sSQLValue = sSQLValue & ",@FOB"
                        End If
                        If purchaseOrderObject.TotalAmount <> "" Then
                            ' Decimal fields on insert parse exactly as on update; a value
                            ' rejected here skips the insert of this order.
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(purchaseOrderObject.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                            sSQLField = sSQLField & ",TotalAmount"
                            sSQLValue = sSQLValue & ",@TotalAmount"
                        End If
                        ' The CurrencyRef pair is tested separately, as on the update path.
                        If purchaseOrderObject.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", purchaseOrderObject.CurrencyRef_ListID)
                            sSQLField = sSQLField & ",CurrencyRef_ListID"
                            sSQLValue = sSQLValue & ",@CurrencyRef_ListID"
                        End If
                        If purchaseOrderObject.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", purchaseOrderObject.CurrencyRef_FullName)
                            sSQLField = sSQLField & ",CurrencyRef_FullName"
                            sSQLValue = sSQLValue & ",@CurrencyRef_FullName"
                        End If
                        ' ExchangeRate is parsed with the invariant culture. Example: "1.25" gives
                        ' 1.25 on any machine.
                        If purchaseOrderObject.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(purchaseOrderObject.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            sSQLField = sSQLField & ",ExchangeRate"
                            sSQLValue = sSQLValue & ",@ExchangeRate"
                        End If
                        ' TotalAmountInHomeCurrency is converted the same way and bound as a
                        ' Decimal.
                        If purchaseOrderObject.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(purchaseOrderObject.TotalAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            sSQLField = sSQLField & ",TotalAmountInHomeCurrency"
                            sSQLValue = sSQLValue & ",@TotalAmountInHomeCurrency"
                        End If
                        ' Memo and VendorMsg are inserted as text through parameters, so their
                        ' content cannot change the statement.
                        If purchaseOrderObject.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", purchaseOrderObject.Memo)
                            sSQLField = sSQLField & ",Memo"
                            sSQLValue = sSQLValue & ",@Memo"
                        End If
                        If purchaseOrderObject.VendorMsg <> "" Then
                            .Parameters.AddWithValue("@VendorMsg", purchaseOrderObject.VendorMsg)
                            sSQLField = sSQLField & ",VendorMsg"
                            sSQLValue = sSQLValue & ",@VendorMsg"
                        End If
                        If purchaseOrderObject.IsToBePrinted <> "" Then
                            ' Boolean fields on insert accept the same "True"/"False" text as on
                            ' update.
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(purchaseOrderObject.IsToBePrinted))
                            sSQLField = sSQLField & ",IsToBePrinted"
                            sSQLValue = sSQLValue & ",@IsToBePrinted"
                        End If
                        ' IsToBeEmailed and IsTaxIncluded follow the same "True"/"False" rule as
                        ' IsToBePrinted on insert.
                        If purchaseOrderObject.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(purchaseOrderObject.IsToBeEmailed))
                            sSQLField = sSQLField & ",IsToBeEmailed"
                            sSQLValue = sSQLValue & ",@IsToBeEmailed"
                        End If
                        If purchaseOrderObject.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(purchaseOrderObject.IsTaxIncluded))
                            sSQLField = sSQLField & ",IsTaxIncluded"
                            sSQLValue = sSQLValue & ",@IsTaxIncluded"
                        End If
                        ' The SalesTaxCodeRef pair adds a column only when its own text is filled.
                        If purchaseOrderObject.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", purchaseOrderObject.SalesTaxCodeRef_ListID)
                            sSQLField = sSQLField & ",SalesTaxCodeRef_ListID"
                            sSQLValue = sSQLValue & ",@SalesTaxCodeRef_ListID"
                        End If
                        If purchaseOrderObject.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", purchaseOrderObject.SalesTaxCodeRef_FullName)
                            sSQLField = sSQLField & ",SalesTaxCodeRef_FullName"
                            sSQLValue = sSQLValue & ",@SalesTaxCodeRef_FullName"
                        End If
                        ' Other1 and Other2 are inserted as plain text.
                        If purchaseOrderObject.Other1 <> "" Then
                            .Parameters.AddWithValue("@Other1", purchaseOrderObject.Other1)
                            sSQLField = sSQLField & ",Other1"
                            sSQLValue = sSQLValue & ",@Other1"
                        End If
                        If purchaseOrderObject.Other2 <> "" Then
                            .Parameters.AddWithValue("@Other2", purchaseOrderObject.Other2)
                            sSQLField = sSQLField & ",Other2"
                            sSQLValue = sSQLValue & ",@Other2"
                        End If
                        ' IsManuallyClosed and IsFullyReceived parse the same way as on update.
                        If purchaseOrderObject.IsManuallyClosed <> "" Then
                            .Parameters.AddWithValue("@IsManuallyClosed", Convert.ToBoolean(purchaseOrderObject.IsManuallyClosed))
                            sSQLField = sSQLField & ",IsManuallyClosed"
                            sSQLValue = sSQLValue & ",@IsManuallyClosed"
                        End If
                        If purchaseOrderObject.IsFullyReceived <> "" Then
                            .Parameters.AddWithValue("@IsFullyReceived", Convert.ToBoolean(purchaseOrderObject.IsFullyReceived))
                            sSQLField = sSQLField & ",IsFullyReceived"
                            sSQLValue = sSQLValue & ",@IsFullyReceived"
                        End If
                        ' ExternalGUID is inserted as text, exactly as on the update path.
                        If purchaseOrderObject.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", purchaseOrderObject.ExternalGUID)
                            sSQLField = sSQLField & ",ExternalGUID"
                            sSQLValue = sSQLValue & ",@ExternalGUID"
                        End If
                        ' The custom fields are added in number order. An empty one is left out,
                        ' and its column takes the table default.
                        If purchaseOrderObject.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", purchaseOrderObject.CustomField1)
                            sSQLField = sSQLField & ",CustomField1"
                            sSQLValue = sSQLValue & ",@CustomField1"
                        End If
                        If purchaseOrderObject.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", purchaseOrderObject.CustomField2)
                            sSQLField = sSQLField & ",CustomField2"
                            sSQLValue = sSQLValue & ",@CustomField2"
                        End If
                        If purchaseOrderObject.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", purchaseOrderObject.CustomField3)
                            sSQLField = sSQLField & ",CustomField3"
                            sSQLValue = sSQLValue & ",@CustomField3"
                        End If
                        If purchaseOrderObject.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", purchaseOrderObject.CustomField4)
                            sSQLField = sSQLField & ",CustomField4"
                            sSQLValue = sSQLValue & ",@CustomField4"
                        End If
                        If purchaseOrderObject.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", purchaseOrderObject.CustomField5)
                            sSQLField = sSQLField & ",CustomField5"
                            sSQLValue = sSQLValue & ",@CustomField5"
                        End If
                        ' CustomField6 through CustomField15 repeat the pattern. A field added
                        ' here needs its matching block on the update path.
                        If purchaseOrderObject.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", purchaseOrderObject.CustomField6)
                            sSQLField = sSQLField & ",CustomField6"
                            sSQLValue = sSQLValue & ",@CustomField6"
                        End If
                        If purchaseOrderObject.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", purchaseOrderObject.CustomField7)
                            sSQLField = sSQLField & ",CustomField7"
                            sSQLValue = sSQLValue & ",@CustomField7"
                        End If
                        If purchaseOrderObject.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", purchaseOrderObject.CustomField8)
                            sSQLField = sSQLField & ",CustomField8"
                            sSQLValue = sSQLValue & ",@CustomField8"
                        End If
                        If purchaseOrderObject.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", purchaseOrderObject.CustomField9)
                            sSQLField = sSQLField & ",CustomField9"
                            sSQLValue = sSQLValue & ",@CustomField9"
                        End If
                        If purchaseOrderObject.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", purchaseOrderObject.CustomField10)
                            sSQLField = sSQLField & ",CustomField10"
                            sSQLValue = sSQLValue & ",@CustomField10"
                        End If
                        If purchaseOrderObject.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", purchaseOrderObject.CustomField11)
                            sSQLField = sSQLField & ",CustomField11"
                            sSQLValue = sSQLValue & ",@CustomField11"
                        End If
                        If purchaseOrderObject.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", purchaseOrderObject.CustomField12)
                            sSQLField = sSQLField & ",CustomField12"
                            sSQLValue = sSQLValue & ",@CustomField12"
                        End If
                        If purchaseOrderObject.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", purchaseOrderObject.CustomField13)
                            sSQLField = sSQLField & ",CustomField13"
                            sSQLValue = sSQLValue & ",@CustomField13"
                        End If
                        If purchaseOrderObject.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", purchaseOrderObject.CustomField14)
                            sSQLField = sSQLField & ",CustomField14"
                            sSQLValue = sSQLValue & ",@CustomField14"
                        End If
                        ' CustomField15 is the last custom column. Only UserData can follow it in
                        ' the lists.
                        If purchaseOrderObject.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", purchaseOrderObject.CustomField15)
                            sSQLField = sSQLField & ",CustomField15"
                            sSQLValue = sSQLValue & ",@CustomField15"
                        End If
                        If purchaseOrderObject.UserData <> "" Then
                            ' On insert, UserData may sit anywhere in the lists as long as its
                            ' column and value stay paired.
                            .Parameters.AddWithValue("@UserData", purchaseOrderObject.UserData) 'Append UserData
                            ' UserData joins the column list with a comma, like every field after
                            ' TxnID.
                            sSQLField = sSQLField & ",UserData"
                            sSQLValue = sSQLValue & ",@UserData"
                        End If

                        ' The column list and the value list are built in step, so the nth column
                        ' always pairs with the nth placeholder. A new field must be added to both
                        ' lists inside the same If block.
                        sSQLIns = sSQLIns & sSQLField.TrimStart(","c) & " ) VALUES ( " & sSQLValue.TrimStart(","c) & " )"

                        ' The connection is attached only after the text is built. Nothing is sent
                        ' to MySQL until ExecuteNonQuery runs.
                        .Connection = oConnMySQL
                        ' The insert is sent as a plain SQL statement, like the update and the
                        ' existence query.
                        .CommandType = CommandType.Text
                        ' The text is set only after both lists are complete, since each field may
                        ' add to either list.
                        .CommandText = sSQLIns
                    End With

                    'Insert a new record to database.
                    commandMySQL.ExecuteNonQuery()
                    ' The command is released after a successful insert; the next record builds a
                    ' new one.
                    commandMySQL.Dispose()
                    ' gRowsAdded counts only inserts that completed; a failed insert goes straight
                    ' to the catch and is not counted.
                    GlobalVariable.gRowsAdded += 1
                End If
            Catch ex As Exception
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                ' The log line carries the TxnID and the statement text with its @ names, not the
                ' parameter values. NewError then reports the same message under TableNameQB, and
                ' the loop continues with the next order.
                glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & purchaseOrderObject.TxnID & ". " & sSQLIns & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
            End Try
        Next

        'Save sub tables.
        If gSupportSubTablesPopulate = True Then
            '********************************************************************************************************************
            'Start saving linkedTxn records
            '********************************************************************************************************************
            For Each purchaseOrderObject In _purchaseOrderList
                ' Sub tables are written only after every parent row has been tried, in three
                ' separate passes over the same list. An order whose parent write failed still
                ' gets its child rows written here. An order with an empty linkedTxnList only
                ' has the rows stored for it earlier deleted, in the Else branch below.
                If purchaseOrderObject.linkedTxnList.Count > 0 Then
                    ' Delete then insert replaces the whole child set for this order, in one
                    ' transaction. If an insert fails partway, the delete and the rows already
                    ' inserted are rolled back. The next order is then processed as usual.
                    Try
                        ' Cancellation is checked once per order that has linked transactions, not
                        ' once per row. An order's child rows are therefore either all attempted
                        ' or not started.
                        If gCancel = True Then
                            ' CancelEvent is raised before leaving. At this point no START
                            ' TRANSACTION has been sent for the current order, so the cancel
                            ' leaves no transaction of this method open.
                            RaiseEvent CancelEvent()
                            ' Exit Sub ends this pass and also skips the line and line group
                            ' passes for every order.
                            Exit Sub
                        End If

                        'First, remove all records from the LinkedTxn table where PARENT_IDKEY = purchaseOrderObject.TxnID.
                        ExecMySQLTxnText("START TRANSACTION")
                        ' The delete runs before any insert. This way the rows from an earlier run
                        ' for this order do not remain beside the new ones.
                        DeleteChildRecordFromDB("linkedtxnret", purchaseOrderObject.TxnID)

                        ' The status text names the child table once for each order, before that
                        ' order's rows are sent.
                        RaiseEvent StatusEvent("Sending to database: LinkedTxn")
                        ' RecordEvent now reports the position within this order's own list, not
                        ' the overall count. Example: an order with 3 linked transactions reports
                        ' 1/3, 2/3 and 3/3, and the next order starts again at 1.
                        Dim iSubCount As Long = 0
                        ' The total is fixed before the loop starts, from the current size of this
                        ' order's list.
                        Dim iTotalCount As Long = purchaseOrderObject.linkedTxnList.Count
                        ' The rows are inserted in the order they have in linkedTxnList. Each one
                        ' runs as its own statement inside the open transaction.
                        For Each linkedTxnObj In purchaseOrderObject.linkedTxnList

                            ' iSubCount counts from 1 within this order only. It is declared
                            ' inside the Try, so each order starts it again at 0.
                            iSubCount = iSubCount + 1
                            ' RecordEvent is raised before the row is built, so the reported
                            ' position includes the row about to be written.
                            RaiseEvent RecordEvent(iSubCount, iTotalCount)

                            ' Both lists are cleared for each row. Without this, the columns of
                            ' one linked transaction would carry into the next row's statement.
                            sSQLField = ""
                            sSQLValue = ""

                            ' Each linked transaction is a separate INSERT. There is no existence
                            ' check, because the delete above has already cleared this order's
                            ' rows.
                            sSQLIns = "INSERT INTO linkedtxnret ( "

                            ' A fresh command for each row ensures that no parameter from the
                            ' previous row can be bound into this statement.
                            commandMySQL = New MySqlCommand
                            With commandMySQL
                                .Parameters.Clear()
                                ' TxnID opens both lists with no comma. When it is empty,
                                ' TrimStart later drops the comma that the next filled field
                                ' added.
                                If linkedTxnObj.TxnID <> "" Then
                                    .Parameters.AddWithValue("@TxnID", linkedTxnObj.TxnID)
                                    sSQLField = sSQLField & "TxnID"
                                    sSQLValue = sSQLValue & "@TxnID"
                                End If
                                ' TxnType is bound as plain text.
                                If linkedTxnObj.TxnType <> "" Then
                                    .Parameters.AddWithValue("@TxnType", linkedTxnObj.TxnType)
                                    sSQLField = sSQLField & ",TxnType"
                                    sSQLValue = sSQLValue & ",@TxnType"
                                End If
                                If linkedTxnObj.TxnDate <> "" Then
                                    ' The date is parsed with the current culture, like the parent
                                    ' dates. Unreadable text ends this order's linked transaction
                                    ' pass in the catch below.
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(linkedTxnObj.TxnDate))
                                    sSQLField = sSQLField & ",TxnDate"
                                    sSQLValue = sSQLValue & ",@TxnDate"
                                End If
                                ' RefNumber is inserted as text, so its exact characters are kept.
                                If linkedTxnObj.RefNumber <> "" Then
                                    .Parameters.AddWithValue("@RefNumber", linkedTxnObj.RefNumber)
                                    sSQLField = sSQLField & ",RefNumber"
                                    sSQLValue = sSQLValue & ",@RefNumber"
                                End If
                                ' LinkType is bound as plain text, without any conversion.
                                If linkedTxnObj.LinkType <> "" Then
                                    .Parameters.AddWithValue("@LinkType", linkedTxnObj.LinkType)
                                    sSQLField = sSQLField & ",LinkType"
                                    sSQLValue = sSQLValue & ",@LinkType"
                                End If
                                If linkedTxnObj.Amount <> "" Then
                                    ' A linked amount uses the same invariant-culture decimal
                                    ' parsing as the parent totals.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(linkedTxnObj.Amount, Globalization.CultureInfo.InvariantCulture))
                                    sSQLField = sSQLField & ",Amount"
                                    sSQLValue = sSQLValue & ",@Amount"
                                End If
                                ' The delete above keys on the order's TxnID, while each row
                                ' stores its own PARENT_IDKEY. The two must be equal for the next
                                ' run's delete to find and replace these rows.
                                If linkedTxnObj.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY is written only when filled. A linked row
                                    ' without it keeps the column default.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", linkedTxnObj.PARENT_IDKEY)
                                    sSQLField = sSQLField & ",PARENT_IDKEY"
                                    sSQLValue = sSQLValue & ",@PARENT_IDKEY"
                                End If
                                ' A SeqNum of -1 leaves the column out of the insert. Any other
                                ' value, zero included, is sent as its decimal text, so 2 goes in
                                ' as "2".
                                If linkedTxnObj.SeqNum <> -1 Then
                                    ' SeqNum.ToString binds the number as a String parameter, so
                                    ' the text, not a numeric value, is sent for the SeqNum
                                    ' column.
                                    .Parameters.AddWithValue("@SeqNum", linkedTxnObj.SeqNum.ToString)
                                    sSQLField = sSQLField & ",SeqNum"
                                    sSQLValue = sSQLValue & ",@SeqNum"
                                End If

                                ' The same paired-list rule as the parent insert. Example: with
                                ' TxnID, TxnType, PARENT_IDKEY and SeqNum 2 filled, the text is
                                ' "INSERT INTO linkedtxnret ( TxnID,TxnType,PARENT_IDKEY,SeqNum )
                                ' VALUES ( @TxnID,@TxnType,@PARENT_IDKEY,@SeqNum )".
                                sSQLIns = sSQLIns & sSQLField.TrimStart(","c) & " ) VALUES ( " & sSQLValue.TrimStart(","c) & " )"

                                ' Each row's command uses the same connection that holds the open
                                ' transaction, so every insert belongs to it.
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                ' The finished text stays in sSQLIns after execution. If the next
                                ' row fails, sSQLIns holds that row's text by then.
                                .CommandText = sSQLIns
                            End With

                            'Insert a new record to database.
                            commandMySQL.ExecuteNonQuery()
                            ' Each row's command is disposed before the next row builds its own.
                            commandMySQL.Dispose()
                        Next
                        ' COMMIT is sent only after every row of this order was inserted. Any
                        ' exception jumps past it to the catch.
                        ExecMySQLTxnText("COMMIT")
                    Catch ex As Exception
                        ' commandMySQL may still refer to the command of the row that failed. It
                        ' is disposed before the transaction is rolled back.
                        If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                        ' The rollback runs before the log entry, so by the time the error is
                        ' logged, this order's linked rows are back to what they were before its
                        ' pass.
                        RollbackMySQLTxn()
                        ' sSQLIns holds the last statement built, so when the delete itself fails,
                        ' the logged text comes from an earlier statement. A failure here stops
                        ' only this order's linked transactions; the pass goes on to the next
                        ' order.
                        glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & purchaseOrderObject.TxnID & ". " & sSQLIns & " " & ex.Message, gMyName, False)
                        ' NewError uses TableNameQB, so a child table failure is reported under
                        ' the same table name as a parent failure.
                        NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
                    End Try
                Else
                    ' An empty list still triggers the delete. An order that now has no linked
                    ' transactions therefore ends with none stored, and this single statement runs
                    ' without a START TRANSACTION.
                    DeleteChildRecordFromDB("linkedtxnret", purchaseOrderObject.TxnID)
                End If
            Next
            '********************************************************************************************************************
            'Start saving purchaseOrderLineRet records
            '********************************************************************************************************************
            For Each purchaseOrderObject In _purchaseOrderList
                ' The lines pass follows the same rules as the linked transaction pass. An empty
                ' list deletes any stored lines, and a non-empty list replaces them all.
                If purchaseOrderObject.purchaseOrderLineRetList.Count > 0 Then
                    ' The Try covers one order's lines. The catch then lets the loop go on with
                    ' the next order.
                    Try
                        ' As in the pass before, cancellation is checked per order with lines,
                        ' before its delete runs.
                        If gCancel = True Then
                            ' CancelEvent is raised before any line delete for this order, so its
                            ' stored lines are left untouched by the cancel.
                            RaiseEvent CancelEvent()
                            ' Exit Sub also skips the line group pass for every order.
                            Exit Sub
                        End If

                        'First, remove all records from the Line table where PARENT_IDKEY = purchaseOrderObject.TxnID.
                        ExecMySQLTxnText("START TRANSACTION")
                        ' The line delete runs before the inserts so that this order's earlier
                        ' lines are replaced, not added to.
                        DeleteChildRecordFromDB("purchaseorderlineret", purchaseOrderObject.TxnID)

                        ' The status text changes to the line table once for each order that has
                        ' lines.
                        RaiseEvent StatusEvent("Sending to database: PurchaseOrderLineRet")
                        ' iSubCount is declared inside the Try, so it restarts at 0 for every
                        ' order.
                        Dim iSubCount As Long = 0
                        ' The total is read before the loop. The progress line therefore reports
                        ' against the list size at that moment.
                        Dim iTotalCount As Long = purchaseOrderObject.purchaseOrderLineRetList.Count
                        ' Lines are inserted in list order. The stored order comes from SeqNum
                        ' when present, not from insert order.
                        For Each purchaseOrderLineRetObj In purchaseOrderObject.purchaseOrderLineRetList

                            ' Progress here restarts for each order. Example: 5 lines report 1/5
                            ' through 5/5.
                            iSubCount = iSubCount + 1
                            ' Example: for the third of 5 lines, RecordEvent reports 3 of 5 before
                            ' the row is built.
                            RaiseEvent RecordEvent(iSubCount, iTotalCount)

                            ' Both lists are cleared so that no column from the previous line's
                            ' insert carries over.
                            sSQLField = ""
                            sSQLValue = ""

                            ' Each line is inserted with no existence check, relying on the delete
                            ' that ran before this loop.
                            sSQLIns = "INSERT INTO purchaseorderlineret ( "

                            ' A fresh command is built for each line, so parameters from the
                            ' previous line can never bind here.
                            commandMySQL = New MySqlCommand
                            With commandMySQL
                                ' The new command starts with an empty parameter list. Only the
                                ' field blocks below add to it.
                                .Parameters.Clear()
                                ' TxnLineID opens both lists without a comma; every later field
                                ' adds its own comma.
                                If purchaseOrderLineRetObj.TxnLineID <> "" Then
                                    ' TxnLineID opens both lists. When it is empty, TrimStart
                                    ' drops the comma that the next filled field added.
                                    .Parameters.AddWithValue("@TxnLineID", purchaseOrderLineRetObj.TxnLineID)
                                    sSQLField = sSQLField & "TxnLineID"
                                    sSQLValue = sSQLValue & "@TxnLineID"
                                End If
                                ' The ItemRef pair is tested separately, so a line may store only
                                ' the ListID or only the FullName.
                                If purchaseOrderLineRetObj.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", purchaseOrderLineRetObj.ItemRef_ListID)
                                    sSQLField = sSQLField & ",ItemRef_ListID"
                                    sSQLValue = sSQLValue & ",@ItemRef_ListID"
                                End If
                                If purchaseOrderLineRetObj.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", purchaseOrderLineRetObj.ItemRef_FullName)
                                    sSQLField = sSQLField & ",ItemRef_FullName"
                                    sSQLValue = sSQLValue & ",@ItemRef_FullName"
                                End If
                                ' ManufacturerPartNumber is bound as plain text, so leading zeros
                                ' and letters are kept.
                                If purchaseOrderLineRetObj.ManufacturerPartNumber <> "" Then
                                    .Parameters.AddWithValue("@ManufacturerPartNumber", purchaseOrderLineRetObj.ManufacturerPartNumber)
                                    sSQLField = sSQLField & ",ManufacturerPartNumber"
                                    sSQLValue = sSQLValue & ",@ManufacturerPartNumber"
                                End If
                                ' The source property Desc is stored in the column named
                                ' Description, under the parameter @Description.
                                If purchaseOrderLineRetObj.Desc <> "" Then
                                    ' The parameter is named @Description to match the column,
                                    ' even though the source property is Desc.
                                    .Parameters.AddWithValue("@Description", purchaseOrderLineRetObj.Desc)
                                    sSQLField = sSQLField & ",Description"
                                    sSQLValue = sSQLValue & ",@Description"
                                End If
                                If purchaseOrderLineRetObj.Quantity <> "" Then
                                    ' Quantity, Rate, Amount, ReceivedQuantity and
                                    ' UnbilledQuantity all go through Convert.ToDecimal. Any one
                                    ' that cannot be parsed stops the remaining lines of this
                                    ' order.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(purchaseOrderLineRetObj.Quantity, Globalization.CultureInfo.InvariantCulture))
                                    ' The parsed Decimal is bound as a number. Example: "2.5"
                                    ' gives a quantity of 2.5 on any machine.
                                    sSQLField = sSQLField & ",Quantity"
                                    sSQLValue = sSQLValue & ",@Quantity"
                                End If
                                ' UnitOfMeasure is bound as plain text.
                                If purchaseOrderLineRetObj.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", purchaseOrderLineRetObj.UnitOfMeasure)
                                    sSQLField = sSQLField & ",UnitOfMeasure"
                                    sSQLValue = sSQLValue & ",@UnitOfMeasure"
                                End If
                                ' The OverrideUOMSetRef pair is written column by column, each
                                ' only when filled.
                                If purchaseOrderLineRetObj.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", purchaseOrderLineRetObj.OverrideUOMSetRef_ListID)
                                    sSQLField = sSQLField & ",OverrideUOMSetRef_ListID"
                                    sSQLValue = sSQLValue & ",@OverrideUOMSetRef_ListID"
                                End If
                                If purchaseOrderLineRetObj.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", purchaseOrderLineRetObj.OverrideUOMSetRef_FullName)
                                    sSQLField = sSQLField & ",OverrideUOMSetRef_FullName"
                                    sSQLValue = sSQLValue & ",@OverrideUOMSetRef_FullName"
                                End If
                                ' Rate goes through the same invariant-culture Decimal parse as
                                ' Quantity.
                                If purchaseOrderLineRetObj.Rate <> "" Then
                                    .Parameters.AddWithValue("@Rate", Convert.ToDecimal(purchaseOrderLineRetObj.Rate, Globalization.CultureInfo.InvariantCulture))
                                    sSQLField = sSQLField & ",Rate"
                                    sSQLValue = sSQLValue & ",@Rate"
                                End If
                                ' The line's ClassRef pair is separate from the parent's ClassRef
                                ' and is tested on its own.
                                If purchaseOrderLineRetObj.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", purchaseOrderLineRetObj.ClassRef_ListID)
                                    sSQLField = sSQLField & ",ClassRef_ListID"
                                    sSQLValue = sSQLValue & ",@ClassRef_ListID"
                                End If
                                If purchaseOrderLineRetObj.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", purchaseOrderLineRetObj.ClassRef_FullName)
                                    sSQLField = sSQLField & ",ClassRef_FullName"
                                    sSQLValue = sSQLValue & ",@ClassRef_FullName"
                                End If
                                ' The line Amount is parsed as a Decimal, the same way as the line
                                ' Rate.
                                If purchaseOrderLineRetObj.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(purchaseOrderLineRetObj.Amount, Globalization.CultureInfo.InvariantCulture))
                                    sSQLField = sSQLField & ",Amount"
                                    sSQLValue = sSQLValue & ",@Amount"
                                End If
                                ' The CustomerRef pair is written only where filled, each column
                                ' on its own.
                                If purchaseOrderLineRetObj.CustomerRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_ListID", purchaseOrderLineRetObj.CustomerRef_ListID)
                                    sSQLField = sSQLField & ",CustomerRef_ListID"
                                    sSQLValue = sSQLValue & ",@CustomerRef_ListID"
                                End If
                                If purchaseOrderLineRetObj.CustomerRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_FullName", purchaseOrderLineRetObj.CustomerRef_FullName)
                                    sSQLField = sSQLField & ",CustomerRef_FullName"
                                    sSQLValue = sSQLValue & ",@CustomerRef_FullName"
                                End If
                                If purchaseOrderLineRetObj.ServiceDate <> "" Then
                                    ' ServiceDate is parsed with the current culture, like every
                                    ' other date in this method.
                                    .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(purchaseOrderLineRetObj.ServiceDate))
                                    sSQLField = sSQLField & ",ServiceDate"
                                    sSQLValue = sSQLValue & ",@ServiceDate"
                                End If
                                ' The line's SalesTaxCodeRef pair follows the same per-column
                                ' rule.
                                If purchaseOrderLineRetObj.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", purchaseOrderLineRetObj.SalesTaxCodeRef_ListID)
                                    sSQLField = sSQLField & ",SalesTaxCodeRef_ListID"
                                    sSQLValue = sSQLValue & ",@SalesTaxCodeRef_ListID"
                                End If
                                If purchaseOrderLineRetObj.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", purchaseOrderLineRetObj.SalesTaxCodeRef_FullName)
                                    sSQLField = sSQLField & ",SalesTaxCodeRef_FullName"
                                    sSQLValue = sSQLValue & ",@SalesTaxCodeRef_FullName"
                                End If
                                ' ReceivedQuantity is bound as a Decimal parsed with the invariant
                                ' culture.
                                If purchaseOrderLineRetObj.ReceivedQuantity <> "" Then
                                    .Parameters.AddWithValue("@ReceivedQuantity", Convert.ToDecimal(purchaseOrderLineRetObj.ReceivedQuantity, Globalization.CultureInfo.InvariantCulture))
                                    sSQLField = sSQLField & ",ReceivedQuantity"
                                    sSQLValue = sSQLValue & ",@ReceivedQuantity"
                                End If
                                If purchaseOrderLineRetObj.IsBilled <> "" Then
                                    ' IsBilled and IsManuallyClosed need "True" or "False" text;
                                    ' other spellings throw FormatException and end this order's
                                    ' line pass.
                                    .Parameters.AddWithValue("@IsBilled", Convert.ToBoolean(purchaseOrderLineRetObj.IsBilled))
                                    sSQLField = sSQLField & ",IsBilled"
                                    sSQLValue = sSQLValue & ",@IsBilled"
                                End If
                                ' Other1 and Other2 on a line are bound as plain text.
                                If purchaseOrderLineRetObj.Other1 <> "" Then
                                    .Parameters.AddWithValue("@Other1", purchaseOrderLineRetObj.Other1)
                                    sSQLField = sSQLField & ",Other1"
                                    sSQLValue = sSQLValue & ",@Other1"
                                End If
                                If purchaseOrderLineRetObj.Other2 <> "" Then
                                    .Parameters.AddWithValue("@Other2", purchaseOrderLineRetObj.Other2)
                                    sSQLField = sSQLField & ",Other2"
                                    sSQLValue = sSQLValue & ",@Other2"
                                End If
                                ' The line's IsManuallyClosed is converted the same way as
                                ' IsBilled.
                                If purchaseOrderLineRetObj.IsManuallyClosed <> "" Then
                                    .Parameters.AddWithValue("@IsManuallyClosed", Convert.ToBoolean(purchaseOrderLineRetObj.IsManuallyClosed))
                                    sSQLField = sSQLField & ",IsManuallyClosed"
                                    sSQLValue = sSQLValue & ",@IsManuallyClosed"
                                End If
                                ' UnbilledQuantity is the last Decimal field on a line and is
                                ' parsed the same way as Quantity.
                                If purchaseOrderLineRetObj.UnbilledQuantity <> "" Then
                                    .Parameters.AddWithValue("@UnbilledQuantity", Convert.ToDecimal(purchaseOrderLineRetObj.UnbilledQuantity, Globalization.CultureInfo.InvariantCulture))
                                    sSQLField = sSQLField & ",UnbilledQuantity"
                                    sSQLValue = sSQLValue & ",@UnbilledQuantity"
                                End If
                                ' The InvSiteLocRef pair on a line is written only where filled.
                                If purchaseOrderLineRetObj.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", purchaseOrderLineRetObj.InvSiteLocRef_ListID)
                                    sSQLField = sSQLField & ",InvSiteLocRef_ListID"
                                    sSQLValue = sSQLValue & ",@InvSiteLocRef_ListID"
                                End If
                                If purchaseOrderLineRetObj.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", purchaseOrderLineRetObj.InvSiteLocRef_FullName)
                                    sSQLField = sSQLField & ",InvSiteLocRef_FullName"
                                    sSQLValue = sSQLValue & ",@InvSiteLocRef_FullName"
                                End If
                                ' A line's fifteen custom fields are each added only when filled.
                                ' An empty one leaves the column to its default.
                                If purchaseOrderLineRetObj.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", purchaseOrderLineRetObj.CustomField1)
                                    sSQLField = sSQLField & ",CustomField1"
                                    sSQLValue = sSQLValue & ",@CustomField1"
                                End If
                                If purchaseOrderLineRetObj.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", purchaseOrderLineRetObj.CustomField2)
                                    sSQLField = sSQLField & ",CustomField2"
                                    sSQLValue = sSQLValue & ",@CustomField2"
                                End If
                                If purchaseOrderLineRetObj.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", purchaseOrderLineRetObj.CustomField3)
                                    sSQLField = sSQLField & ",CustomField3"
                                    sSQLValue = sSQLValue & ",@CustomField3"
                                End If
                                If purchaseOrderLineRetObj.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", purchaseOrderLineRetObj.CustomField4)
                                    sSQLField = sSQLField & ",CustomField4"
                                    sSQLValue = sSQLValue & ",@CustomField4"
                                End If
                                If purchaseOrderLineRetObj.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", purchaseOrderLineRetObj.CustomField5)
                                    sSQLField = sSQLField & ",CustomField5"
                                    sSQLValue = sSQLValue & ",@CustomField5"
                                End If
                                ' CustomField6 through CustomField15 repeat the same block for
                                ' line rows.
                                If purchaseOrderLineRetObj.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", purchaseOrderLineRetObj.CustomField6)
                                    sSQLField = sSQLField & ",CustomField6"
                                    sSQLValue = sSQLValue & ",@CustomField6"
                                End If
                                If purchaseOrderLineRetObj.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", purchaseOrderLineRetObj.CustomField7)
                                    sSQLField = sSQLField & ",CustomField7"
                                    sSQLValue = sSQLValue & ",@CustomField7"
                                End If
                                If purchaseOrderLineRetObj.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", purchaseOrderLineRetObj.CustomField8)
                                    sSQLField = sSQLField & ",CustomField8"
                                    sSQLValue = sSQLValue & ",@CustomField8"
                                End If
                                If purchaseOrderLineRetObj.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", purchaseOrderLineRetObj.CustomField9)
                                    sSQLField = sSQLField & ",CustomField9"
                                    sSQLValue = sSQLValue & ",@CustomField9"
                                End If
                                If purchaseOrderLineRetObj.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", purchaseOrderLineRetObj.CustomField10)
                                    sSQLField = sSQLField & ",CustomField10"
                                    sSQLValue = sSQLValue & ",@CustomField10"
                                End If
                                If purchaseOrderLineRetObj.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", purchaseOrderLineRetObj.CustomField11)
                                    sSQLField = sSQLField & ",CustomField11"
                                    sSQLValue = sSQLValue & ",@CustomField11"
                                End If
                                If purchaseOrderLineRetObj.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", purchaseOrderLineRetObj.CustomField12)
                                    sSQLField = sSQLField & ",CustomField12"
                                    sSQLValue = sSQLValue & ",@CustomField12"
                                End If
                                If purchaseOrderLineRetObj.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", purchaseOrderLineRetObj.CustomField13)
                                    sSQLField = sSQLField & ",CustomField13"
                                    sSQLValue = sSQLValue & ",@CustomField13"
                                End If
                                If purchaseOrderLineRetObj.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", purchaseOrderLineRetObj.CustomField14)
                                    sSQLField = sSQLField & ",CustomField14"
                                    sSQLValue = sSQLValue & ",@CustomField14"
                                End If
                                ' CustomField15 is the last custom column on a line. The parent
                                ' and group keys and SeqNum follow it.
                                If purchaseOrderLineRetObj.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", purchaseOrderLineRetObj.CustomField15)
                                    sSQLField = sSQLField & ",CustomField15"
                                    sSQLValue = sSQLValue & ",@CustomField15"
                                End If
                                ' PARENT_IDKEY must equal the order's TxnID for the delete at the
                                ' start of the next run to remove this line.
                                If purchaseOrderLineRetObj.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY is added only when filled. A line without it
                                    ' takes the column default.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", purchaseOrderLineRetObj.PARENT_IDKEY)
                                    sSQLField = sSQLField & ",PARENT_IDKEY"
                                    sSQLValue = sSQLValue & ",@PARENT_IDKEY"
                                End If
                                ' GroupPARENT_IDKEY is written only when non-empty, so lines
                                ' without it keep the column default.
                                If purchaseOrderLineRetObj.GroupPARENT_IDKEY <> "" Then
                                    ' Lines that belong to a group carry that link in
                                    ' GroupPARENT_IDKEY, which is written as plain text.
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", purchaseOrderLineRetObj.GroupPARENT_IDKEY)
                                    sSQLField = sSQLField & ",GroupPARENT_IDKEY"
                                    sSQLValue = sSQLValue & ",@GroupPARENT_IDKEY"
                                End If
                                ' The -1 rule applies here as well: -1 omits the column, and any
                                ' other value is sent as its text.
                                If purchaseOrderLineRetObj.SeqNum <> -1 Then
                                    ' SeqNum is bound as its text. Example: a SeqNum of 0 is sent
                                    ' as "0", and only -1 leaves the column out.
                                    .Parameters.AddWithValue("@SeqNum", purchaseOrderLineRetObj.SeqNum.ToString)
                                    sSQLField = sSQLField & ",SeqNum"
                                    sSQLValue = sSQLValue & ",@SeqNum"
                                End If

                                ' Example: with TxnLineID, ItemRef_ListID, Quantity and
                                ' PARENT_IDKEY filled, the text is "INSERT INTO
                                ' purchaseorderlineret (
                                ' TxnLineID,ItemRef_ListID,Quantity,PARENT_IDKEY ) VALUES (
                                ' @TxnLineID,@ItemRef_ListID,@Quantity,@PARENT_IDKEY )".
                                sSQLIns = sSQLIns & sSQLField.TrimStart(","c) & " ) VALUES ( " & sSQLValue.TrimStart(","c) & " )"

                                ' Each line's command uses the connection that holds the open
                                ' transaction.
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = sSQLIns
                            End With

                            'Insert a new record to database.
                            commandMySQL.ExecuteNonQuery()
                            ' The command is disposed as soon as its line is inserted, before the
                            ' next line's command is created.
                            commandMySQL.Dispose()
                        Next
                        ' COMMIT is sent only after the last line of this order has been inserted
                        ' without error.
                        ExecMySQLTxnText("COMMIT")
                    Catch ex As Exception
                        ' The command of the failing line is disposed before the rollback.
                        If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                        ' The rollback restores this order's stored lines, including any removed
                        ' by the delete above.
                        RollbackMySQLTxn()
                        ' A failure stops only this order's remaining lines. The line group pass
                        ' below still runs for every order.
                        glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & purchaseOrderObject.TxnID & ". " & sSQLIns & " " & ex.Message, gMyName, False)
                        ' NewError reports the line failure under TableNameQB, like the other
                        ' passes.
                        NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
                    End Try
                Else
                    ' An empty line list deletes any lines stored for this order. This single
                    ' statement runs without a transaction of its own.
                    DeleteChildRecordFromDB("purchaseorderlineret", purchaseOrderObject.TxnID)
                End If
            Next
            '********************************************************************************************************************
            'Start saving purchaseOrderLineGroupRet records
            '********************************************************************************************************************
            For Each purchaseOrderObject In _purchaseOrderList
                ' Line groups are written in their own pass after all lines. An order with no
                ' groups has any group rows stored earlier deleted, in the Else branch below.
                If purchaseOrderObject.purchaseOrderLineGroupRetList.Count > 0 Then
                    ' The Try covers one order's groups. A failure moves the loop on to the next
                    ' order.
                    Try
                        ' Cancellation is checked before each order's group delete, so groups are
                        ' either replaced for an order or left untouched.
                        If gCancel = True Then
                            ' CancelEvent is raised before the group delete, so a cancel never
                            ' leaves an order's groups half replaced.
                            RaiseEvent CancelEvent()
                            ' Exit Sub ends the group pass. This is the last pass, so nothing else
                            ' is skipped.
                            Exit Sub
                        End If

                        'First, remove all records from the LineGroup table where PARENT_IDKEY = purchaseOrderObject.TxnID.
                        ExecMySQLTxnText("START TRANSACTION")
                        ' The group delete runs before the inserts, so an order's earlier group
                        ' rows are replaced, not added to.
                        DeleteChildRecordFromDB("purchaseorderlinegroupret", purchaseOrderObject.TxnID)

                        ' The status text names the group table once for each order that has
                        ' groups.
                        RaiseEvent StatusEvent("Sending to database: PurchaseOrderLineGroupRet")
                        ' iSubCount is declared inside the Try, so each order's groups count from
                        ' 1 again.
                        Dim iSubCount As Long = 0
                        ' The total is read once before the loop, from the group list's size at
                        ' that moment.
                        Dim iTotalCount As Long = purchaseOrderObject.purchaseOrderLineGroupRetList.Count
                        ' Groups are inserted in list order, one statement per group, inside the
                        ' open transaction.
                        For Each purchaseOrderLineGroupRetObj In purchaseOrderObject.purchaseOrderLineGroupRetList

                            ' Progress counts groups within the current order only.
                            iSubCount = iSubCount + 1
                            ' Example: the second of 4 groups reports 2 of 4 before its row is
                            ' built.
                            RaiseEvent RecordEvent(iSubCount, iTotalCount)

                            ' Both lists are cleared so that a group's columns never carry into
                            ' the next group's statement.
                            sSQLField = ""
                            sSQLValue = ""

                            ' Group rows are inserted fresh each run, after the delete that ran
                            ' before this loop.
                            sSQLIns = "INSERT INTO purchaseorderlinegroupret ( "

                            ' A fresh command is built for each group, so no parameter from the
                            ' previous group can bind.
                            commandMySQL = New MySqlCommand
                            With commandMySQL
                                ' The new command starts empty. Only the blocks below add
                                ' parameters to it.
                                .Parameters.Clear()
                                ' TxnLineID opens both lists without a comma, as in the other
                                ' inserts.
                                If purchaseOrderLineGroupRetObj.TxnLineID <> "" Then
                                    ' When TxnLineID is empty, TrimStart removes the comma that
                                    ' the next filled field put in front of itself.
                                    .Parameters.AddWithValue("@TxnLineID", purchaseOrderLineGroupRetObj.TxnLineID)
                                    sSQLField = sSQLField & "TxnLineID"
                                    sSQLValue = sSQLValue & "@TxnLineID"
                                End If
                                ' The ItemGroupRef pair is tested separately, like the item pair
                                ' on lines.
                                If purchaseOrderLineGroupRetObj.ItemGroupRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", purchaseOrderLineGroupRetObj.ItemGroupRef_ListID)
                                    sSQLField = sSQLField & ",ItemGroupRef_ListID"
                                    sSQLValue = sSQLValue & ",@ItemGroupRef_ListID"
                                End If
                                If purchaseOrderLineGroupRetObj.ItemGroupRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", purchaseOrderLineGroupRetObj.ItemGroupRef_FullName)
                                    sSQLField = sSQLField & ",ItemGroupRef_FullName"
                                    sSQLValue = sSQLValue & ",@ItemGroupRef_FullName"
                                End If
                                If purchaseOrderLineGroupRetObj.Desc <> "" Then
                                    ' Desc is stored in the Description column here as well.
                                    .Parameters.AddWithValue("@Description", purchaseOrderLineGroupRetObj.Desc)
                                    sSQLField = sSQLField & ",Description"
                                    sSQLValue = sSQLValue & ",@Description"
                                End If
                                If purchaseOrderLineGroupRetObj.Quantity <> "" Then
                                    ' Quantity and TotalAmount are parsed with the invariant
                                    ' culture's decimal separator.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(purchaseOrderLineGroupRetObj.Quantity, Globalization.CultureInfo.InvariantCulture))
                                    ' Quantity joins the lists only after a successful parse, so a
                                    ' failure never leaves an unpaired column.
                                    sSQLField = sSQLField & ",Quantity"
                                    sSQLValue = sSQLValue & ",@Quantity"
                                End If
                                If purchaseOrderLineGroupRetObj.IsPrintItemsInGroup <> "" Then
                                    ' IsPrintItemsInGroup accepts only "True" or "False" text;
                                    ' anything else ends this order's group pass.
                                    .Parameters.AddWithValue("@IsPrintItemsInGroup", Convert.ToBoolean(purchaseOrderLineGroupRetObj.IsPrintItemsInGroup))
                                    sSQLField = sSQLField & ",IsPrintItemsInGroup"
                                    sSQLValue = sSQLValue & ",@IsPrintItemsInGroup"
                                End If
                                If purchaseOrderLineGroupRetObj.TotalAmount <> "" Then
                                    ' TotalAmount is parsed the same way as Quantity and bound as
                                    ' a Decimal.
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(purchaseOrderLineGroupRetObj.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                                    sSQLField = sSQLField & ",TotalAmount"
                                    sSQLValue = sSQLValue & ",@TotalAmount"
                                End If
                                If purchaseOrderLineGroupRetObj.ServiceDate <> "" Then
                                    ' ServiceDate on a group uses Convert.ToDateTime with the
                                    ' current culture, like the line ServiceDate. An unreadable
                                    ' date ends this order's group pass.
                                    .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(purchaseOrderLineGroupRetObj.ServiceDate))
                                    sSQLField = sSQLField & ",ServiceDate"
                                    sSQLValue = sSQLValue & ",@ServiceDate"
                                End If
                                ' A group's fifteen custom fields are each added only when filled.
                                If purchaseOrderLineGroupRetObj.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", purchaseOrderLineGroupRetObj.CustomField1)
                                    sSQLField = sSQLField & ",CustomField1"
                                    sSQLValue = sSQLValue & ",@CustomField1"
                                End If
                                If purchaseOrderLineGroupRetObj.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", purchaseOrderLineGroupRetObj.CustomField2)
                                    sSQLField = sSQLField & ",CustomField2"
                                    sSQLValue = sSQLValue & ",@CustomField2"
                                End If
                                If purchaseOrderLineGroupRetObj.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", purchaseOrderLineGroupRetObj.CustomField3)
                                    sSQLField = sSQLField & ",CustomField3"
                                    sSQLValue = sSQLValue & ",@CustomField3"
                                End If
                                If purchaseOrderLineGroupRetObj.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", purchaseOrderLineGroupRetObj.CustomField4)
                                    sSQLField = sSQLField & ",CustomField4"
                                    sSQLValue = sSQLValue & ",@CustomField4"
                                End If
                                If purchaseOrderLineGroupRetObj.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", purchaseOrderLineGroupRetObj.CustomField5)
                                    sSQLField = sSQLField & ",CustomField5"
                                    sSQLValue = sSQLValue & ",@CustomField5"
                                End If
                                ' CustomField6 through CustomField15 repeat the pattern for group
                                ' rows.
                                If purchaseOrderLineGroupRetObj.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", purchaseOrderLineGroupRetObj.CustomField6)
                                    sSQLField = sSQLField & ",CustomField6"
                                    sSQLValue = sSQLValue & ",@CustomField6"
                                End If
                                If purchaseOrderLineGroupRetObj.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", purchaseOrderLineGroupRetObj.CustomField7)
                                    sSQLField = sSQLField & ",CustomField7"
                                    sSQLValue = sSQLValue & ",@CustomField7"
                                End If
                                If purchaseOrderLineGroupRetObj.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", purchaseOrderLineGroupRetObj.CustomField8)
                                    sSQLField = sSQLField & ",CustomField8"
                                    sSQLValue = sSQLValue & ",@CustomField8"
                                End If
                                If purchaseOrderLineGroupRetObj.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", purchaseOrderLineGroupRetObj.CustomField9)
                                    sSQLField = sSQLField & ",CustomField9"
                                    sSQLValue = sSQLValue & ",@CustomField9"
                                End If
                                If purchaseOrderLineGroupRetObj.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", purchaseOrderLineGroupRetObj.CustomField10)
                                    sSQLField = sSQLField & ",CustomField10"
                                    sSQLValue = sSQLValue & ",@CustomField10"
                                End If
                                If purchaseOrderLineGroupRetObj.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", purchaseOrderLineGroupRetObj.CustomField11)
                                    sSQLField = sSQLField & ",CustomField11"
                                    sSQLValue = sSQLValue & ",@CustomField11"
                                End If
                                If purchaseOrderLineGroupRetObj.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", purchaseOrderLineGroupRetObj.CustomField12)
                                    sSQLField = sSQLField & ",CustomField12"
                                    sSQLValue = sSQLValue & ",@CustomField12"
                                End If
                                If purchaseOrderLineGroupRetObj.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", purchaseOrderLineGroupRetObj.CustomField13)
                                    sSQLField = sSQLField & ",CustomField13"
                                    sSQLValue = sSQLValue & ",@CustomField13"
                                End If
                                If purchaseOrderLineGroupRetObj.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", purchaseOrderLineGroupRetObj.CustomField14)
                                    sSQLField = sSQLField & ",CustomField14"
                                    sSQLValue = sSQLValue & ",@CustomField14"
                                End If
                                ' CustomField15 is the last custom column before the keys and
                                ' SeqNum.
                                If purchaseOrderLineGroupRetObj.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", purchaseOrderLineGroupRetObj.CustomField15)
                                    sSQLField = sSQLField & ",CustomField15"
                                    sSQLValue = sSQLValue & ",@CustomField15"
                                End If
                                ' PARENT_IDKEY must equal the order's TxnID for the next run's
                                ' delete to find this group row.
                                If purchaseOrderLineGroupRetObj.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY is added only when filled, so a group row
                                    ' without it takes the column default.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", purchaseOrderLineGroupRetObj.PARENT_IDKEY)
                                    sSQLField = sSQLField & ",PARENT_IDKEY"
                                    sSQLValue = sSQLValue & ",@PARENT_IDKEY"
                                End If
                                ' GroupPARENT_IDKEY is bound as plain text, the same way as on
                                ' line rows.
                                If purchaseOrderLineGroupRetObj.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", purchaseOrderLineGroupRetObj.GroupPARENT_IDKEY)
                                    sSQLField = sSQLField & ",GroupPARENT_IDKEY"
                                    sSQLValue = sSQLValue & ",@GroupPARENT_IDKEY"
                                End If
                                ' A SeqNum of -1 omits the column; any other value is written as
                                ' its text.
                                If purchaseOrderLineGroupRetObj.SeqNum <> -1 Then
                                    ' Example: a SeqNum of 3 is sent as "3", and a SeqNum of -1
                                    ' leaves the column out.
                                    .Parameters.AddWithValue("@SeqNum", purchaseOrderLineGroupRetObj.SeqNum.ToString)
                                    sSQLField = sSQLField & ",SeqNum"
                                    sSQLValue = sSQLValue & ",@SeqNum"
                                End If

                                ' Example: with TxnLineID, ItemGroupRef_FullName and PARENT_IDKEY
                                ' filled, the text is "INSERT INTO purchaseorderlinegroupret (
                                ' TxnLineID,ItemGroupRef_FullName,PARENT_IDKEY ) VALUES (
                                ' @TxnLineID,@ItemGroupRef_FullName,@PARENT_IDKEY )".
                                sSQLIns = sSQLIns & sSQLField.TrimStart(","c) & " ) VALUES ( " & sSQLValue.TrimStart(","c) & " )"

                                ' Each group's command uses the connection that holds the open
                                ' transaction.
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                ' The finished text is kept in sSQLIns, which is what the catch
                                ' logs if this group fails.
                                .CommandText = sSQLIns
                            End With

                            'Insert a new record to database.
                            commandMySQL.ExecuteNonQuery()
                            ' Each group row's command is released before the next row is built.
                            commandMySQL.Dispose()
                        Next
                        ' COMMIT runs only when every group of this order was inserted.
                        ExecMySQLTxnText("COMMIT")
                    Catch ex As Exception
                        ' The command of the failing group is disposed before the rollback.
                        If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                        ' The rollback restores this order's stored groups, including any removed
                        ' by the delete above.
                        RollbackMySQLTxn()
                        ' A failure ends only this order's groups. The log shows the statement
                        ' built for the failing row, or an earlier one if the delete failed.
                        glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & purchaseOrderObject.TxnID & ". " & sSQLIns & " " & ex.Message, gMyName, False)
                        ' NewError reports the failure under TableNameQB, the same as the parent
                        ' and the other sub table passes.
                        NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
                    End Try
                Else
                    ' An empty group list deletes any groups stored for this order. This statement
                    ' runs without a transaction of its own.
                    DeleteChildRecordFromDB("purchaseorderlinegroupret", purchaseOrderObject.TxnID)
                End If
            Next
        End If
    End Sub

#End Region

End Class
