Option Strict Off
Option Explicit On

Imports System.Globalization

Partial Public Class CreditMemos


#Region "Support Classes"

#End Region


#Region "Functions"

#Region "Populate"

    ''' <summary>
    ''' Writes each CreditMemo in _creditMemoList to the creditmemo table, updating when its TxnID
    ''' is found and inserting otherwise. Then, when gSupportSubTablesPopulate is True, it writes
    ''' linked transactions, lines, and line groups with their nested lines. Every statement uses
    ''' oConnSQL, which must already be open, since SqlCommand execution on a closed connection
    ''' throws. An empty list does nothing and raises no events.
    ''' </summary>
    Private Sub SQLServerPopulate(ByVal _creditMemoList As List(Of CreditMemo))

        ' These buffers are shared by every section of the method and are overwritten for each
        ' statement. Each Catch logs whatever sSQLCmd last held.
        Dim sSQLCmd As String = ""
        ' sSQLFields collects the column names of the INSERT being built. Each name after the
        ' first starts with a comma. The main INSERT and every child INSERT reset it to "" before
        ' adding columns, so no column list carries over from one statement to the next, even
        ' within one credit memo's child rows.
        Dim sSQLFields As String = ""
        ' sSQLData is the VALUES counterpart of sSQLFields. Every If block that appends a column
        ' name to sSQLFields appends the matching @-placeholder here. Both strings therefore hold
        ' the same number of entries, in the same order, until they are joined into one statement.
        Dim sSQLData As String = ""
        ' sSQLCheck holds only the text of the existence query. No Catch ever reads it, so the
        ' COUNT statement itself never appears in the error log, even when that query is the
        ' statement that fails.
        Dim sSQLCheck As String = ""

        ' Starts at 0, so a record reaching the test below with no existence query run yet goes to
        ' the INSERT branch. It is declared as Object because ExecuteScalar returns Object.
        Dim iDBCount As Object = 0

        ' Each credit memo has its own Try, so a bad field value or a failed statement skips only
        ' that record and the loop carries on. Nothing in this method rolls back rows already
        ' written for earlier records.
        For Each oItem In _creditMemoList

            ' Any exception raised from here to the row counters lands in the one Catch at the end
            ' of the loop body. That includes a parse failure in any field, a failed existence
            ' query and a failed UPDATE or INSERT. That Catch disposes commandSQL, logs the record
            ' and lets For Each move on to the next credit memo.
            Try

                ' Cancellation is checked once per record, before any work on it. Exit Sub leaves
                ' the whole method, so the child-table pass below does not run at all for any
                ' record, including those already written. Rows written before the cancel stay.
                If gCancel = True Then
                    ' CancelEvent is raised before leaving, so the caller learns of the cancel
                    ' although nothing is logged and no counter changes for this record.
                    ' gRecordSent has not yet been incremented for it, so the count reflects only
                    ' the records started before the cancel.
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' gRecordSent counts attempts. It is incremented before the existence query and
                ' the write, so a record whose write then fails is still counted as sent.
                gRecordSent = gRecordSent + 1

                ' Cleared here so that a failure in the existence query logs an empty command
                ' instead of the previous record's statement.
                sSQLCmd = ""

                ' StatusEvent carries the same text for every credit memo. A listener can tell
                ' this phase from the child phases, which send their own text, but cannot tell one
                ' credit memo from another. Per-record progress comes from RecordEvent, which is
                ' raised next.
                RaiseEvent StatusEvent("Sending to database: CreditMemo")
                ' gtotalRecord is not set here. RecordEvent reports the running total in
                ' gRecordSent against whatever total the caller set up.
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The existence query runs when gSupportUserDataField is True, gAppendData is empty
                ' or RefreshFromQB is writing. Or is VB's non-short-circuit operator, so both sides
                ' are always evaluated. When neither holds, no query runs and the branch below
                ' depends only on what iDBCount already holds.
                If (gSupportUserDataField) Or gAppendData = "" Or mRefreshing Then
                    ' COUNT(*) returns how many rows carry this TxnID, not just whether one
                    ' exists. A count of 2 or more still takes the UPDATE branch, and that
                    ' UPDATE's WHERE TxnID=@TxnID then changes every one of those rows. Only a
                    ' count of exactly 0 leads to an INSERT.
                    sSQLCheck = "SELECT COUNT(*) FROM creditmemo WHERE TxnID = @TxnID"
                    ' commandSQL is declared outside this method. Every statement here, main and
                    ' child, is built in that one variable and replaced with a new SqlCommand each
                    ' time. Whatever it holds when an exception is thrown is the command the
                    ' matching Catch disposes.
                    commandSQL = New SqlClient.SqlCommand(sSQLCheck, oConnSQL)
                    ' If(oItem.TxnID, "") passes an empty string instead of Nothing. AddWithValue
                    ' with a Nothing value gives a parameter with no value, and SqlClient then
                    ' fails the query for a missing @TxnID. Elsewhere in this method the <> ""
                    ' tests need no such guard, because VB compares a Nothing string as equal to
                    ' "".
                    commandSQL.Parameters.AddWithValue("@TxnID", If(oItem.TxnID, ""))
                    ' COUNT(*) with no GROUP BY always yields exactly one row, so ExecuteScalar
                    ' returns a boxed integer here and never Nothing. For a TxnID absent from the
                    ' table, iDBCount becomes 0 and the record goes to the INSERT branch.
                    iDBCount = commandSQL.ExecuteScalar
                    ' The existence command is disposed as soon as its count is read. The UPDATE
                    ' or INSERT command for the same record is then created in the same variable,
                    ' so at most one command from this record is live at a time.
                    commandSQL.Dispose()
                End If


                ' iDBCount is an Object holding the boxed count from ExecuteScalar, so this
                ' comparison is late-bound and compiles only because the file sets Option Strict
                ' Off. Turning Option Strict On means casting it first. iDBCount is declared
                ' outside the loop and is never reset per item. When the check above is skipped,
                ' this test reuses the value from the most recent item that ran the query, or 0 if
                ' none has.
                If iDBCount > 0 Then
                    ' The prefix ends in "Set " with a trailing space. The Replace after the SET
                    ' list searches for exactly "UPDATE creditmemo Set ,". This text, letter case
                    ' included, must stay identical to the start of that search string, or the
                    ' stray comma is no longer removed and the UPDATE fails to parse.
                    sSQLCmd = "UPDATE creditmemo Set "
                    ' This is a fresh command with no connection yet. The connection, command type
                    ' and text are attached only after all parameters are added, just before
                    ' execution.
                    commandSQL = New SqlClient.SqlCommand
                    ' Inside this With block, every .Parameters call refers to the new command.
                    ' Each parameter is added in the same If that appends its placeholder to
                    ' sSQLCmd, so a field whose text is empty contributes neither a parameter nor
                    ' a SET entry.
                    With commandSQL
                        .Parameters.Clear()

                        ' This is the only SET column appended without a leading comma; every
                        ' later one starts with ",". When TimeCreated is empty, the comma left
                        ' after "Set " is removed once the SET list is complete. Keep this block
                        ' first, or move the comma handling, when adding or reordering columns.
                        If oItem.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the invariant culture, so the accepted
                            ' text forms do not depend on the machine's regional settings. A timestamp
                            ' that carries a UTC offset comes back converted to the machine's
                            ' local time, so the stored value can differ from the text by that
                            ' offset. AddWithValue sends a DateTime as SQL datetime, whose range
                            ' is narrower than .NET's.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(oItem.TimeCreated, CultureInfo.InvariantCulture))
                            ' Take a record with TimeCreated and EditSequence present. The
                            ' statement so far reads "UPDATE creditmemo Set
                            ' TimeCreated=@TimeCreated,EditSequence=@EditSequence". The later
                            ' Replace finds no "Set ," in that text and leaves it unchanged.
                            sSQLCmd = sSQLCmd & "TimeCreated=@TimeCreated"
                        End If

                        ' A column is named in the UPDATE only when its incoming text is
                        ' non-empty. An empty TimeModified therefore leaves the stored
                        ' TimeModified as it was. This branch never writes NULL or an empty value
                        ' into a column that the incoming record leaves blank.
                        If oItem.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(oItem.TimeModified, CultureInfo.InvariantCulture))
                            sSQLCmd = sSQLCmd & ",TimeModified=@TimeModified"
                        End If

                        ' EditSequence is passed as the raw string, so AddWithValue types the
                        ' parameter as NVarChar, sized to the value. The column receives the text
                        ' with no numeric conversion; "12345" arrives as the five-character
                        ' string, not as a number.
                        If oItem.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", oItem.EditSequence)
                            sSQLCmd = sSQLCmd & ",EditSequence=@EditSequence"
                        End If

                        If oItem.TxnNumber <> "" Then
                            ' Integer.Parse accepts only an optional sign and digits, with
                            ' optional surrounding spaces. "42" and "-7" parse, while "42.0"
                            ' throws a FormatException. "2147483648" throws an OverflowException
                            ' because it is beyond Int32.MaxValue. Either exception skips the
                            ' whole record through the Catch.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(oItem.TxnNumber))
                            ' The parsed Integer gives an Int parameter, so SQL Server receives a
                            ' number, not text. Integer.Parse also allows a leading sign and
                            ' surrounding white space, so " +42 " is written as 42.
                            sSQLCmd = sSQLCmd & ",TxnNumber=@TxnNumber"
                        End If

                        ' The customer's ListID and FullName are tested separately. A record that
                        ' carries only CustomerRef_ListID updates that one column, and the stored
                        ' CustomerRef_FullName keeps its previous value. Nothing here requires the
                        ' two to arrive together or checks that they agree.
                        If oItem.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", oItem.CustomerRef_ListID)
                            sSQLCmd = sSQLCmd & ",CustomerRef_ListID=@CustomerRef_ListID"
                        End If

                        If oItem.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", oItem.CustomerRef_FullName)
                            sSQLCmd = sSQLCmd & ",CustomerRef_FullName=@CustomerRef_FullName"
                        End If

                        ' The class reference follows the same independent pattern. Either column,
                        ' both or neither may appear in the SET list, depending only on which text
                        ' is non-empty.
                        If oItem.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", oItem.ClassRef_ListID)
                            sSQLCmd = sSQLCmd & ",ClassRef_ListID=@ClassRef_ListID"
                        End If

                        If oItem.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", oItem.ClassRef_FullName)
                            sSQLCmd = sSQLCmd & ",ClassRef_FullName=@ClassRef_FullName"
                        End If

                        ' The AR account reference is written exactly as received. No lookup
                        ' confirms that the ListID exists, and no check ties the FullName to it.
                        If oItem.ARAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_ListID", oItem.ARAccountRef_ListID)
                            sSQLCmd = sSQLCmd & ",ARAccountRef_ListID=@ARAccountRef_ListID"
                        End If

                        If oItem.ARAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_FullName", oItem.ARAccountRef_FullName)
                            sSQLCmd = sSQLCmd & ",ARAccountRef_FullName=@ARAccountRef_FullName"
                        End If

                        If oItem.TemplateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", oItem.TemplateRef_ListID)
                            sSQLCmd = sSQLCmd & ",TemplateRef_ListID=@TemplateRef_ListID"
                        End If

                        If oItem.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", oItem.TemplateRef_FullName)
                            sSQLCmd = sSQLCmd & ",TemplateRef_FullName=@TemplateRef_FullName"
                        End If

                        If oItem.TxnDate <> "" Then
                            ' Text with a date and no time part parses to midnight of that day, so
                            ' TxnDate reaches the column with a zero time part. Text that
                            ' Convert.ToDateTime cannot read throws a FormatException, and the
                            ' whole record is skipped.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(oItem.TxnDate, CultureInfo.InvariantCulture))
                            sSQLCmd = sSQLCmd & ",TxnDate=@TxnDate"
                        End If

                        If oItem.RefNumber <> "" Then
                            ' RefNumber stays text and is never parsed, so leading zeros and
                            ' letters survive. For example, "00107A" is written exactly as
                            ' received. TxnNumber, by contrast, must be integer text.
                            .Parameters.AddWithValue("@RefNumber", oItem.RefNumber)
                            sSQLCmd = sSQLCmd & ",RefNumber=@RefNumber"
                        End If

                        ' The five address lines, city, state, postal code, country and note are
                        ' each separate optional columns. A bill address with only Addr1 and City
                        ' adds two SET entries, and on an UPDATE Addr2 through Addr5 keep their
                        ' stored values.
                        If oItem.BillAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr1", oItem.BillAddress_Addr1)
                            sSQLCmd = sSQLCmd & ",BillAddress_Addr1=@BillAddress_Addr1"
                        End If

                        If oItem.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", oItem.BillAddress_Addr2)
                            sSQLCmd = sSQLCmd & ",BillAddress_Addr2=@BillAddress_Addr2"
                        End If

                        If oItem.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", oItem.BillAddress_Addr3)
                            sSQLCmd = sSQLCmd & ",BillAddress_Addr3=@BillAddress_Addr3"
                        End If

                        If oItem.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", oItem.BillAddress_Addr4)
                            sSQLCmd = sSQLCmd & ",BillAddress_Addr4=@BillAddress_Addr4"
                        End If

                        If oItem.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", oItem.BillAddress_Addr5)
                            sSQLCmd = sSQLCmd & ",BillAddress_Addr5=@BillAddress_Addr5"
                        End If

                        If oItem.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", oItem.BillAddress_City)
                            sSQLCmd = sSQLCmd & ",BillAddress_City=@BillAddress_City"
                        End If

                        If oItem.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", oItem.BillAddress_State)
                            sSQLCmd = sSQLCmd & ",BillAddress_State=@BillAddress_State"
                        End If

                        ' The postal code is passed as text, so a code such as "01234" keeps its
                        ' leading zero. No address field in either branch goes through a numeric
                        ' conversion.
                        If oItem.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", oItem.BillAddress_PostalCode)
                            sSQLCmd = sSQLCmd & ",BillAddress_PostalCode=@BillAddress_PostalCode"
                        End If

                        If oItem.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", oItem.BillAddress_Country)
                            sSQLCmd = sSQLCmd & ",BillAddress_Country=@BillAddress_Country"
                        End If

                        If oItem.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", oItem.BillAddress_Note)
                            sSQLCmd = sSQLCmd & ",BillAddress_Note=@BillAddress_Note"
                        End If

                        ' The ship address uses the same nine fields as the bill address, in the
                        ' same order, and the two sets are independent. An update that carries
                        ' only a bill address leaves every ShipAddress column untouched.
                        If oItem.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", oItem.ShipAddress_Addr1)
                            sSQLCmd = sSQLCmd & ",ShipAddress_Addr1=@ShipAddress_Addr1"
                        End If

                        If oItem.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", oItem.ShipAddress_Addr2)
                            sSQLCmd = sSQLCmd & ",ShipAddress_Addr2=@ShipAddress_Addr2"
                        End If

                        If oItem.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", oItem.ShipAddress_Addr3)
                            sSQLCmd = sSQLCmd & ",ShipAddress_Addr3=@ShipAddress_Addr3"
                        End If

                        If oItem.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", oItem.ShipAddress_Addr4)
                            sSQLCmd = sSQLCmd & ",ShipAddress_Addr4=@ShipAddress_Addr4"
                        End If

                        If oItem.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", oItem.ShipAddress_Addr5)
                            sSQLCmd = sSQLCmd & ",ShipAddress_Addr5=@ShipAddress_Addr5"
                        End If

                        If oItem.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", oItem.ShipAddress_City)
                            sSQLCmd = sSQLCmd & ",ShipAddress_City=@ShipAddress_City"
                        End If

                        If oItem.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", oItem.ShipAddress_State)
                            sSQLCmd = sSQLCmd & ",ShipAddress_State=@ShipAddress_State"
                        End If

                        If oItem.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", oItem.ShipAddress_PostalCode)
                            sSQLCmd = sSQLCmd & ",ShipAddress_PostalCode=@ShipAddress_PostalCode"
                        End If

                        If oItem.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", oItem.ShipAddress_Country)
                            sSQLCmd = sSQLCmd & ",ShipAddress_Country=@ShipAddress_Country"
                        End If

                        If oItem.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", oItem.ShipAddress_Note)
                            sSQLCmd = sSQLCmd & ",ShipAddress_Note=@ShipAddress_Note"
                        End If

                        If oItem.IsPending <> "" Then
                            ' Convert.ToBoolean accepts only "True" or "False", in any letter case
                            ' and with surrounding spaces. Any other text, including "1" or "0",
                            ' throws a FormatException and skips the record.
                            .Parameters.AddWithValue("@IsPending", Convert.ToBoolean(oItem.IsPending))
                            ' Convert.ToBoolean returns a Boolean, so AddWithValue gives a Bit
                            ' parameter. "True" and " true " are both stored as 1, and "FALSE" is
                            ' stored as 0.
                            sSQLCmd = sSQLCmd & ",IsPending=@IsPending"
                        End If

                        ' PONumber is kept as text, like RefNumber, so it may contain letters,
                        ' dashes or leading zeros without causing a conversion error.
                        If oItem.PONumber <> "" Then
                            .Parameters.AddWithValue("@PONumber", oItem.PONumber)
                            sSQLCmd = sSQLCmd & ",PONumber=@PONumber"
                        End If

                        If oItem.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", oItem.TermsRef_ListID)
                            sSQLCmd = sSQLCmd & ",TermsRef_ListID=@TermsRef_ListID"
                        End If

                        If oItem.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", oItem.TermsRef_FullName)
                            sSQLCmd = sSQLCmd & ",TermsRef_FullName=@TermsRef_FullName"
                        End If

                        ' DueDate is parsed in the same way as TxnDate. Nothing compares the two
                        ' dates, so a DueDate earlier than TxnDate is stored as parsed.
                        If oItem.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(oItem.DueDate, CultureInfo.InvariantCulture))
                            sSQLCmd = sSQLCmd & ",DueDate=@DueDate"
                        End If

                        If oItem.SalesRepRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", oItem.SalesRepRef_ListID)
                            sSQLCmd = sSQLCmd & ",SalesRepRef_ListID=@SalesRepRef_ListID"
                        End If

                        If oItem.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", oItem.SalesRepRef_FullName)
                            sSQLCmd = sSQLCmd & ",SalesRepRef_FullName=@SalesRepRef_FullName"
                        End If

                        ' FOB is free text and is written without any conversion.
                        If oItem.FOB <> "" Then
                            .Parameters.AddWithValue("@FOB", oItem.FOB)
                            sSQLCmd = sSQLCmd & ",FOB=@FOB"
                        End If

                        ' ShipDate uses the same invariant-culture parse as the other dates. Its
                        ' failure mode is also the same: unreadable text throws and skips the
                        ' whole record, including every field already added to this command.
                        If oItem.ShipDate <> "" Then
                            .Parameters.AddWithValue("@ShipDate", Convert.ToDateTime(oItem.ShipDate, CultureInfo.InvariantCulture))
                            sSQLCmd = sSQLCmd & ",ShipDate=@ShipDate"
                        End If

                        If oItem.ShipMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", oItem.ShipMethodRef_ListID)
                            sSQLCmd = sSQLCmd & ",ShipMethodRef_ListID=@ShipMethodRef_ListID"
                        End If

                        If oItem.ShipMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", oItem.ShipMethodRef_FullName)
                            sSQLCmd = sSQLCmd & ",ShipMethodRef_FullName=@ShipMethodRef_FullName"
                        End If

                        If oItem.Subtotal <> "" Then
                            ' Convert.ToDecimal also uses the invariant culture's decimal and group
                            ' separators. For example, "12.50" is read as 12.50 whatever the
                            ' machine's regional settings. AddWithValue sends the result as
                            ' SQL decimal.
                            .Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(oItem.Subtotal, CultureInfo.InvariantCulture))
                            ' Convert.ToDecimal with a format provider parses with
                            ' NumberStyles.Number. That allows a thousands separator and a sign,
                            ' but no currency symbol and no exponent. So "1,234.50" gives 1234.50
                            ' and "-3" gives -3, while "$5" or "1E3" throws a FormatException and
                            ' skips the record.
                            sSQLCmd = sSQLCmd & ",Subtotal=@Subtotal"
                        End If

                        If oItem.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", oItem.ItemSalesTaxRef_ListID)
                            sSQLCmd = sSQLCmd & ",ItemSalesTaxRef_ListID=@ItemSalesTaxRef_ListID"
                        End If

                        If oItem.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", oItem.ItemSalesTaxRef_FullName)
                            sSQLCmd = sSQLCmd & ",ItemSalesTaxRef_FullName=@ItemSalesTaxRef_FullName"
                        End If

                        If oItem.SalesTaxPercentage <> "" Then
                            ' The percentage is stored as the exact decimal parsed from the text,
                            ' with no scaling. "8.25" is written as 8.25, not as 0.0825.
                            .Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(oItem.SalesTaxPercentage, CultureInfo.InvariantCulture))
                            sSQLCmd = sSQLCmd & ",SalesTaxPercentage=@SalesTaxPercentage"
                        End If

                        If oItem.SalesTaxTotal <> "" Then
                            ' The <> "" test lets text made only of spaces through. A
                            ' SalesTaxTotal of "   " therefore reaches Convert.ToDecimal, which
                            ' throws, so the record is skipped rather than written without that
                            ' column.
                            .Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(oItem.SalesTaxTotal, CultureInfo.InvariantCulture))
                            sSQLCmd = sSQLCmd & ",SalesTaxTotal=@SalesTaxTotal"
                        End If

                        If oItem.TotalAmount <> "" Then
                            ' TotalAmount is not computed from Subtotal and SalesTaxTotal. With
                            ' Subtotal "100" and SalesTaxTotal "8.25", whatever TotalAmount text
                            ' arrives is written as it stands, whether or not it equals 108.25.
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(oItem.TotalAmount, CultureInfo.InvariantCulture))
                            sSQLCmd = sSQLCmd & ",TotalAmount=@TotalAmount"
                        End If

                        If oItem.CreditRemaining <> "" Then
                            ' CreditRemaining is parsed on its own, like every other amount.
                            ' Nothing here ties it to TotalAmount.
                            .Parameters.AddWithValue("@CreditRemaining", Convert.ToDecimal(oItem.CreditRemaining, CultureInfo.InvariantCulture))
                            sSQLCmd = sSQLCmd & ",CreditRemaining=@CreditRemaining"
                        End If

                        If oItem.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", oItem.CurrencyRef_ListID)
                            sSQLCmd = sSQLCmd & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If

                        If oItem.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", oItem.CurrencyRef_FullName)
                            sSQLCmd = sSQLCmd & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If

                        If oItem.ExchangeRate <> "" Then
                            ' ExchangeRate is parsed and stored like the other decimals, for
                            ' example "1.3" as 1.3. This method never multiplies by it:
                            ' CreditRemainingInHomeCurrency arrives as a field of its own and is
                            ' written as received.
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(oItem.ExchangeRate, CultureInfo.InvariantCulture))
                            sSQLCmd = sSQLCmd & ",ExchangeRate=@ExchangeRate"
                        End If

                        If oItem.CreditRemainingInHomeCurrency <> "" Then
                            ' CreditRemainingInHomeCurrency follows the same invariant-culture
                            ' decimal parse. A value given as "0" is still non-empty text, so it
                            ' is written as 0 rather than left out.
                            .Parameters.AddWithValue("@CreditRemainingInHomeCurrency", Convert.ToDecimal(oItem.CreditRemainingInHomeCurrency, CultureInfo.InvariantCulture))
                            sSQLCmd = sSQLCmd & ",CreditRemainingInHomeCurrency=@CreditRemainingInHomeCurrency"
                        End If

                        If oItem.Memo <> "" Then
                            ' Memo is bracketed as a column name, and its parameter is named
                            ' @FooMemo rather than after the column. The column text and the
                            ' parameter name must change together, in both the UPDATE and INSERT
                            ' branches.
                            .Parameters.AddWithValue("@FooMemo", oItem.Memo)
                            ' The column text "[Memo]" and the placeholder "@FooMemo" are appended
                            ' together inside this If, so they appear in the SET list as one pair.
                            sSQLCmd = sSQLCmd & ",[Memo]=@FooMemo"
                        End If

                        If oItem.CustomerMsgRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", oItem.CustomerMsgRef_ListID)
                            sSQLCmd = sSQLCmd & ",CustomerMsgRef_ListID=@CustomerMsgRef_ListID"
                        End If

                        If oItem.CustomerMsgRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", oItem.CustomerMsgRef_FullName)
                            sSQLCmd = sSQLCmd & ",CustomerMsgRef_FullName=@CustomerMsgRef_FullName"
                        End If

                        If oItem.IsToBePrinted <> "" Then
                            ' IsToBePrinted, IsToBeEmailed and IsTaxIncluded are each parsed on
                            ' their own. A bad value in any one of them, such as "Y", throws. The
                            ' UPDATE for the whole record is then skipped, including every field
                            ' already added to this command.
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(oItem.IsToBePrinted))
                            sSQLCmd = sSQLCmd & ",IsToBePrinted=@IsToBePrinted"
                        End If

                        If oItem.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(oItem.IsToBeEmailed))
                            sSQLCmd = sSQLCmd & ",IsToBeEmailed=@IsToBeEmailed"
                        End If

                        If oItem.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(oItem.IsTaxIncluded))
                            sSQLCmd = sSQLCmd & ",IsTaxIncluded=@IsTaxIncluded"
                        End If

                        ' The customer sales tax code pair follows the same independent
                        ' ListID/FullName pattern as the other references.
                        If oItem.CustSalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", oItem.CustSalesTaxCodeRef_ListID)
                            sSQLCmd = sSQLCmd & ",CustSalesTaxCodeRef_ListID=@CustSalesTaxCodeRef_ListID"
                        End If

                        If oItem.CustSalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", oItem.CustSalesTaxCodeRef_FullName)
                            sSQLCmd = sSQLCmd & ",CustSalesTaxCodeRef_FullName=@CustSalesTaxCodeRef_FullName"
                        End If

                        ' Other is passed through as text, with no parsing or length handling in
                        ' this code.
                        If oItem.Other <> "" Then
                            .Parameters.AddWithValue("@Other", oItem.Other)
                            sSQLCmd = sSQLCmd & ",Other=@Other"
                        End If

                        ' ExternalGUID is passed as text, not converted to a Guid, so AddWithValue
                        ' gives an NVarChar parameter. The braces and letter case of the incoming
                        ' text reach the column as they are.
                        If oItem.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", oItem.ExternalGUID)
                            sSQLCmd = sSQLCmd & ",ExternalGUID=@ExternalGUID"
                        End If

                        ' The fifteen custom fields are optional text columns, appended in number
                        ' order. Text of spaces counts as present, so a CustomField1 of "  "
                        ' overwrites the stored value with two spaces. Only a zero-length or
                        ' Nothing value is left out.
                        If oItem.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", oItem.CustomField1)
                            sSQLCmd = sSQLCmd & ",CustomField1=@CustomField1"
                        End If

                        If oItem.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", oItem.CustomField2)
                            sSQLCmd = sSQLCmd & ",CustomField2=@CustomField2"
                        End If

                        If oItem.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", oItem.CustomField3)
                            sSQLCmd = sSQLCmd & ",CustomField3=@CustomField3"
                        End If

                        If oItem.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", oItem.CustomField4)
                            sSQLCmd = sSQLCmd & ",CustomField4=@CustomField4"
                        End If

                        If oItem.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", oItem.CustomField5)
                            sSQLCmd = sSQLCmd & ",CustomField5=@CustomField5"
                        End If

                        If oItem.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", oItem.CustomField6)
                            sSQLCmd = sSQLCmd & ",CustomField6=@CustomField6"
                        End If

                        If oItem.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", oItem.CustomField7)
                            sSQLCmd = sSQLCmd & ",CustomField7=@CustomField7"
                        End If

                        If oItem.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", oItem.CustomField8)
                            sSQLCmd = sSQLCmd & ",CustomField8=@CustomField8"
                        End If

                        If oItem.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", oItem.CustomField9)
                            sSQLCmd = sSQLCmd & ",CustomField9=@CustomField9"
                        End If

                        If oItem.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", oItem.CustomField10)
                            sSQLCmd = sSQLCmd & ",CustomField10=@CustomField10"
                        End If

                        If oItem.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", oItem.CustomField11)
                            sSQLCmd = sSQLCmd & ",CustomField11=@CustomField11"
                        End If

                        If oItem.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", oItem.CustomField12)
                            sSQLCmd = sSQLCmd & ",CustomField12=@CustomField12"
                        End If

                        If oItem.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", oItem.CustomField13)
                            sSQLCmd = sSQLCmd & ",CustomField13=@CustomField13"
                        End If

                        If oItem.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", oItem.CustomField14)
                            sSQLCmd = sSQLCmd & ",CustomField14=@CustomField14"
                        End If

                        If oItem.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", oItem.CustomField15)
                            sSQLCmd = sSQLCmd & ",CustomField15=@CustomField15"
                        End If

                        ' LSData is written on every update, always as an empty string, whatever
                        ' the incoming record holds. The INSERT branch never names this column, so
                        ' new rows get whatever the table supplies for it.
                        .Parameters.AddWithValue("@LSData", "")
                        ' This entry is appended unconditionally, so the SET list is never empty.
                        ' A record whose other fields are all empty still ends up, after the
                        ' Replace, as "UPDATE creditmemo Set LSData=@LSData WHERE TxnID=@TxnID".
                        sSQLCmd = sSQLCmd & ",LSData=@LSData"
                        ' The search text includes the full prefix, so it can match only at the
                        ' very start of the statement. Parameter values are never part of sSQLCmd,
                        ' so a comma inside a field's value cannot be changed by this Replace.
                        sSQLCmd = sSQLCmd.Replace("UPDATE creditmemo Set ,", "UPDATE creditmemo Set ")

                        ' UserData is appended after the Replace. Its leading comma still never
                        ' follows "Set " directly, because LSData always comes before it in the
                        ' SET list.
                        If oItem.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", oItem.UserData)
                            sSQLCmd = sSQLCmd & ",UserData=@UserData"
                        End If

                        ' The WHERE clause must be appended after every SET column, since it is
                        ' plain text concatenated onto the end of the statement. It is always
                        ' added. This is the same TxnID the existence query above matched on.
                        .Parameters.AddWithValue("@TxnID", If(oItem.TxnID, ""))
                        ' The WHERE text begins with a space because the last SET entry ends in a
                        ' placeholder. Without that space the text would read "@UserDataWHERE",
                        ' which SQL Server would take as a single parameter name.
                        sSQLCmd = sSQLCmd & " WHERE TxnID=@TxnID"

                        ' CommandText is assigned only after the whole statement is built. The
                        ' parameter set and the placeholders in sSQLCmd come from the same If
                        ' blocks, so each placeholder has exactly one parameter.
                        .Connection = oConnSQL
                        ' CommandType.Text is already the SqlCommand default. Setting it here
                        ' marks sSQLCmd as plain SQL rather than a stored procedure name.
                        .CommandType = CommandType.Text
                        ' SqlClient binds parameters by name when the command runs. The order of
                        ' the AddWithValue calls above therefore has no effect on which value
                        ' reaches which placeholder.
                        .CommandText = sSQLCmd
                    End With
                    ' Dispose is called here after a successful execute, or in the Catch below
                    ' when the record fails.
                    commandSQL.ExecuteNonQuery()
                    ' After this Dispose, commandSQL still refers to the disposed object until the
                    ' next New. The Catch's IsNot Nothing test does not tell a live command from a
                    ' disposed one.
                    commandSQL.Dispose()

                    ' Counted only after ExecuteNonQuery returns. A record that fails inside the
                    ' Try is not counted. ExecuteNonQuery's affected-row count is not checked, so
                    ' an update that matches no row is still counted here.
                    gRowsUpdated = gRowsUpdated + 1

                Else
                    ' Both lists are cleared for each record, so columns from a previous record
                    ' cannot leak into this INSERT.
                    sSQLFields = ""
                    ' The INSERT rebuilds both lists from nothing. A record that took the UPDATE
                    ' branch earlier in the loop leaves nothing in them that this branch depends
                    ' on.
                    sSQLData = ""
                    'insert new main record into SQL
                    sSQLCmd = "INSERT INTO creditmemo ( "
                    ' A new SqlCommand is created rather than reusing the existence command, which
                    ' was disposed right after its count was read.
                    commandSQL = New SqlClient.SqlCommand
                    With commandSQL
                        .Parameters.Clear()

                        ' TxnID is the first INSERT column and is written without a leading comma,
                        ' like TimeCreated in the UPDATE. For a record with an empty TxnID, the
                        ' leading "," is trimmed from both lists when they are joined.
                        If oItem.TxnID <> "" Then
                            ' The UPDATE always uses TxnID in its WHERE, but the INSERT names
                            ' TxnID only when it is non-empty. A record with an empty TxnID is
                            ' inserted with no TxnID value supplied by this code.
                            .Parameters.AddWithValue("@TxnID", oItem.TxnID)
                            sSQLFields = sSQLFields & "TxnID"
                            ' With TxnID and TimeCreated present, sSQLFields becomes
                            ' "TxnID,TimeCreated" and sSQLData "@TxnID,@TimeCreated". Without
                            ' TxnID they are ",TimeCreated" and ",@TimeCreated", and the TrimStart
                            ' at the end turns them into "TimeCreated" and "@TimeCreated".
                            sSQLData = sSQLData & "@TxnID"
                        End If

                        ' An empty field is left out of the INSERT entirely, so the new row gets
                        ' whatever the table supplies for that column rather than an empty string.
                        If oItem.TimeCreated <> "" Then
                            ' Every field in the UPDATE's SET list except LSData has a counterpart
                            ' in this INSERT, with the same conversion. A field that parses in one
                            ' branch therefore parses in the other, and one that throws in one
                            ' also throws in the other.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(oItem.TimeCreated, CultureInfo.InvariantCulture))
                            sSQLFields = sSQLFields & ",TimeCreated"
                            sSQLData = sSQLData & ",@TimeCreated"
                        End If

                        If oItem.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(oItem.TimeModified, CultureInfo.InvariantCulture))
                            ' TimeModified is parsed in the same way as TimeCreated. Nothing here
                            ' checks that it is later than TimeCreated.
                            sSQLFields = sSQLFields & ",TimeModified"
                            sSQLData = sSQLData & ",@TimeModified"
                        End If

                        If oItem.EditSequence <> "" Then
                            ' EditSequence is stored as text in the INSERT as well, so the value
                            ' in a new row has exactly the form an UPDATE would later write over
                            ' it.
                            .Parameters.AddWithValue("@EditSequence", oItem.EditSequence)
                            sSQLFields = sSQLFields & ",EditSequence"
                            sSQLData = sSQLData & ",@EditSequence"
                        End If

                        If oItem.TxnNumber <> "" Then
                            ' The Integer.Parse rule is the same as in the UPDATE, so "42.0" fails
                            ' the INSERT just as it fails the UPDATE. Either way no row is written
                            ' for this record.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(oItem.TxnNumber))
                            sSQLFields = sSQLFields & ",TxnNumber"
                            sSQLData = sSQLData & ",@TxnNumber"
                        End If

                        If oItem.CustomerRef_ListID <> "" Then
                            ' ListID and FullName again enter the INSERT independently. A new row
                            ' can hold a customer ListID with nothing in the FullName column, or
                            ' the reverse.
                            .Parameters.AddWithValue("@CustomerRef_ListID", oItem.CustomerRef_ListID)
                            sSQLFields = sSQLFields & ",CustomerRef_ListID"
                            sSQLData = sSQLData & ",@CustomerRef_ListID"
                        End If

                        If oItem.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", oItem.CustomerRef_FullName)
                            sSQLFields = sSQLFields & ",CustomerRef_FullName"
                            sSQLData = sSQLData & ",@CustomerRef_FullName"
                        End If

                        If oItem.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", oItem.ClassRef_ListID)
                            sSQLFields = sSQLFields & ",ClassRef_ListID"
                            sSQLData = sSQLData & ",@ClassRef_ListID"
                        End If

                        If oItem.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", oItem.ClassRef_FullName)
                            sSQLFields = sSQLFields & ",ClassRef_FullName"
                            sSQLData = sSQLData & ",@ClassRef_FullName"
                        End If

                        If oItem.ARAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_ListID", oItem.ARAccountRef_ListID)
                            sSQLFields = sSQLFields & ",ARAccountRef_ListID"
                            sSQLData = sSQLData & ",@ARAccountRef_ListID"
                        End If

                        If oItem.ARAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_FullName", oItem.ARAccountRef_FullName)
                            sSQLFields = sSQLFields & ",ARAccountRef_FullName"
                            sSQLData = sSQLData & ",@ARAccountRef_FullName"
                        End If

                        If oItem.TemplateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", oItem.TemplateRef_ListID)
                            sSQLFields = sSQLFields & ",TemplateRef_ListID"
                            sSQLData = sSQLData & ",@TemplateRef_ListID"
                        End If

                        If oItem.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", oItem.TemplateRef_FullName)
                            sSQLFields = sSQLFields & ",TemplateRef_FullName"
                            sSQLData = sSQLData & ",@TemplateRef_FullName"
                        End If

                        If oItem.TxnDate <> "" Then
                            ' TxnDate uses the same invariant-culture parse here. A new row
                            ' therefore stores exactly the DateTime that an UPDATE for the same
                            ' text would store.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(oItem.TxnDate, CultureInfo.InvariantCulture))
                            sSQLFields = sSQLFields & ",TxnDate"
                            sSQLData = sSQLData & ",@TxnDate"
                        End If

                        If oItem.RefNumber <> "" Then
                            ' RefNumber is inserted as text with no trimming. Leading or trailing
                            ' spaces in the incoming value are kept in the new row.
                            .Parameters.AddWithValue("@RefNumber", oItem.RefNumber)
                            sSQLFields = sSQLFields & ",RefNumber"
                            sSQLData = sSQLData & ",@RefNumber"
                        End If

                        If oItem.BillAddress_Addr1 <> "" Then
                            ' The bill address columns are listed in the same order as in the
                            ' UPDATE. An address with only Addr1 and PostalCode adds
                            ' ",BillAddress_Addr1,BillAddress_PostalCode" to sSQLFields and the
                            ' two matching placeholders to sSQLData.
                            .Parameters.AddWithValue("@BillAddress_Addr1", oItem.BillAddress_Addr1)
                            sSQLFields = sSQLFields & ",BillAddress_Addr1"
                            sSQLData = sSQLData & ",@BillAddress_Addr1"
                        End If

                        If oItem.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", oItem.BillAddress_Addr2)
                            sSQLFields = sSQLFields & ",BillAddress_Addr2"
                            sSQLData = sSQLData & ",@BillAddress_Addr2"
                        End If

                        If oItem.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", oItem.BillAddress_Addr3)
                            sSQLFields = sSQLFields & ",BillAddress_Addr3"
                            sSQLData = sSQLData & ",@BillAddress_Addr3"
                        End If

                        If oItem.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", oItem.BillAddress_Addr4)
                            sSQLFields = sSQLFields & ",BillAddress_Addr4"
                            sSQLData = sSQLData & ",@BillAddress_Addr4"
                        End If

                        If oItem.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", oItem.BillAddress_Addr5)
                            sSQLFields = sSQLFields & ",BillAddress_Addr5"
                            sSQLData = sSQLData & ",@BillAddress_Addr5"
                        End If

                        If oItem.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", oItem.BillAddress_City)
                            sSQLFields = sSQLFields & ",BillAddress_City"
                            sSQLData = sSQLData & ",@BillAddress_City"
                        End If

                        If oItem.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", oItem.BillAddress_State)
                            sSQLFields = sSQLFields & ",BillAddress_State"
                            sSQLData = sSQLData & ",@BillAddress_State"
                        End If

                        If oItem.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", oItem.BillAddress_PostalCode)
                            sSQLFields = sSQLFields & ",BillAddress_PostalCode"
                            sSQLData = sSQLData & ",@BillAddress_PostalCode"
                        End If

                        If oItem.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", oItem.BillAddress_Country)
                            sSQLFields = sSQLFields & ",BillAddress_Country"
                            sSQLData = sSQLData & ",@BillAddress_Country"
                        End If

                        If oItem.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", oItem.BillAddress_Note)
                            sSQLFields = sSQLFields & ",BillAddress_Note"
                            sSQLData = sSQLData & ",@BillAddress_Note"
                        End If

                        If oItem.ShipAddress_Addr1 <> "" Then
                            ' The ship address block mirrors the bill address block field by
                            ' field. Each line's column name and placeholder are appended inside
                            ' the same If, which keeps the two lists aligned.
                            .Parameters.AddWithValue("@ShipAddress_Addr1", oItem.ShipAddress_Addr1)
                            sSQLFields = sSQLFields & ",ShipAddress_Addr1"
                            sSQLData = sSQLData & ",@ShipAddress_Addr1"
                        End If

                        If oItem.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", oItem.ShipAddress_Addr2)
                            sSQLFields = sSQLFields & ",ShipAddress_Addr2"
                            sSQLData = sSQLData & ",@ShipAddress_Addr2"
                        End If

                        If oItem.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", oItem.ShipAddress_Addr3)
                            sSQLFields = sSQLFields & ",ShipAddress_Addr3"
                            sSQLData = sSQLData & ",@ShipAddress_Addr3"
                        End If

                        If oItem.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", oItem.ShipAddress_Addr4)
                            sSQLFields = sSQLFields & ",ShipAddress_Addr4"
                            sSQLData = sSQLData & ",@ShipAddress_Addr4"
                        End If

                        If oItem.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", oItem.ShipAddress_Addr5)
                            sSQLFields = sSQLFields & ",ShipAddress_Addr5"
                            sSQLData = sSQLData & ",@ShipAddress_Addr5"
                        End If

                        If oItem.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", oItem.ShipAddress_City)
                            sSQLFields = sSQLFields & ",ShipAddress_City"
                            sSQLData = sSQLData & ",@ShipAddress_City"
                        End If

                        If oItem.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", oItem.ShipAddress_State)
                            sSQLFields = sSQLFields & ",ShipAddress_State"
                            sSQLData = sSQLData & ",@ShipAddress_State"
                        End If

                        If oItem.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", oItem.ShipAddress_PostalCode)
                            sSQLFields = sSQLFields & ",ShipAddress_PostalCode"
                            sSQLData = sSQLData & ",@ShipAddress_PostalCode"
                        End If

                        If oItem.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", oItem.ShipAddress_Country)
                            sSQLFields = sSQLFields & ",ShipAddress_Country"
                            sSQLData = sSQLData & ",@ShipAddress_Country"
                        End If

                        If oItem.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", oItem.ShipAddress_Note)
                            sSQLFields = sSQLFields & ",ShipAddress_Note"
                            sSQLData = sSQLData & ",@ShipAddress_Note"
                        End If

                        If oItem.IsPending <> "" Then
                            ' IsPending is converted by Convert.ToBoolean before insertion. "1" is
                            ' not accepted, so a record that sends its flag as "1" fails here
                            ' rather than inserting a true value.
                            .Parameters.AddWithValue("@IsPending", Convert.ToBoolean(oItem.IsPending))
                            sSQLFields = sSQLFields & ",IsPending"
                            sSQLData = sSQLData & ",@IsPending"
                        End If

                        If oItem.PONumber <> "" Then
                            .Parameters.AddWithValue("@PONumber", oItem.PONumber)
                            sSQLFields = sSQLFields & ",PONumber"
                            sSQLData = sSQLData & ",@PONumber"
                        End If

                        If oItem.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", oItem.TermsRef_ListID)
                            sSQLFields = sSQLFields & ",TermsRef_ListID"
                            sSQLData = sSQLData & ",@TermsRef_ListID"
                        End If

                        If oItem.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", oItem.TermsRef_FullName)
                            sSQLFields = sSQLFields & ",TermsRef_FullName"
                            sSQLData = sSQLData & ",@TermsRef_FullName"
                        End If

                        If oItem.DueDate <> "" Then
                            ' DueDate is left out of the INSERT when empty, so the new row's
                            ' DueDate is whatever the table provides for a missing column, not a
                            ' value computed from TxnDate or the terms.
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(oItem.DueDate, CultureInfo.InvariantCulture))
                            sSQLFields = sSQLFields & ",DueDate"
                            sSQLData = sSQLData & ",@DueDate"
                        End If

                        If oItem.SalesRepRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", oItem.SalesRepRef_ListID)
                            sSQLFields = sSQLFields & ",SalesRepRef_ListID"
                            sSQLData = sSQLData & ",@SalesRepRef_ListID"
                        End If

                        If oItem.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", oItem.SalesRepRef_FullName)
                            sSQLFields = sSQLFields & ",SalesRepRef_FullName"
                            sSQLData = sSQLData & ",@SalesRepRef_FullName"
                        End If

                        If oItem.FOB <> "" Then
                            .Parameters.AddWithValue("@FOB", oItem.FOB)
                            sSQLFields = sSQLFields & ",FOB"
                            sSQLData = sSQLData & ",@FOB"
                        End If

                        If oItem.ShipDate <> "" Then
                            .Parameters.AddWithValue("@ShipDate", Convert.ToDateTime(oItem.ShipDate, CultureInfo.InvariantCulture))
                            sSQLFields = sSQLFields & ",ShipDate"
                            sSQLData = sSQLData & ",@ShipDate"
                        End If

                        If oItem.ShipMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", oItem.ShipMethodRef_ListID)
                            sSQLFields = sSQLFields & ",ShipMethodRef_ListID"
                            sSQLData = sSQLData & ",@ShipMethodRef_ListID"
                        End If

                        If oItem.ShipMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", oItem.ShipMethodRef_FullName)
                            sSQLFields = sSQLFields & ",ShipMethodRef_FullName"
                            sSQLData = sSQLData & ",@ShipMethodRef_FullName"
                        End If

                        If oItem.Subtotal <> "" Then
                            ' Subtotal is inserted as a decimal parameter whose scale follows the
                            ' text. "12.50" arrives with two decimal places and "12.5" with one;
                            ' how SQL Server stores either depends on the column's own definition.
                            .Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(oItem.Subtotal, CultureInfo.InvariantCulture))
                            sSQLFields = sSQLFields & ",Subtotal"
                            sSQLData = sSQLData & ",@Subtotal"
                        End If

                        If oItem.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", oItem.ItemSalesTaxRef_ListID)
                            sSQLFields = sSQLFields & ",ItemSalesTaxRef_ListID"
                            sSQLData = sSQLData & ",@ItemSalesTaxRef_ListID"
                        End If

                        If oItem.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", oItem.ItemSalesTaxRef_FullName)
                            sSQLFields = sSQLFields & ",ItemSalesTaxRef_FullName"
                            sSQLData = sSQLData & ",@ItemSalesTaxRef_FullName"
                        End If

                        If oItem.SalesTaxPercentage <> "" Then
                            ' The percentage is inserted unscaled, matching the UPDATE, so a new
                            ' row and an updated row hold the same number for the same text.
                            .Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(oItem.SalesTaxPercentage, CultureInfo.InvariantCulture))
                            sSQLFields = sSQLFields & ",SalesTaxPercentage"
                            sSQLData = sSQLData & ",@SalesTaxPercentage"
                        End If

                        If oItem.SalesTaxTotal <> "" Then
                            .Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(oItem.SalesTaxTotal, CultureInfo.InvariantCulture))
                            sSQLFields = sSQLFields & ",SalesTaxTotal"
                            sSQLData = sSQLData & ",@SalesTaxTotal"
                        End If

                        If oItem.TotalAmount <> "" Then
                            ' TotalAmount in a new row is whatever the record carries. This method
                            ' computes no amount from other fields in either branch.
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(oItem.TotalAmount, CultureInfo.InvariantCulture))
                            sSQLFields = sSQLFields & ",TotalAmount"
                            sSQLData = sSQLData & ",@TotalAmount"
                        End If

                        If oItem.CreditRemaining <> "" Then
                            .Parameters.AddWithValue("@CreditRemaining", Convert.ToDecimal(oItem.CreditRemaining, CultureInfo.InvariantCulture))
                            sSQLFields = sSQLFields & ",CreditRemaining"
                            sSQLData = sSQLData & ",@CreditRemaining"
                        End If

                        If oItem.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", oItem.CurrencyRef_ListID)
                            sSQLFields = sSQLFields & ",CurrencyRef_ListID"
                            sSQLData = sSQLData & ",@CurrencyRef_ListID"
                        End If

                        If oItem.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", oItem.CurrencyRef_FullName)
                            sSQLFields = sSQLFields & ",CurrencyRef_FullName"
                            sSQLData = sSQLData & ",@CurrencyRef_FullName"
                        End If

                        If oItem.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(oItem.ExchangeRate, CultureInfo.InvariantCulture))
                            sSQLFields = sSQLFields & ",ExchangeRate"
                            sSQLData = sSQLData & ",@ExchangeRate"
                        End If

                        If oItem.CreditRemainingInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@CreditRemainingInHomeCurrency", Convert.ToDecimal(oItem.CreditRemainingInHomeCurrency, CultureInfo.InvariantCulture))
                            sSQLFields = sSQLFields & ",CreditRemainingInHomeCurrency"
                            sSQLData = sSQLData & ",@CreditRemainingInHomeCurrency"
                        End If

                        If oItem.Memo <> "" Then
                            ' The column "[Memo]" and the placeholder "@FooMemo" pair by position
                            ' in the two lists, not by name. That is why the placeholder can
                            ' differ from the column name without affecting which column receives
                            ' the value.
                            .Parameters.AddWithValue("@FooMemo", oItem.Memo)
                            sSQLFields = sSQLFields & ",[Memo]"
                            sSQLData = sSQLData & ",@FooMemo"
                        End If

                        If oItem.CustomerMsgRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", oItem.CustomerMsgRef_ListID)
                            sSQLFields = sSQLFields & ",CustomerMsgRef_ListID"
                            sSQLData = sSQLData & ",@CustomerMsgRef_ListID"
                        End If

                        If oItem.CustomerMsgRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", oItem.CustomerMsgRef_FullName)
                            sSQLFields = sSQLFields & ",CustomerMsgRef_FullName"
                            sSQLData = sSQLData & ",@CustomerMsgRef_FullName"
                        End If

                        If oItem.IsToBePrinted <> "" Then
                            ' IsToBePrinted, IsToBeEmailed and IsTaxIncluded are inserted as Bit
                            ' parameters. A flag that arrives empty is simply not listed, so the
                            ' new row's column gets whatever the table supplies.
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(oItem.IsToBePrinted))
                            sSQLFields = sSQLFields & ",IsToBePrinted"
                            sSQLData = sSQLData & ",@IsToBePrinted"
                        End If

                        If oItem.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(oItem.IsToBeEmailed))
                            sSQLFields = sSQLFields & ",IsToBeEmailed"
                            sSQLData = sSQLData & ",@IsToBeEmailed"
                        End If

                        If oItem.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(oItem.IsTaxIncluded))
                            sSQLFields = sSQLFields & ",IsTaxIncluded"
                            sSQLData = sSQLData & ",@IsTaxIncluded"
                        End If

                        If oItem.CustSalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", oItem.CustSalesTaxCodeRef_ListID)
                            sSQLFields = sSQLFields & ",CustSalesTaxCodeRef_ListID"
                            sSQLData = sSQLData & ",@CustSalesTaxCodeRef_ListID"
                        End If

                        If oItem.CustSalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", oItem.CustSalesTaxCodeRef_FullName)
                            sSQLFields = sSQLFields & ",CustSalesTaxCodeRef_FullName"
                            sSQLData = sSQLData & ",@CustSalesTaxCodeRef_FullName"
                        End If

                        If oItem.Other <> "" Then
                            .Parameters.AddWithValue("@Other", oItem.Other)
                            sSQLFields = sSQLFields & ",Other"
                            sSQLData = sSQLData & ",@Other"
                        End If

                        If oItem.ExternalGUID <> "" Then
                            ' ExternalGUID is inserted as text, so two different spellings of the
                            ' same GUID, for example upper case and lower case, are stored as
                            ' different strings.
                            .Parameters.AddWithValue("@ExternalGUID", oItem.ExternalGUID)
                            sSQLFields = sSQLFields & ",ExternalGUID"
                            sSQLData = sSQLData & ",@ExternalGUID"
                        End If

                        If oItem.CustomField1 <> "" Then
                            ' Custom fields in the INSERT are text. Text of spaces is inserted as
                            ' given, while a zero-length value leaves the column out of the
                            ' statement entirely.
                            .Parameters.AddWithValue("@CustomField1", oItem.CustomField1)
                            sSQLFields = sSQLFields & ",CustomField1"
                            sSQLData = sSQLData & ",@CustomField1"
                        End If

                        If oItem.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", oItem.CustomField2)
                            sSQLFields = sSQLFields & ",CustomField2"
                            sSQLData = sSQLData & ",@CustomField2"
                        End If

                        If oItem.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", oItem.CustomField3)
                            sSQLFields = sSQLFields & ",CustomField3"
                            sSQLData = sSQLData & ",@CustomField3"
                        End If

                        If oItem.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", oItem.CustomField4)
                            sSQLFields = sSQLFields & ",CustomField4"
                            sSQLData = sSQLData & ",@CustomField4"
                        End If

                        If oItem.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", oItem.CustomField5)
                            sSQLFields = sSQLFields & ",CustomField5"
                            sSQLData = sSQLData & ",@CustomField5"
                        End If

                        If oItem.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", oItem.CustomField6)
                            sSQLFields = sSQLFields & ",CustomField6"
                            sSQLData = sSQLData & ",@CustomField6"
                        End If

                        If oItem.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", oItem.CustomField7)
                            sSQLFields = sSQLFields & ",CustomField7"
                            sSQLData = sSQLData & ",@CustomField7"
                        End If

                        If oItem.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", oItem.CustomField8)
                            sSQLFields = sSQLFields & ",CustomField8"
                            sSQLData = sSQLData & ",@CustomField8"
                        End If

                        If oItem.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", oItem.CustomField9)
                            sSQLFields = sSQLFields & ",CustomField9"
                            sSQLData = sSQLData & ",@CustomField9"
                        End If

                        If oItem.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", oItem.CustomField10)
                            sSQLFields = sSQLFields & ",CustomField10"
                            sSQLData = sSQLData & ",@CustomField10"
                        End If

                        If oItem.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", oItem.CustomField11)
                            sSQLFields = sSQLFields & ",CustomField11"
                            sSQLData = sSQLData & ",@CustomField11"
                        End If

                        If oItem.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", oItem.CustomField12)
                            sSQLFields = sSQLFields & ",CustomField12"
                            sSQLData = sSQLData & ",@CustomField12"
                        End If

                        If oItem.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", oItem.CustomField13)
                            sSQLFields = sSQLFields & ",CustomField13"
                            sSQLData = sSQLData & ",@CustomField13"
                        End If

                        If oItem.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", oItem.CustomField14)
                            sSQLFields = sSQLFields & ",CustomField14"
                            sSQLData = sSQLData & ",@CustomField14"
                        End If

                        If oItem.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", oItem.CustomField15)
                            sSQLFields = sSQLFields & ",CustomField15"
                            sSQLData = sSQLData & ",@CustomField15"
                        End If


                        ' UserData is the last INSERT column, and LSData is never named in this
                        ' branch. A new row's LSData is therefore whatever the table supplies,
                        ' while the UPDATE branch always writes an empty string there.
                        If oItem.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", oItem.UserData)
                            sSQLFields = sSQLFields & ",UserData"
                            sSQLData = sSQLData & ",@UserData"
                        End If

                        ' Columns and placeholders are built in two separate strings, in the same
                        ' order, and pair up by position. For example, a record with only TxnID,
                        ' TxnNumber and Memo gives "INSERT INTO creditmemo (
                        ' TxnID,TxnNumber,[Memo] ) VALUES ( @TxnID,@TxnNumber,@FooMemo )". Any new
                        ' field must be appended to both strings inside the same If, or the pairs
                        ' shift.
                        sSQLCmd = sSQLCmd & sSQLFields.TrimStart(","c) & " ) VALUES ( " & sSQLData.TrimStart(","c) & " )"
                        ' The connection is attached only after the statement text is complete.
                        ' Nothing executes until ExecuteNonQuery, so a conversion that throws
                        ' earlier never reaches the database.
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sSQLCmd
                    End With
                    ' When the database rejects the INSERT, the SqlException goes to the Catch
                    ' below. gRowsAdded is then not incremented, and the loop carries on with the
                    ' next credit memo.
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()

                    ' Counted only after a successful ExecuteNonQuery. Failed inserts are recorded
                    ' through the Catch below instead.
                    gRowsAdded = gRowsAdded + 1

                End If


            Catch ex As Exception
                ' Disposing a SqlCommand that was already disposed does nothing more. This line
                ' can therefore run whether the failure came before or after the Dispose in the
                ' Try.
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                ' sSQLCmd holds only the part of the statement built before the failure, and
                ' placeholders instead of values. Suppose TxnNumber "4.5" fails in the UPDATE
                ' branch: the log shows the TxnID, then "UPDATE creditmemo Set " plus the SET
                ' entries appended before TxnNumber, then the FormatException message. A failure
                ' in the INSERT branch logs just "INSERT INTO creditmemo ( ", because its column
                ' lists join sSQLCmd only at the end.
                glog.LogEntry(gError, "Error Populating Sql Server db. TxnID:" & oItem.TxnID & ". " & sSQLCmd & " " & ex.Message, gMyName, False)
                ' NewError receives the table name and the exception message but not the SQL text.
                ' The statement text appears only in the glog entry written just before it.
                NewError(TableNameQB, "Populating Sql Server db", ex.Message, "", Nothing)
            End Try

        Next


        ' The child tables are written in a second pass over the whole list, after every credit
        ' memo has been attempted. This pass does not look at whether the main-row write for a
        ' credit memo failed, so its children are still written. If gSupportSubTablesPopulate is
        ' not True, only the creditmemo table is touched.
        If gSupportSubTablesPopulate = True Then

            '**** LinkedTxn table ****
            For Each oMain In _creditMemoList

                ' Count is read outside the Try, so each child list must be non-Nothing. A
                ' NullReferenceException here is not caught and leaves the method, with the
                ' remaining children unwritten. A credit memo with an empty list skips this
                ' block: only DeleteChildRecordFromDB is called for it, in the Else below, so any
                ' linkedtxnret rows already stored for that TxnID are removed.
                If oMain.linkedTxnList.Count > 0 Then

                    ' This Try covers one credit memo's whole linked-transaction list, from the
                    ' cancel check through the COMMIT. One failing child row therefore ends the
                    ' processing for all of that credit memo's rows, not just its own.
                    Try

                        ' In the child sections, cancellation is checked once per credit memo with
                        ' a non-empty list, not per child row. A cancel request during a long
                        ' child list takes effect only when the next parent is reached.
                        If gCancel = True Then
                            ' The cancel check comes before BEGIN TRANSACTION, so leaving here
                            ' never leaves a transaction open from this iteration. Main rows and
                            ' child rows committed for earlier credit memos stay in place.
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' DeleteChildRecordFromDB is called with the parent's TxnID before the
                        ' first insert for that parent. Keep it ahead of the loop below, so this
                        ' parent's rows are not written and then passed to that call. If the same
                        ' TxnID appears twice in _creditMemoList, the call runs again for the
                        ' second occurrence before its rows are inserted. The call and the
                        ' inserts of one credit memo run in one database transaction.
                        ExecSQLServerTxnText("BEGIN TRANSACTION")
                        DeleteChildRecordFromDB("linkedtxnret", oMain.TxnID)
                        ' StatusEvent is raised once per credit memo with a non-empty list, after
                        ' the BEGIN and the DeleteChildRecordFromDB call. A listener therefore
                        ' sees this text once for each such credit memo.
                        RaiseEvent StatusEvent("Sending to database: LinkedTxn")

                        ' counter_inner is declared inside the Try, so it starts again at 0 for
                        ' each credit memo.
                        Dim counter_inner As Long = 0
                        ' The total is read from Count before the loop. The loop does not change
                        ' the list, so when every row succeeds counter_inner ends equal to this
                        ' total.
                        Dim totalItems_inner As Long = oMain.linkedTxnList.Count
                        For Each oItem In oMain.linkedTxnList

                            ' The counter is 1-based. With 3 linked transactions, RecordEvent
                            ' receives (1, 3), then (2, 3), then (3, 3).
                            counter_inner = counter_inner + 1
                            ' The counter restarts at 1 for each credit memo, so RecordEvent
                            ' reports progress through one parent's children, not across the whole
                            ' pass. gRecordSent is not touched by any child section.
                            RaiseEvent RecordEvent(counter_inner, totalItems_inner)

                            ' Both lists are reset for each child row, so each INSERT lists only
                            ' that row's non-empty columns. Two rows of the same credit memo can
                            ' name different columns.
                            sSQLFields = ""
                            sSQLData = ""
                            ' sSQLCmd holds only the table prefix until the end of the column
                            ' loop. A failed conversion in a child row therefore logs just "INSERT
                            ' INTO linkedtxnret ( " plus the error message.
                            sSQLCmd = "INSERT INTO linkedtxnret ( "
                            ' Each child row gets its own SqlCommand, which is disposed right
                            ' after it executes. Parameter names such as @TxnID can therefore be
                            ' reused from row to row without clashing.
                            commandSQL = New SqlClient.SqlCommand
                            With commandSQL
                                .Parameters.Clear()

                                ' TxnID is the first column and carries no leading comma. For a
                                ' linked transaction with an empty TxnID, the leading "," is
                                ' trimmed from both lists when they are joined.
                                If oItem.TxnID <> "" Then
                                    ' This TxnID is the linked transaction's own value, taken from
                                    ' the child object. oMain.TxnID is passed only to
                                    ' DeleteChildRecordFromDB and is never written by this INSERT.
                                    .Parameters.AddWithValue("@TxnID", oItem.TxnID)
                                    sSQLFields = sSQLFields & "TxnID"
                                    sSQLData = sSQLData & "@TxnID"
                                End If

                                ' TxnType is stored as text with no check against any list of
                                ' known types.
                                If oItem.TxnType <> "" Then
                                    .Parameters.AddWithValue("@TxnType", oItem.TxnType)
                                    sSQLFields = sSQLFields & ",TxnType"
                                    sSQLData = sSQLData & ",@TxnType"
                                End If

                                If oItem.TxnDate <> "" Then
                                    ' The linked transaction's date is parsed with the same
                                    ' invariant-culture rules as the credit memo's own dates.
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(oItem.TxnDate, CultureInfo.InvariantCulture))
                                    sSQLFields = sSQLFields & ",TxnDate"
                                    sSQLData = sSQLData & ",@TxnDate"
                                End If

                                ' RefNumber for a linked transaction stays text, so leading zeros
                                ' are kept.
                                If oItem.RefNumber <> "" Then
                                    .Parameters.AddWithValue("@RefNumber", oItem.RefNumber)
                                    sSQLFields = sSQLFields & ",RefNumber"
                                    sSQLData = sSQLData & ",@RefNumber"
                                End If

                                ' LinkType is text written as received.
                                If oItem.LinkType <> "" Then
                                    .Parameters.AddWithValue("@LinkType", oItem.LinkType)
                                    sSQLFields = sSQLFields & ",LinkType"
                                    sSQLData = sSQLData & ",@LinkType"
                                End If

                                ' The sign is kept: "-25.00" parses to -25.00, which is what the
                                ' row stores.
                                If oItem.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(oItem.Amount, CultureInfo.InvariantCulture))
                                    sSQLFields = sSQLFields & ",Amount"
                                    sSQLData = sSQLData & ",@Amount"
                                End If

                                ' PARENT_IDKEY is copied from the child object as given. This
                                ' method never fills it in from oMain.TxnID. If it is empty, the
                                ' column is left out of the insert.
                                If oItem.PARENT_IDKEY <> "" Then
                                    ' When PARENT_IDKEY is empty, the row is inserted without it,
                                    ' like any other empty field.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", oItem.PARENT_IDKEY)
                                    sSQLFields = sSQLFields & ",PARENT_IDKEY"
                                    sSQLData = sSQLData & ",@PARENT_IDKEY"
                                End If

                                ' CStr converts SeqNum to text for the emptiness test whatever its
                                ' declared type. Integer.Parse then receives it through the
                                ' implicit conversion that Option Strict Off allows. A SeqNum that
                                ' is not a plain integer, such as "1.5", throws here and ends this
                                ' parent's inserts through the Catch.
                                If CStr(oItem.SeqNum) <> "" Then
                                    ' A SeqNum of "0" is non-empty text, so it parses to 0 and is
                                    ' written. Only an empty CStr result leaves the column out.
                                    .Parameters.AddWithValue("@SeqNum", Integer.Parse(oItem.SeqNum))
                                    sSQLFields = sSQLFields & ",SeqNum"
                                    sSQLData = sSQLData & ",@SeqNum"
                                End If


                                ' The column and placeholder strings pair up by position, as in
                                ' the main INSERT. For example, TxnID, TxnType and Amount give "(
                                ' TxnID,TxnType,Amount ) VALUES ( @TxnID,@TxnType,@Amount )".
                                sSQLCmd = sSQLCmd & sSQLFields.TrimStart(","c) & " ) VALUES ( " & sSQLData.TrimStart(","c) & " )"
                                ' The command is given oConnSQL only now, after every parameter
                                ' has been added. This is the same connection the BEGIN
                                ' TRANSACTION text was sent through.
                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = sSQLCmd
                            End With
                            ' An exception here jumps straight to the Catch. Rows from earlier
                            ' iterations of this inner loop are not yet committed at that point.
                            commandSQL.ExecuteNonQuery()
                            commandSQL.Dispose()

                        Next
                        ' COMMIT is sent only after every linked transaction of this credit memo
                        ' has been inserted. With 3 rows where the third fails, no COMMIT is sent
                        ' and the Catch runs instead.
                        ExecSQLServerTxnText("COMMIT TRANSACTION")

                    Catch ex As Exception
                        ' commandSQL may hold the child command that failed or one already
                        ' disposed. A second Dispose has no further effect, so the Catch can call
                        ' it in either case.
                        If commandSQL IsNot Nothing Then commandSQL.Dispose()
                        ' The rollback runs before logging, so the log entry is written after this
                        ' credit memo's child work has been undone.
                        RollbackSQLServerTxn()
                        ' There is one Catch per credit memo, and it wraps the call above and all
                        ' of that parent's inserts. A failure on one child row skips the rest of
                        ' that parent's children, and the call and the rows inserted before it are
                        ' rolled back. The loop then continues with the next credit memo.
                        glog.LogEntry(gError, "Error Populating Sql Server db. TxnID:" & oMain.TxnID & ". " & sSQLCmd & " " & ex.Message, gMyName, False)
                        ' The TxnID passed to the log is the parent credit memo's, so a failure
                        ' caused by one linked transaction is reported under its credit memo.
                        NewError(TableNameQB, "Populating Sql Server db", ex.Message, "", Nothing)
                    End Try

                Else
                    ' This call runs outside any Try and outside a BEGIN/COMMIT pair. An exception
                    ' from it is not caught in this method and ends SQLServerPopulate.
                    DeleteChildRecordFromDB("linkedtxnret", oMain.TxnID)
                End If

            Next

            '**** CreditMemoLineRet table ****
            For Each oMain In _creditMemoList

                ' This section follows the same gate, call and insert pattern as the linked
                ' transactions. A credit memo with no lines only has its stored
                ' creditmemolineret rows removed, by the DeleteChildRecordFromDB call in the Else
                ' below.
                If oMain.creditMemoLineRetList.Count > 0 Then

                    ' Like the linked-transaction Try, this one wraps one credit memo's line list,
                    ' and a failure on one line ends that credit memo's lines.
                    Try

                        ' The cancel check comes before BEGIN TRANSACTION here too, so a cancel
                        ' between credit memos leaves no open transaction from this section.
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' Called with the credit memo's TxnID, before any line insert for that
                        ' credit memo, and before the group section below adds its nested lines to
                        ' the same table. The call and the inserts run in one database
                        ' transaction.
                        ExecSQLServerTxnText("BEGIN TRANSACTION")
                        ' The DeleteChildRecordFromDB call keyed by oMain.TxnID runs once per
                        ' credit memo that has standalone lines. It runs before the first line
                        ' insert for that credit memo.
                        DeleteChildRecordFromDB("creditmemolineret", oMain.TxnID)
                        ' This status text appears once for each credit memo that has standalone
                        ' lines, not once per line.
                        RaiseEvent StatusEvent("Sending to database: CreditMemoLineRet")

                        ' As in the linked section, the counter is scoped to one credit memo.
                        ' RecordEvent reports, say, (2, 5) for the second of five lines.
                        Dim counter_inner As Long = 0
                        Dim totalItems_inner As Long = oMain.creditMemoLineRetList.Count
                        For Each oItem In oMain.creditMemoLineRetList

                            ' The counter is increased before the insert, so RecordEvent reports a
                            ' line as reached even if its insert then fails.
                            counter_inner = counter_inner + 1
                            RaiseEvent RecordEvent(counter_inner, totalItems_inner)

                            ' Column lists are rebuilt for each line, so lines with different
                            ' optional fields produce INSERTs of different lengths.
                            sSQLFields = ""
                            sSQLData = ""
                            sSQLCmd = "INSERT INTO creditmemolineret ( "
                            ' A fresh command per line keeps one line's parameters out of the next
                            ' line's statement.
                            commandSQL = New SqlClient.SqlCommand
                            With commandSQL
                                .Parameters.Clear()

                                ' TxnLineID is the first column with no leading comma, as with TxnID
                                ' in the other inserts.
                                If oItem.TxnLineID <> "" Then
                                    ' The line's own TxnLineID is written when present. The credit
                                    ' memo's TxnID is not a column of this INSERT.
                                    .Parameters.AddWithValue("@TxnLineID", oItem.TxnLineID)
                                    sSQLFields = sSQLFields & "TxnLineID"
                                    sSQLData = sSQLData & "@TxnLineID"
                                End If

                                ' The item reference pair is written independently, like every
                                ' other ListID/FullName pair in this method.
                                If oItem.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", oItem.ItemRef_ListID)
                                    sSQLFields = sSQLFields & ",ItemRef_ListID"
                                    sSQLData = sSQLData & ",@ItemRef_ListID"
                                End If

                                If oItem.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", oItem.ItemRef_FullName)
                                    sSQLFields = sSQLFields & ",ItemRef_FullName"
                                    sSQLData = sSQLData & ",@ItemRef_FullName"
                                End If

                                ' The description travels as a parameter and never becomes part of
                                ' the SQL text. Line breaks or quotes inside it are stored as
                                ' received.
                                If oItem.Desc <> "" Then
                                    ' Desc is a T-SQL reserved keyword, so the column name must
                                    ' stay bracketed or the statement fails to parse. The
                                    ' parameter name @FooDesc is kept separate from the column
                                    ' name, and both must stay in step with the AddWithValue call
                                    ' above.
                                    .Parameters.AddWithValue("@FooDesc", oItem.Desc)
                                    sSQLFields = sSQLFields & ",[Desc]"
                                    sSQLData = sSQLData & ",@FooDesc"
                                End If

                                If oItem.Quantity <> "" Then
                                    ' Quantity is a decimal, so "2" gives 2, "0.5" gives 0.5 and
                                    ' "-1" gives -1. Each is stored as parsed.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(oItem.Quantity, CultureInfo.InvariantCulture))
                                    sSQLFields = sSQLFields & ",Quantity"
                                    sSQLData = sSQLData & ",@Quantity"
                                End If

                                If oItem.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", oItem.UnitOfMeasure)
                                    sSQLFields = sSQLFields & ",UnitOfMeasure"
                                    sSQLData = sSQLData & ",@UnitOfMeasure"
                                End If

                                If oItem.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", oItem.OverrideUOMSetRef_ListID)
                                    sSQLFields = sSQLFields & ",OverrideUOMSetRef_ListID"
                                    sSQLData = sSQLData & ",@OverrideUOMSetRef_ListID"
                                End If

                                If oItem.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", oItem.OverrideUOMSetRef_FullName)
                                    sSQLFields = sSQLFields & ",OverrideUOMSetRef_FullName"
                                    sSQLData = sSQLData & ",@OverrideUOMSetRef_FullName"
                                End If

                                ' Rate and RatePercent are independent optional columns. When both
                                ' are present, both are written, and neither is derived from the
                                ' other.
                                If oItem.Rate <> "" Then
                                    .Parameters.AddWithValue("@Rate", Convert.ToDecimal(oItem.Rate, CultureInfo.InvariantCulture))
                                    sSQLFields = sSQLFields & ",Rate"
                                    sSQLData = sSQLData & ",@Rate"
                                End If

                                If oItem.RatePercent <> "" Then
                                    .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(oItem.RatePercent, CultureInfo.InvariantCulture))
                                    sSQLFields = sSQLFields & ",RatePercent"
                                    sSQLData = sSQLData & ",@RatePercent"
                                End If

                                If oItem.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", oItem.ClassRef_ListID)
                                    sSQLFields = sSQLFields & ",ClassRef_ListID"
                                    sSQLData = sSQLData & ",@ClassRef_ListID"
                                End If

                                If oItem.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", oItem.ClassRef_FullName)
                                    sSQLFields = sSQLFields & ",ClassRef_FullName"
                                    sSQLData = sSQLData & ",@ClassRef_FullName"
                                End If

                                ' Amount is not computed from Quantity and Rate. With Quantity
                                ' "2", Rate "10" and Amount "25", the stored Amount is 25.
                                If oItem.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(oItem.Amount, CultureInfo.InvariantCulture))
                                    sSQLFields = sSQLFields & ",Amount"
                                    sSQLData = sSQLData & ",@Amount"
                                End If

                                ' TaxAmount is parsed as a decimal on its own and is not checked
                                ' against Amount or any tax percentage.
                                If oItem.TaxAmount <> "" Then
                                    .Parameters.AddWithValue("@TaxAmount", Convert.ToDecimal(oItem.TaxAmount, CultureInfo.InvariantCulture))
                                    sSQLFields = sSQLFields & ",TaxAmount"
                                    sSQLData = sSQLData & ",@TaxAmount"
                                End If

                                ' The inventory site and site location references are two separate
                                ' ListID/FullName pairs. Each of the four columns is optional.
                                If oItem.InvSiteRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", oItem.InvSiteRef_ListID)
                                    sSQLFields = sSQLFields & ",InvSiteRef_ListID"
                                    sSQLData = sSQLData & ",@InvSiteRef_ListID"
                                End If

                                If oItem.InvSiteRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", oItem.InvSiteRef_FullName)
                                    sSQLFields = sSQLFields & ",InvSiteRef_FullName"
                                    sSQLData = sSQLData & ",@InvSiteRef_FullName"
                                End If

                                If oItem.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", oItem.InvSiteLocRef_ListID)
                                    sSQLFields = sSQLFields & ",InvSiteLocRef_ListID"
                                    sSQLData = sSQLData & ",@InvSiteLocRef_ListID"
                                End If

                                If oItem.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", oItem.InvSiteLocRef_FullName)
                                    sSQLFields = sSQLFields & ",InvSiteLocRef_FullName"
                                    sSQLData = sSQLData & ",@InvSiteLocRef_FullName"
                                End If

                                ' SerialNumber and LotNumber are stored as text, so values with
                                ' leading zeros or letters are kept exactly.
                                If oItem.SerialNumber <> "" Then
                                    .Parameters.AddWithValue("@SerialNumber", oItem.SerialNumber)
                                    sSQLFields = sSQLFields & ",SerialNumber"
                                    sSQLData = sSQLData & ",@SerialNumber"
                                End If

                                If oItem.LotNumber <> "" Then
                                    .Parameters.AddWithValue("@LotNumber", oItem.LotNumber)
                                    sSQLFields = sSQLFields & ",LotNumber"
                                    sSQLData = sSQLData & ",@LotNumber"
                                End If

                                ' ServiceDate on a line is parsed with the same invariant-culture
                                ' rules as the credit memo's dates.
                                If oItem.ServiceDate <> "" Then
                                    .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(oItem.ServiceDate, CultureInfo.InvariantCulture))
                                    sSQLFields = sSQLFields & ",ServiceDate"
                                    sSQLData = sSQLData & ",@ServiceDate"
                                End If

                                If oItem.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", oItem.SalesTaxCodeRef_ListID)
                                    sSQLFields = sSQLFields & ",SalesTaxCodeRef_ListID"
                                    sSQLData = sSQLData & ",@SalesTaxCodeRef_ListID"
                                End If

                                If oItem.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", oItem.SalesTaxCodeRef_FullName)
                                    sSQLFields = sSQLFields & ",SalesTaxCodeRef_FullName"
                                    sSQLData = sSQLData & ",@SalesTaxCodeRef_FullName"
                                End If

                                ' IsTaxable accepts only "True" or "False" text. A value such as
                                ' "1" throws and ends this credit memo's line inserts.
                                If oItem.IsTaxable <> "" Then
                                    .Parameters.AddWithValue("@IsTaxable", Convert.ToBoolean(oItem.IsTaxable))
                                    sSQLFields = sSQLFields & ",IsTaxable"
                                    sSQLData = sSQLData & ",@IsTaxable"
                                End If

                                ' Other1 and Other2 are free-text columns written without
                                ' conversion.
                                If oItem.Other1 <> "" Then
                                    .Parameters.AddWithValue("@Other1", oItem.Other1)
                                    sSQLFields = sSQLFields & ",Other1"
                                    sSQLData = sSQLData & ",@Other1"
                                End If

                                If oItem.Other2 <> "" Then
                                    .Parameters.AddWithValue("@Other2", oItem.Other2)
                                    sSQLFields = sSQLFields & ",Other2"
                                    sSQLData = sSQLData & ",@Other2"
                                End If

                                ' The card number is text, so it is written as received and any
                                ' leading zeros stay.
                                If oItem.CCTII_CreditCardNumber <> "" Then
                                    .Parameters.AddWithValue("@CCTII_CreditCardNumber", oItem.CCTII_CreditCardNumber)
                                    sSQLFields = sSQLFields & ",CCTII_CreditCardNumber"
                                    sSQLData = sSQLData & ",@CCTII_CreditCardNumber"
                                End If

                                If oItem.CCTII_ExpirationMonth <> "" Then
                                    ' The expiration month and year must be integer text. Any
                                    ' other form throws and skips the rest of this credit memo's
                                    ' lines.
                                    .Parameters.AddWithValue("@CCTII_ExpirationMonth", Integer.Parse(oItem.CCTII_ExpirationMonth))
                                    ' Parsing to Integer drops leading zeros: a month of "07" is
                                    ' written as 7, and a year of "2030" as 2030.
                                    sSQLFields = sSQLFields & ",CCTII_ExpirationMonth"
                                    sSQLData = sSQLData & ",@CCTII_ExpirationMonth"
                                End If

                                If oItem.CCTII_ExpirationYear <> "" Then
                                    .Parameters.AddWithValue("@CCTII_ExpirationYear", Integer.Parse(oItem.CCTII_ExpirationYear))
                                    sSQLFields = sSQLFields & ",CCTII_ExpirationYear"
                                    sSQLData = sSQLData & ",@CCTII_ExpirationYear"
                                End If

                                If oItem.CCTII_NameOnCard <> "" Then
                                    .Parameters.AddWithValue("@CCTII_NameOnCard", oItem.CCTII_NameOnCard)
                                    sSQLFields = sSQLFields & ",CCTII_NameOnCard"
                                    sSQLData = sSQLData & ",@CCTII_NameOnCard"
                                End If

                                If oItem.CCTII_CreditCardAddress <> "" Then
                                    .Parameters.AddWithValue("@CCTII_CreditCardAddress", oItem.CCTII_CreditCardAddress)
                                    sSQLFields = sSQLFields & ",CCTII_CreditCardAddress"
                                    sSQLData = sSQLData & ",@CCTII_CreditCardAddress"
                                End If

                                If oItem.CCTII_CreditCardPostalCode <> "" Then
                                    .Parameters.AddWithValue("@CCTII_CreditCardPostalCode", oItem.CCTII_CreditCardPostalCode)
                                    sSQLFields = sSQLFields & ",CCTII_CreditCardPostalCode"
                                    sSQLData = sSQLData & ",@CCTII_CreditCardPostalCode"
                                End If

                                If oItem.CCTII_CommercialCardCode <> "" Then
                                    .Parameters.AddWithValue("@CCTII_CommercialCardCode", oItem.CCTII_CommercialCardCode)
                                    sSQLFields = sSQLFields & ",CCTII_CommercialCardCode"
                                    sSQLData = sSQLData & ",@CCTII_CommercialCardCode"
                                End If

                                If oItem.CCTII_TransactionMode <> "" Then
                                    .Parameters.AddWithValue("@CCTII_TransactionMode", oItem.CCTII_TransactionMode)
                                    sSQLFields = sSQLFields & ",CCTII_TransactionMode"
                                    sSQLData = sSQLData & ",@CCTII_TransactionMode"
                                End If

                                If oItem.CCTII_CreditCardTxnType <> "" Then
                                    .Parameters.AddWithValue("@CCTII_CreditCardTxnType", oItem.CCTII_CreditCardTxnType)
                                    sSQLFields = sSQLFields & ",CCTII_CreditCardTxnType"
                                    sSQLData = sSQLData & ",@CCTII_CreditCardTxnType"
                                End If

                                ' The result code must be integer text. "0" parses to 0, and a
                                ' value such as "OK" throws.
                                If oItem.CCTRI_ResultCode <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_ResultCode", Integer.Parse(oItem.CCTRI_ResultCode))
                                    sSQLFields = sSQLFields & ",CCTRI_ResultCode"
                                    sSQLData = sSQLData & ",@CCTRI_ResultCode"
                                End If

                                If oItem.CCTRI_ResultMessage <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_ResultMessage", oItem.CCTRI_ResultMessage)
                                    sSQLFields = sSQLFields & ",CCTRI_ResultMessage"
                                    sSQLData = sSQLData & ",@CCTRI_ResultMessage"
                                End If

                                If oItem.CCTRI_CreditCardTransID <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_CreditCardTransID", oItem.CCTRI_CreditCardTransID)
                                    sSQLFields = sSQLFields & ",CCTRI_CreditCardTransID"
                                    sSQLData = sSQLData & ",@CCTRI_CreditCardTransID"
                                End If

                                If oItem.CCTRI_MerchantAccountNumber <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", oItem.CCTRI_MerchantAccountNumber)
                                    sSQLFields = sSQLFields & ",CCTRI_MerchantAccountNumber"
                                    sSQLData = sSQLData & ",@CCTRI_MerchantAccountNumber"
                                End If

                                If oItem.CCTRI_AuthorizationCode <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_AuthorizationCode", oItem.CCTRI_AuthorizationCode)
                                    sSQLFields = sSQLFields & ",CCTRI_AuthorizationCode"
                                    sSQLData = sSQLData & ",@CCTRI_AuthorizationCode"
                                End If

                                If oItem.CCTRI_AVSStreet <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_AVSStreet", oItem.CCTRI_AVSStreet)
                                    sSQLFields = sSQLFields & ",CCTRI_AVSStreet"
                                    sSQLData = sSQLData & ",@CCTRI_AVSStreet"
                                End If

                                If oItem.CCTRI_AVSZip <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_AVSZip", oItem.CCTRI_AVSZip)
                                    sSQLFields = sSQLFields & ",CCTRI_AVSZip"
                                    sSQLData = sSQLData & ",@CCTRI_AVSZip"
                                End If

                                If oItem.CCTRI_CardSecurityCodeMatch <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", oItem.CCTRI_CardSecurityCodeMatch)
                                    sSQLFields = sSQLFields & ",CCTRI_CardSecurityCodeMatch"
                                    sSQLData = sSQLData & ",@CCTRI_CardSecurityCodeMatch"
                                End If

                                If oItem.CCTRI_ReconBatchID <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_ReconBatchID", oItem.CCTRI_ReconBatchID)
                                    sSQLFields = sSQLFields & ",CCTRI_ReconBatchID"
                                    sSQLData = sSQLData & ",@CCTRI_ReconBatchID"
                                End If

                                If oItem.CCTRI_PaymentGroupingCode <> "" Then
                                    ' The payment grouping code is parsed as an Int32. Text
                                    ' outside the integer form throws and ends this credit memo's
                                    ' line inserts.
                                    .Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Integer.Parse(oItem.CCTRI_PaymentGroupingCode))
                                    sSQLFields = sSQLFields & ",CCTRI_PaymentGroupingCode"
                                    sSQLData = sSQLData & ",@CCTRI_PaymentGroupingCode"
                                End If

                                If oItem.CCTRI_PaymentStatus <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_PaymentStatus", oItem.CCTRI_PaymentStatus)
                                    sSQLFields = sSQLFields & ",CCTRI_PaymentStatus"
                                    sSQLData = sSQLData & ",@CCTRI_PaymentStatus"
                                End If

                                If oItem.CCTRI_TxnAuthorizationTime <> "" Then
                                    ' This authorization time is converted with the same culture
                                    ' and offset rules as the main record's dates.
                                    .Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(oItem.CCTRI_TxnAuthorizationTime, CultureInfo.InvariantCulture))
                                    sSQLFields = sSQLFields & ",CCTRI_TxnAuthorizationTime"
                                    sSQLData = sSQLData & ",@CCTRI_TxnAuthorizationTime"
                                End If

                                If oItem.CCTRI_TxnAuthorizationStamp <> "" Then
                                    ' The authorization stamp is parsed as an Int32, so text above
                                    ' 2147483647 throws an OverflowException and skips the rest of
                                    ' this credit memo's lines.
                                    .Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Integer.Parse(oItem.CCTRI_TxnAuthorizationStamp))
                                    sSQLFields = sSQLFields & ",CCTRI_TxnAuthorizationStamp"
                                    sSQLData = sSQLData & ",@CCTRI_TxnAuthorizationStamp"
                                End If

                                ' The client transaction ID is text and is written without
                                ' conversion.
                                If oItem.CCTRI_ClientTransID <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_ClientTransID", oItem.CCTRI_ClientTransID)
                                    sSQLFields = sSQLFields & ",CCTRI_ClientTransID"
                                    sSQLData = sSQLData & ",@CCTRI_ClientTransID"
                                End If

                                ' The line's fifteen custom fields follow the same rule as the
                                ' credit memo's: text of spaces is written, and a zero-length
                                ' value is left out.
                                If oItem.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", oItem.CustomField1)
                                    sSQLFields = sSQLFields & ",CustomField1"
                                    sSQLData = sSQLData & ",@CustomField1"
                                End If

                                If oItem.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", oItem.CustomField2)
                                    sSQLFields = sSQLFields & ",CustomField2"
                                    sSQLData = sSQLData & ",@CustomField2"
                                End If

                                If oItem.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", oItem.CustomField3)
                                    sSQLFields = sSQLFields & ",CustomField3"
                                    sSQLData = sSQLData & ",@CustomField3"
                                End If

                                If oItem.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", oItem.CustomField4)
                                    sSQLFields = sSQLFields & ",CustomField4"
                                    sSQLData = sSQLData & ",@CustomField4"
                                End If

                                If oItem.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", oItem.CustomField5)
                                    sSQLFields = sSQLFields & ",CustomField5"
                                    sSQLData = sSQLData & ",@CustomField5"
                                End If

                                If oItem.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", oItem.CustomField6)
                                    sSQLFields = sSQLFields & ",CustomField6"
                                    sSQLData = sSQLData & ",@CustomField6"
                                End If

                                If oItem.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", oItem.CustomField7)
                                    sSQLFields = sSQLFields & ",CustomField7"
                                    sSQLData = sSQLData & ",@CustomField7"
                                End If

                                If oItem.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", oItem.CustomField8)
                                    sSQLFields = sSQLFields & ",CustomField8"
                                    sSQLData = sSQLData & ",@CustomField8"
                                End If

                                If oItem.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", oItem.CustomField9)
                                    sSQLFields = sSQLFields & ",CustomField9"
                                    sSQLData = sSQLData & ",@CustomField9"
                                End If

                                If oItem.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", oItem.CustomField10)
                                    sSQLFields = sSQLFields & ",CustomField10"
                                    sSQLData = sSQLData & ",@CustomField10"
                                End If

                                If oItem.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", oItem.CustomField11)
                                    sSQLFields = sSQLFields & ",CustomField11"
                                    sSQLData = sSQLData & ",@CustomField11"
                                End If

                                If oItem.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", oItem.CustomField12)
                                    sSQLFields = sSQLFields & ",CustomField12"
                                    sSQLData = sSQLData & ",@CustomField12"
                                End If

                                If oItem.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", oItem.CustomField13)
                                    sSQLFields = sSQLFields & ",CustomField13"
                                    sSQLData = sSQLData & ",@CustomField13"
                                End If

                                If oItem.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", oItem.CustomField14)
                                    sSQLFields = sSQLFields & ",CustomField14"
                                    sSQLData = sSQLData & ",@CustomField14"
                                End If

                                If oItem.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", oItem.CustomField15)
                                    sSQLFields = sSQLFields & ",CustomField15"
                                    sSQLData = sSQLData & ",@CustomField15"
                                End If

                                ' PARENT_IDKEY is taken from the line object. It is not filled in
                                ' from oMain.TxnID.
                                If oItem.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", oItem.PARENT_IDKEY)
                                    sSQLFields = sSQLFields & ",PARENT_IDKEY"
                                    sSQLData = sSQLData & ",@PARENT_IDKEY"
                                End If

                                ' GroupPARENT_IDKEY, like PARENT_IDKEY, is stored exactly as it is
                                ' held on the child object, and is omitted when empty.
                                If oItem.GroupPARENT_IDKEY <> "" Then
                                    ' GroupPARENT_IDKEY is added only when the line carries one,
                                    ' so standalone lines normally list no such column.
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", oItem.GroupPARENT_IDKEY)
                                    sSQLFields = sSQLFields & ",GroupPARENT_IDKEY"
                                    sSQLData = sSQLData & ",@GroupPARENT_IDKEY"
                                End If

                                ' SeqNum goes through the same CStr test and Integer.Parse here as
                                ' in the linked transactions.
                                If CStr(oItem.SeqNum) <> "" Then
                                    .Parameters.AddWithValue("@SeqNum", Integer.Parse(oItem.SeqNum))
                                    sSQLFields = sSQLFields & ",SeqNum"
                                    sSQLData = sSQLData & ",@SeqNum"
                                End If


                                ' Columns and placeholders line up by position. The card, result
                                ' and custom fields are all optional, so the statement's length
                                ' varies with how many fields the line carries.
                                sSQLCmd = sSQLCmd & sSQLFields.TrimStart(","c) & " ) VALUES ( " & sSQLData.TrimStart(","c) & " )"
                                ' The connection is attached at the end, as in every other INSERT
                                ' in this method.
                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = sSQLCmd
                            End With
                            ' A failure on the fifth of eight lines jumps to the Catch. Lines six
                            ' to eight are never attempted, and lines one to four are rolled back
                            ' with the rest.
                            commandSQL.ExecuteNonQuery()
                            commandSQL.Dispose()

                        Next
                        ' The COMMIT covers the DeleteChildRecordFromDB call for this credit memo
                        ' and all of its line inserts.
                        ExecSQLServerTxnText("COMMIT TRANSACTION")

                    Catch ex As Exception
                        ' The Dispose, rollback, log and NewError sequence is the same as in the
                        ' linked-transaction Catch.
                        If commandSQL IsNot Nothing Then commandSQL.Dispose()
                        ' The rollback comes before logging, so the log entry describes a credit
                        ' memo whose lines were not kept.
                        RollbackSQLServerTxn()
                        glog.LogEntry(gError, "Error Populating Sql Server db. TxnID:" & oMain.TxnID & ". " & sSQLCmd & " " & ex.Message, gMyName, False)
                        ' NewError is raised once per failed credit memo, not once per failed
                        ' line.
                        NewError(TableNameQB, "Populating Sql Server db", ex.Message, "", Nothing)
                    End Try

                Else
                    ' For a credit memo with no standalone lines, this call runs outside a Try and
                    ' outside a BEGIN/COMMIT pair, as in the linked section.
                    DeleteChildRecordFromDB("creditmemolineret", oMain.TxnID)
                End If

            Next

            '**** CreditMemoLineGroupRet table ****
            For Each oMain In _creditMemoList

                ' Group rows are written the same way. Each group is followed at once by its own
                ' nested lines; a failure partway rolls back this credit memo's groups and lines.
                If oMain.creditMemoLineGroupRetList.Count > 0 Then

                    ' This Try spans the groups and their nested lines together, so a failure in
                    ' either ends the whole group section for this credit memo.
                    Try

                        ' Nested lines have no cancel check of their own. A cancel is seen only
                        ' when the next credit memo with groups is reached.
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' Called with the credit memo's TxnID for the group table. The nested
                        ' lines below have their own call keyed by each group's TxnLineID. All of
                        ' this credit memo's group calls and inserts run in one database
                        ' transaction.
                        ExecSQLServerTxnText("BEGIN TRANSACTION")
                        ' This call is keyed by oMain.TxnID and made on the group table. The
                        ' nested lines get a separate call for each group.
                        DeleteChildRecordFromDB("creditmemolinegroupret", oMain.TxnID)
                        ' This status text appears once per credit memo with groups. Nested lines
                        ' raise no StatusEvent of their own.
                        RaiseEvent StatusEvent("Sending to database: CreditMemoLineGroupRet")

                        ' counter_inner counts groups only. Nested lines raise no RecordEvent, so
                        ' progress reads, say, (1, 2) then (2, 2) for two groups, however many
                        ' lines each has.
                        Dim counter_inner As Long = 0
                        ' The total is the number of groups, with nested lines not included.
                        Dim totalItems_inner As Long = oMain.creditMemoLineGroupRetList.Count
                        ' Each group is inserted first and its nested lines after it. The nested
                        ' call and inserts depend on oItem.TxnLineID, which is read from this loop
                        ' variable.
                        For Each oItem In oMain.creditMemoLineGroupRetList

                            ' The counter is increased before the group insert, so a group that
                            ' then fails has already been reported.
                            counter_inner = counter_inner + 1
                            RaiseEvent RecordEvent(counter_inner, totalItems_inner)

                            ' The lists are reset here for the group row and again for each nested
                            ' line, because both share sSQLFields, sSQLData and sSQLCmd.
                            sSQLFields = ""
                            sSQLData = ""
                            sSQLCmd = "INSERT INTO creditmemolinegroupret ( "
                            ' This command holds the group row. It is disposed before the nested
                            ' lines reuse commandSQL.
                            commandSQL = New SqlClient.SqlCommand
                            With commandSQL
                                .Parameters.Clear()

                                ' The group's TxnLineID is both the first INSERT column and the
                                ' key passed for its nested lines. An empty value breaks the
                                ' column list here before the nested call is reached.
                                If oItem.TxnLineID <> "" Then
                                    ' The group's TxnLineID is written when present. The same
                                    ' value is later passed to the nested DeleteChildRecordFromDB
                                    ' call.
                                    .Parameters.AddWithValue("@TxnLineID", oItem.TxnLineID)
                                    sSQLFields = sSQLFields & "TxnLineID"
                                    sSQLData = sSQLData & "@TxnLineID"
                                End If

                                ' The item group reference pair is written independently, like the
                                ' other references.
                                If oItem.ItemGroupRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", oItem.ItemGroupRef_ListID)
                                    sSQLFields = sSQLFields & ",ItemGroupRef_ListID"
                                    sSQLData = sSQLData & ",@ItemGroupRef_ListID"
                                End If

                                If oItem.ItemGroupRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", oItem.ItemGroupRef_FullName)
                                    sSQLFields = sSQLFields & ",ItemGroupRef_FullName"
                                    sSQLData = sSQLData & ",@ItemGroupRef_FullName"
                                End If

                                ' The group description uses the same bracketed column name and
                                ' the same @FooDesc placeholder as the line inserts.
                                If oItem.Desc <> "" Then
                                    .Parameters.AddWithValue("@FooDesc", oItem.Desc)
                                    sSQLFields = sSQLFields & ",[Desc]"
                                    sSQLData = sSQLData & ",@FooDesc"
                                End If

                                ' The group quantity is parsed as a decimal, so "3" gives 3.
                                If oItem.Quantity <> "" Then
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(oItem.Quantity, CultureInfo.InvariantCulture))
                                    sSQLFields = sSQLFields & ",Quantity"
                                    sSQLData = sSQLData & ",@Quantity"
                                End If

                                ' Convert.ToBoolean accepts only "True" or "False" text, in any
                                ' letter case; anything else skips the rest of this credit memo's
                                ' groups.
                                If oItem.IsPrintItemsInGroup <> "" Then
                                    .Parameters.AddWithValue("@IsPrintItemsInGroup", Convert.ToBoolean(oItem.IsPrintItemsInGroup))
                                    sSQLFields = sSQLFields & ",IsPrintItemsInGroup"
                                    sSQLData = sSQLData & ",@IsPrintItemsInGroup"
                                End If

                                ' The group's TotalAmount is not computed from its nested lines.
                                ' It is written as received, whatever the line amounts add up to.
                                If oItem.TotalAmount <> "" Then
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(oItem.TotalAmount, CultureInfo.InvariantCulture))
                                    sSQLFields = sSQLFields & ",TotalAmount"
                                    sSQLData = sSQLData & ",@TotalAmount"
                                End If

                                ' ServiceDate for a group follows the same parse as a line's
                                ' ServiceDate.
                                If oItem.ServiceDate <> "" Then
                                    .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(oItem.ServiceDate, CultureInfo.InvariantCulture))
                                    sSQLFields = sSQLFields & ",ServiceDate"
                                    sSQLData = sSQLData & ",@ServiceDate"
                                End If

                                ' The UOM override pair and UnitOfMeasure are optional, exactly as
                                ' on lines.
                                If oItem.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", oItem.OverrideUOMSetRef_ListID)
                                    sSQLFields = sSQLFields & ",OverrideUOMSetRef_ListID"
                                    sSQLData = sSQLData & ",@OverrideUOMSetRef_ListID"
                                End If

                                If oItem.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", oItem.OverrideUOMSetRef_FullName)
                                    sSQLFields = sSQLFields & ",OverrideUOMSetRef_FullName"
                                    sSQLData = sSQLData & ",@OverrideUOMSetRef_FullName"
                                End If

                                If oItem.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", oItem.UnitOfMeasure)
                                    sSQLFields = sSQLFields & ",UnitOfMeasure"
                                    sSQLData = sSQLData & ",@UnitOfMeasure"
                                End If

                                ' The group's custom fields follow the same text rules as the
                                ' credit memo's and the lines' custom fields.
                                If oItem.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", oItem.CustomField1)
                                    sSQLFields = sSQLFields & ",CustomField1"
                                    sSQLData = sSQLData & ",@CustomField1"
                                End If

                                If oItem.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", oItem.CustomField2)
                                    sSQLFields = sSQLFields & ",CustomField2"
                                    sSQLData = sSQLData & ",@CustomField2"
                                End If

                                If oItem.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", oItem.CustomField3)
                                    sSQLFields = sSQLFields & ",CustomField3"
                                    sSQLData = sSQLData & ",@CustomField3"
                                End If

                                If oItem.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", oItem.CustomField4)
                                    sSQLFields = sSQLFields & ",CustomField4"
                                    sSQLData = sSQLData & ",@CustomField4"
                                End If

                                If oItem.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", oItem.CustomField5)
                                    sSQLFields = sSQLFields & ",CustomField5"
                                    sSQLData = sSQLData & ",@CustomField5"
                                End If

                                If oItem.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", oItem.CustomField6)
                                    sSQLFields = sSQLFields & ",CustomField6"
                                    sSQLData = sSQLData & ",@CustomField6"
                                End If

                                If oItem.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", oItem.CustomField7)
                                    sSQLFields = sSQLFields & ",CustomField7"
                                    sSQLData = sSQLData & ",@CustomField7"
                                End If

                                If oItem.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", oItem.CustomField8)
                                    sSQLFields = sSQLFields & ",CustomField8"
                                    sSQLData = sSQLData & ",@CustomField8"
                                End If

                                If oItem.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", oItem.CustomField9)
                                    sSQLFields = sSQLFields & ",CustomField9"
                                    sSQLData = sSQLData & ",@CustomField9"
                                End If

                                If oItem.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", oItem.CustomField10)
                                    sSQLFields = sSQLFields & ",CustomField10"
                                    sSQLData = sSQLData & ",@CustomField10"
                                End If

                                If oItem.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", oItem.CustomField11)
                                    sSQLFields = sSQLFields & ",CustomField11"
                                    sSQLData = sSQLData & ",@CustomField11"
                                End If

                                If oItem.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", oItem.CustomField12)
                                    sSQLFields = sSQLFields & ",CustomField12"
                                    sSQLData = sSQLData & ",@CustomField12"
                                End If

                                If oItem.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", oItem.CustomField13)
                                    sSQLFields = sSQLFields & ",CustomField13"
                                    sSQLData = sSQLData & ",@CustomField13"
                                End If

                                If oItem.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", oItem.CustomField14)
                                    sSQLFields = sSQLFields & ",CustomField14"
                                    sSQLData = sSQLData & ",@CustomField14"
                                End If

                                If oItem.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", oItem.CustomField15)
                                    sSQLFields = sSQLFields & ",CustomField15"
                                    sSQLData = sSQLData & ",@CustomField15"
                                End If

                                ' PARENT_IDKEY for a group comes from the group object as given.
                                If oItem.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", oItem.PARENT_IDKEY)
                                    sSQLFields = sSQLFields & ",PARENT_IDKEY"
                                    sSQLData = sSQLData & ",@PARENT_IDKEY"
                                End If

                                ' A group's GroupPARENT_IDKEY is written only if the group object
                                ' carries one.
                                If oItem.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", oItem.GroupPARENT_IDKEY)
                                    sSQLFields = sSQLFields & ",GroupPARENT_IDKEY"
                                    sSQLData = sSQLData & ",@GroupPARENT_IDKEY"
                                End If

                                ' The group's SeqNum goes through the same CStr test and
                                ' Integer.Parse as the line SeqNum.
                                If CStr(oItem.SeqNum) <> "" Then
                                    .Parameters.AddWithValue("@SeqNum", Integer.Parse(oItem.SeqNum))
                                    sSQLFields = sSQLFields & ",SeqNum"
                                    sSQLData = sSQLData & ",@SeqNum"
                                End If


                                ' The same positional pairing of columns and placeholders applies
                                ' to the group INSERT.
                                sSQLCmd = sSQLCmd & sSQLFields.TrimStart(","c) & " ) VALUES ( " & sSQLData.TrimStart(","c) & " )"
                                ' The connection is attached once the group statement is complete.
                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = sSQLCmd
                            End With
                            ' The group row is inserted before any of its nested lines, so a
                            ' nested line is always written after the group it belongs to.
                            commandSQL.ExecuteNonQuery()
                            ' This Dispose frees the group command before the nested
                            ' DeleteChildRecordFromDB call and the line commands reuse the
                            ' variable.
                            commandSQL.Dispose()

                            '**** CreditMemoLineRet table ****
                            DeleteChildRecordFromDB("creditmemolineret", oItem.TxnLineID)

                            ' The call just above, on the line after the group row's Dispose,
                            ' passes the group's TxnLineID, not the credit memo's TxnID. It runs
                            ' for every group, even one with no nested lines. These nested lines
                            ' go into creditmemolineret, the same table the previous section
                            ' filled. That section ran first for every credit memo, so its call
                            ' keyed by TxnID always happens before any group line is inserted.
                            For Each oItemLine As CreditMemoLineRet In oItem.creditMemoLineRetList

                                ' Inside this loop, oItem is still the current group and oItemLine
                                ' the nested line. Every field below reads oItemLine; reading
                                ' oItem by mistake would write the group's values into a line row.
                                sSQLFields = ""
                                sSQLData = ""
                                sSQLCmd = "INSERT INTO creditmemolineret ( "
                                ' Each nested line gets its own command, disposed after it
                                ' executes.
                                commandSQL = New SqlClient.SqlCommand
                                With commandSQL
                                    .Parameters.Clear()

                                    ' This is the nested line's own TxnLineID, not the group's.
                                    If oItemLine.TxnLineID <> "" Then
                                        .Parameters.AddWithValue("@TxnLineID", oItemLine.TxnLineID)
                                        sSQLFields = sSQLFields & "TxnLineID"
                                        sSQLData = sSQLData & "@TxnLineID"
                                    End If

                                    If oItemLine.ItemRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_ListID", oItemLine.ItemRef_ListID)
                                        sSQLFields = sSQLFields & ",ItemRef_ListID"
                                        sSQLData = sSQLData & ",@ItemRef_ListID"
                                    End If

                                    If oItemLine.ItemRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", oItemLine.ItemRef_FullName)
                                        sSQLFields = sSQLFields & ",ItemRef_FullName"
                                        sSQLData = sSQLData & ",@ItemRef_FullName"
                                    End If

                                    ' The nested line's description uses the same bracketed column
                                    ' and @FooDesc placeholder as standalone lines.
                                    If oItemLine.Desc <> "" Then
                                        .Parameters.AddWithValue("@FooDesc", oItemLine.Desc)
                                        sSQLFields = sSQLFields & ",[Desc]"
                                        sSQLData = sSQLData & ",@FooDesc"
                                    End If

                                    ' A nested line's quantity is parsed as a decimal, just as on
                                    ' a standalone line.
                                    If oItemLine.Quantity <> "" Then
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(oItemLine.Quantity, CultureInfo.InvariantCulture))
                                        sSQLFields = sSQLFields & ",Quantity"
                                        sSQLData = sSQLData & ",@Quantity"
                                    End If

                                    If oItemLine.UnitOfMeasure <> "" Then
                                        .Parameters.AddWithValue("@UnitOfMeasure", oItemLine.UnitOfMeasure)
                                        sSQLFields = sSQLFields & ",UnitOfMeasure"
                                        sSQLData = sSQLData & ",@UnitOfMeasure"
                                    End If

                                    If oItemLine.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", oItemLine.OverrideUOMSetRef_ListID)
                                        sSQLFields = sSQLFields & ",OverrideUOMSetRef_ListID"
                                        sSQLData = sSQLData & ",@OverrideUOMSetRef_ListID"
                                    End If

                                    If oItemLine.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", oItemLine.OverrideUOMSetRef_FullName)
                                        sSQLFields = sSQLFields & ",OverrideUOMSetRef_FullName"
                                        sSQLData = sSQLData & ",@OverrideUOMSetRef_FullName"
                                    End If

                                    If oItemLine.Rate <> "" Then
                                        .Parameters.AddWithValue("@Rate", Convert.ToDecimal(oItemLine.Rate, CultureInfo.InvariantCulture))
                                        sSQLFields = sSQLFields & ",Rate"
                                        sSQLData = sSQLData & ",@Rate"
                                    End If

                                    If oItemLine.RatePercent <> "" Then
                                        .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(oItemLine.RatePercent, CultureInfo.InvariantCulture))
                                        sSQLFields = sSQLFields & ",RatePercent"
                                        sSQLData = sSQLData & ",@RatePercent"
                                    End If

                                    If oItemLine.ClassRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", oItemLine.ClassRef_ListID)
                                        sSQLFields = sSQLFields & ",ClassRef_ListID"
                                        sSQLData = sSQLData & ",@ClassRef_ListID"
                                    End If

                                    If oItemLine.ClassRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", oItemLine.ClassRef_FullName)
                                        sSQLFields = sSQLFields & ",ClassRef_FullName"
                                        sSQLData = sSQLData & ",@ClassRef_FullName"
                                    End If

                                    ' As with standalone lines, Amount is stored as received
                                    ' rather than computed from quantity and rate.
                                    If oItemLine.Amount <> "" Then
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(oItemLine.Amount, CultureInfo.InvariantCulture))
                                        sSQLFields = sSQLFields & ",Amount"
                                        sSQLData = sSQLData & ",@Amount"
                                    End If

                                    If oItemLine.TaxAmount <> "" Then
                                        .Parameters.AddWithValue("@TaxAmount", Convert.ToDecimal(oItemLine.TaxAmount, CultureInfo.InvariantCulture))
                                        sSQLFields = sSQLFields & ",TaxAmount"
                                        sSQLData = sSQLData & ",@TaxAmount"
                                    End If

                                    If oItemLine.InvSiteRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_ListID", oItemLine.InvSiteRef_ListID)
                                        sSQLFields = sSQLFields & ",InvSiteRef_ListID"
                                        sSQLData = sSQLData & ",@InvSiteRef_ListID"
                                    End If

                                    If oItemLine.InvSiteRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_FullName", oItemLine.InvSiteRef_FullName)
                                        sSQLFields = sSQLFields & ",InvSiteRef_FullName"
                                        sSQLData = sSQLData & ",@InvSiteRef_FullName"
                                    End If

                                    If oItemLine.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", oItemLine.InvSiteLocRef_ListID)
                                        sSQLFields = sSQLFields & ",InvSiteLocRef_ListID"
                                        sSQLData = sSQLData & ",@InvSiteLocRef_ListID"
                                    End If

                                    If oItemLine.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", oItemLine.InvSiteLocRef_FullName)
                                        sSQLFields = sSQLFields & ",InvSiteLocRef_FullName"
                                        sSQLData = sSQLData & ",@InvSiteLocRef_FullName"
                                    End If

                                    If oItemLine.SerialNumber <> "" Then
                                        .Parameters.AddWithValue("@SerialNumber", oItemLine.SerialNumber)
                                        sSQLFields = sSQLFields & ",SerialNumber"
                                        sSQLData = sSQLData & ",@SerialNumber"
                                    End If

                                    If oItemLine.LotNumber <> "" Then
                                        .Parameters.AddWithValue("@LotNumber", oItemLine.LotNumber)
                                        sSQLFields = sSQLFields & ",LotNumber"
                                        sSQLData = sSQLData & ",@LotNumber"
                                    End If

                                    If oItemLine.ServiceDate <> "" Then
                                        .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(oItemLine.ServiceDate, CultureInfo.InvariantCulture))
                                        sSQLFields = sSQLFields & ",ServiceDate"
                                        sSQLData = sSQLData & ",@ServiceDate"
                                    End If

                                    If oItemLine.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", oItemLine.SalesTaxCodeRef_ListID)
                                        sSQLFields = sSQLFields & ",SalesTaxCodeRef_ListID"
                                        sSQLData = sSQLData & ",@SalesTaxCodeRef_ListID"
                                    End If

                                    If oItemLine.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", oItemLine.SalesTaxCodeRef_FullName)
                                        sSQLFields = sSQLFields & ",SalesTaxCodeRef_FullName"
                                        sSQLData = sSQLData & ",@SalesTaxCodeRef_FullName"
                                    End If

                                    If oItemLine.IsTaxable <> "" Then
                                        .Parameters.AddWithValue("@IsTaxable", Convert.ToBoolean(oItemLine.IsTaxable))
                                        sSQLFields = sSQLFields & ",IsTaxable"
                                        sSQLData = sSQLData & ",@IsTaxable"
                                    End If

                                    If oItemLine.Other1 <> "" Then
                                        .Parameters.AddWithValue("@Other1", oItemLine.Other1)
                                        sSQLFields = sSQLFields & ",Other1"
                                        sSQLData = sSQLData & ",@Other1"
                                    End If

                                    If oItemLine.Other2 <> "" Then
                                        .Parameters.AddWithValue("@Other2", oItemLine.Other2)
                                        sSQLFields = sSQLFields & ",Other2"
                                        sSQLData = sSQLData & ",@Other2"
                                    End If

                                    If oItemLine.CCTII_CreditCardNumber <> "" Then
                                        .Parameters.AddWithValue("@CCTII_CreditCardNumber", oItemLine.CCTII_CreditCardNumber)
                                        sSQLFields = sSQLFields & ",CCTII_CreditCardNumber"
                                        sSQLData = sSQLData & ",@CCTII_CreditCardNumber"
                                    End If

                                    If oItemLine.CCTII_ExpirationMonth <> "" Then
                                        ' Expiration values are parsed as Int32 here too, so "07"
                                        ' becomes 7.
                                        .Parameters.AddWithValue("@CCTII_ExpirationMonth", Integer.Parse(oItemLine.CCTII_ExpirationMonth))
                                        sSQLFields = sSQLFields & ",CCTII_ExpirationMonth"
                                        sSQLData = sSQLData & ",@CCTII_ExpirationMonth"
                                    End If

                                    If oItemLine.CCTII_ExpirationYear <> "" Then
                                        .Parameters.AddWithValue("@CCTII_ExpirationYear", Integer.Parse(oItemLine.CCTII_ExpirationYear))
                                        sSQLFields = sSQLFields & ",CCTII_ExpirationYear"
                                        sSQLData = sSQLData & ",@CCTII_ExpirationYear"
                                    End If

                                    If oItemLine.CCTII_NameOnCard <> "" Then
                                        .Parameters.AddWithValue("@CCTII_NameOnCard", oItemLine.CCTII_NameOnCard)
                                        sSQLFields = sSQLFields & ",CCTII_NameOnCard"
                                        sSQLData = sSQLData & ",@CCTII_NameOnCard"
                                    End If

                                    If oItemLine.CCTII_CreditCardAddress <> "" Then
                                        .Parameters.AddWithValue("@CCTII_CreditCardAddress", oItemLine.CCTII_CreditCardAddress)
                                        sSQLFields = sSQLFields & ",CCTII_CreditCardAddress"
                                        sSQLData = sSQLData & ",@CCTII_CreditCardAddress"
                                    End If

                                    If oItemLine.CCTII_CreditCardPostalCode <> "" Then
                                        .Parameters.AddWithValue("@CCTII_CreditCardPostalCode", oItemLine.CCTII_CreditCardPostalCode)
                                        sSQLFields = sSQLFields & ",CCTII_CreditCardPostalCode"
                                        sSQLData = sSQLData & ",@CCTII_CreditCardPostalCode"
                                    End If

                                    If oItemLine.CCTII_CommercialCardCode <> "" Then
                                        .Parameters.AddWithValue("@CCTII_CommercialCardCode", oItemLine.CCTII_CommercialCardCode)
                                        sSQLFields = sSQLFields & ",CCTII_CommercialCardCode"
                                        sSQLData = sSQLData & ",@CCTII_CommercialCardCode"
                                    End If

                                    If oItemLine.CCTII_TransactionMode <> "" Then
                                        .Parameters.AddWithValue("@CCTII_TransactionMode", oItemLine.CCTII_TransactionMode)
                                        sSQLFields = sSQLFields & ",CCTII_TransactionMode"
                                        sSQLData = sSQLData & ",@CCTII_TransactionMode"
                                    End If

                                    If oItemLine.CCTII_CreditCardTxnType <> "" Then
                                        .Parameters.AddWithValue("@CCTII_CreditCardTxnType", oItemLine.CCTII_CreditCardTxnType)
                                        sSQLFields = sSQLFields & ",CCTII_CreditCardTxnType"
                                        sSQLData = sSQLData & ",@CCTII_CreditCardTxnType"
                                    End If

                                    ' The result code must be integer text, as on standalone
                                    ' lines.
                                    If oItemLine.CCTRI_ResultCode <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_ResultCode", Integer.Parse(oItemLine.CCTRI_ResultCode))
                                        sSQLFields = sSQLFields & ",CCTRI_ResultCode"
                                        sSQLData = sSQLData & ",@CCTRI_ResultCode"
                                    End If

                                    If oItemLine.CCTRI_ResultMessage <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_ResultMessage", oItemLine.CCTRI_ResultMessage)
                                        sSQLFields = sSQLFields & ",CCTRI_ResultMessage"
                                        sSQLData = sSQLData & ",@CCTRI_ResultMessage"
                                    End If

                                    If oItemLine.CCTRI_CreditCardTransID <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_CreditCardTransID", oItemLine.CCTRI_CreditCardTransID)
                                        sSQLFields = sSQLFields & ",CCTRI_CreditCardTransID"
                                        sSQLData = sSQLData & ",@CCTRI_CreditCardTransID"
                                    End If

                                    If oItemLine.CCTRI_MerchantAccountNumber <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", oItemLine.CCTRI_MerchantAccountNumber)
                                        sSQLFields = sSQLFields & ",CCTRI_MerchantAccountNumber"
                                        sSQLData = sSQLData & ",@CCTRI_MerchantAccountNumber"
                                    End If

                                    If oItemLine.CCTRI_AuthorizationCode <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_AuthorizationCode", oItemLine.CCTRI_AuthorizationCode)
                                        sSQLFields = sSQLFields & ",CCTRI_AuthorizationCode"
                                        sSQLData = sSQLData & ",@CCTRI_AuthorizationCode"
                                    End If

                                    If oItemLine.CCTRI_AVSStreet <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_AVSStreet", oItemLine.CCTRI_AVSStreet)
                                        sSQLFields = sSQLFields & ",CCTRI_AVSStreet"
                                        sSQLData = sSQLData & ",@CCTRI_AVSStreet"
                                    End If

                                    If oItemLine.CCTRI_AVSZip <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_AVSZip", oItemLine.CCTRI_AVSZip)
                                        sSQLFields = sSQLFields & ",CCTRI_AVSZip"
                                        sSQLData = sSQLData & ",@CCTRI_AVSZip"
                                    End If

                                    If oItemLine.CCTRI_CardSecurityCodeMatch <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", oItemLine.CCTRI_CardSecurityCodeMatch)
                                        sSQLFields = sSQLFields & ",CCTRI_CardSecurityCodeMatch"
                                        sSQLData = sSQLData & ",@CCTRI_CardSecurityCodeMatch"
                                    End If

                                    If oItemLine.CCTRI_ReconBatchID <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_ReconBatchID", oItemLine.CCTRI_ReconBatchID)
                                        sSQLFields = sSQLFields & ",CCTRI_ReconBatchID"
                                        sSQLData = sSQLData & ",@CCTRI_ReconBatchID"
                                    End If

                                    If oItemLine.CCTRI_PaymentGroupingCode <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Integer.Parse(oItemLine.CCTRI_PaymentGroupingCode))
                                        sSQLFields = sSQLFields & ",CCTRI_PaymentGroupingCode"
                                        sSQLData = sSQLData & ",@CCTRI_PaymentGroupingCode"
                                    End If

                                    If oItemLine.CCTRI_PaymentStatus <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_PaymentStatus", oItemLine.CCTRI_PaymentStatus)
                                        sSQLFields = sSQLFields & ",CCTRI_PaymentStatus"
                                        sSQLData = sSQLData & ",@CCTRI_PaymentStatus"
                                    End If

                                    ' Authorization time uses the same invariant-culture parse.
                                    If oItemLine.CCTRI_TxnAuthorizationTime <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(oItemLine.CCTRI_TxnAuthorizationTime, CultureInfo.InvariantCulture))
                                        sSQLFields = sSQLFields & ",CCTRI_TxnAuthorizationTime"
                                        sSQLData = sSQLData & ",@CCTRI_TxnAuthorizationTime"
                                    End If

                                    If oItemLine.CCTRI_TxnAuthorizationStamp <> "" Then
                                        ' The stamp is parsed as an Int32, with the same overflow
                                        ' limit as on standalone lines.
                                        .Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Integer.Parse(oItemLine.CCTRI_TxnAuthorizationStamp))
                                        sSQLFields = sSQLFields & ",CCTRI_TxnAuthorizationStamp"
                                        sSQLData = sSQLData & ",@CCTRI_TxnAuthorizationStamp"
                                    End If

                                    If oItemLine.CCTRI_ClientTransID <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_ClientTransID", oItemLine.CCTRI_ClientTransID)
                                        sSQLFields = sSQLFields & ",CCTRI_ClientTransID"
                                        sSQLData = sSQLData & ",@CCTRI_ClientTransID"
                                    End If

                                    ' The nested line's custom fields follow the standalone line
                                    ' rules.
                                    If oItemLine.CustomField1 <> "" Then
                                        .Parameters.AddWithValue("@CustomField1", oItemLine.CustomField1)
                                        sSQLFields = sSQLFields & ",CustomField1"
                                        sSQLData = sSQLData & ",@CustomField1"
                                    End If

                                    If oItemLine.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@CustomField2", oItemLine.CustomField2)
                                        sSQLFields = sSQLFields & ",CustomField2"
                                        sSQLData = sSQLData & ",@CustomField2"
                                    End If

                                    If oItemLine.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@CustomField3", oItemLine.CustomField3)
                                        sSQLFields = sSQLFields & ",CustomField3"
                                        sSQLData = sSQLData & ",@CustomField3"
                                    End If

                                    If oItemLine.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@CustomField4", oItemLine.CustomField4)
                                        sSQLFields = sSQLFields & ",CustomField4"
                                        sSQLData = sSQLData & ",@CustomField4"
                                    End If

                                    If oItemLine.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@CustomField5", oItemLine.CustomField5)
                                        sSQLFields = sSQLFields & ",CustomField5"
                                        sSQLData = sSQLData & ",@CustomField5"
                                    End If

                                    If oItemLine.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@CustomField6", oItemLine.CustomField6)
                                        sSQLFields = sSQLFields & ",CustomField6"
                                        sSQLData = sSQLData & ",@CustomField6"
                                    End If

                                    If oItemLine.CustomField7 <> "" Then
                                        .Parameters.AddWithValue("@CustomField7", oItemLine.CustomField7)
                                        sSQLFields = sSQLFields & ",CustomField7"
                                        sSQLData = sSQLData & ",@CustomField7"
                                    End If

                                    If oItemLine.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@CustomField8", oItemLine.CustomField8)
                                        sSQLFields = sSQLFields & ",CustomField8"
                                        sSQLData = sSQLData & ",@CustomField8"
                                    End If

                                    If oItemLine.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@CustomField9", oItemLine.CustomField9)
                                        sSQLFields = sSQLFields & ",CustomField9"
                                        sSQLData = sSQLData & ",@CustomField9"
                                    End If

                                    If oItemLine.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@CustomField10", oItemLine.CustomField10)
                                        sSQLFields = sSQLFields & ",CustomField10"
                                        sSQLData = sSQLData & ",@CustomField10"
                                    End If

                                    If oItemLine.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@CustomField11", oItemLine.CustomField11)
                                        sSQLFields = sSQLFields & ",CustomField11"
                                        sSQLData = sSQLData & ",@CustomField11"
                                    End If

                                    If oItemLine.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@CustomField12", oItemLine.CustomField12)
                                        sSQLFields = sSQLFields & ",CustomField12"
                                        sSQLData = sSQLData & ",@CustomField12"
                                    End If

                                    If oItemLine.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@CustomField13", oItemLine.CustomField13)
                                        sSQLFields = sSQLFields & ",CustomField13"
                                        sSQLData = sSQLData & ",@CustomField13"
                                    End If

                                    If oItemLine.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@CustomField14", oItemLine.CustomField14)
                                        sSQLFields = sSQLFields & ",CustomField14"
                                        sSQLData = sSQLData & ",@CustomField14"
                                    End If

                                    If oItemLine.CustomField15 <> "" Then
                                        .Parameters.AddWithValue("@CustomField15", oItemLine.CustomField15)
                                        sSQLFields = sSQLFields & ",CustomField15"
                                        sSQLData = sSQLData & ",@CustomField15"
                                    End If

                                    ' PARENT_IDKEY is copied from the nested line object.
                                    If oItemLine.PARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", oItemLine.PARENT_IDKEY)
                                        sSQLFields = sSQLFields & ",PARENT_IDKEY"
                                        sSQLData = sSQLData & ",@PARENT_IDKEY"
                                    End If

                                    ' GroupPARENT_IDKEY is copied from the nested line object. The
                                    ' group's TxnLineID is not written into it.
                                    If oItemLine.GroupPARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", oItemLine.GroupPARENT_IDKEY)
                                        sSQLFields = sSQLFields & ",GroupPARENT_IDKEY"
                                        sSQLData = sSQLData & ",@GroupPARENT_IDKEY"
                                    End If

                                    ' SeqNum for nested lines goes through the same CStr test and
                                    ' Integer.Parse as elsewhere, so it must be integer text
                                    ' within the Int32 range.
                                    If CStr(oItemLine.SeqNum) <> "" Then
                                        ' SeqNum for a nested line is parsed in the same way as
                                        ' for a standalone line.
                                        .Parameters.AddWithValue("@SeqNum", Integer.Parse(oItemLine.SeqNum))
                                        sSQLFields = sSQLFields & ",SeqNum"
                                        sSQLData = sSQLData & ",@SeqNum"
                                    End If


                                    ' Nested lines use exactly the same column set as standalone
                                    ' lines in creditmemolineret. A column added to one of the two
                                    ' line inserts usually belongs in both.
                                    sSQLCmd = sSQLCmd & sSQLFields.TrimStart(","c) & " ) VALUES ( " & sSQLData.TrimStart(","c) & " )"
                                    ' The connection is attached after the nested line's statement
                                    ' is complete.
                                    .Connection = oConnSQL
                                    .CommandType = CommandType.Text
                                    .CommandText = sSQLCmd
                                End With
                                ' A failed nested line jumps to the group Catch. Its remaining
                                ' sibling lines and any later groups are not attempted.
                                commandSQL.ExecuteNonQuery()
                                ' The line command is disposed before the next line's command
                                ' replaces it.
                                commandSQL.Dispose()

                            Next

                        Next
                        ' One COMMIT covers all groups and all their nested lines for this credit
                        ' memo. With 2 groups of 3 lines each, the 2 group rows and 6 line rows
                        ' are committed together, or none of them if any insert fails.
                        ExecSQLServerTxnText("COMMIT TRANSACTION")

                    Catch ex As Exception
                        ' The Catch disposes whichever command was last assigned, whether it was a
                        ' group command or a nested line command.
                        If commandSQL IsNot Nothing Then commandSQL.Dispose()
                        ' The rollback undoes this credit memo's group and nested line work.
                        RollbackSQLServerTxn()
                        ' The log names the credit memo's TxnID even when the failure came from a
                        ' group or one of its nested lines. The group's TxnLineID appears only if
                        ' the failing statement text happens to include it.
                        glog.LogEntry(gError, "Error Populating Sql Server db. TxnID:" & oMain.TxnID & ". " & sSQLCmd & " " & ex.Message, gMyName, False)
                        ' NewError is raised once per failed credit memo in the group section.
                        NewError(TableNameQB, "Populating Sql Server db", ex.Message, "", Nothing)
                    End Try

                Else
                    ' For a credit memo with no groups, this call runs outside a Try and outside a
                    ' BEGIN/COMMIT pair. No nested DeleteChildRecordFromDB call keyed by a group
                    ' TxnLineID is made for it.
                    DeleteChildRecordFromDB("creditmemolinegroupret", oMain.TxnID)
                End If

            Next

        End If

    End Sub


#End Region


#End Region

End Class
