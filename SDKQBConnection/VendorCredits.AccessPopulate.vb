Imports System.Data.OleDb

Partial Public Class VendorCredits

    ''' <summary>
    ''' Writes each vendor credit header into the vendorcredit table, updating a row found by TxnID
    ''' and inserting one otherwise. When sub-table population is enabled, it then rewrites the
    ''' linked transactions, expense lines, item lines and item group lines in four separate passes.
    ''' Each item or credit is wrapped in its own Try, so a failure is logged and processing moves
    ''' on.
    ''' </summary>
    Private Sub AccessPopulate(_vendorCreditList As List(Of VendorCredit))

        ' strQuery holds only the text of the existence check. The update and insert paths never
        ' read it and build their statements in commandString instead.
        Dim strQuery As String
        ' commandString is shared by every phase so that each catch can log the text of the
        ' statement being built when the failure happened.
        Dim commandString As String
        ' commandHeader collects the comma-separated column names of an insert. The header insert
        ' and all four child passes share it, and each resets it before building a new statement.
        Dim commandHeader As String
        ' commandData mirrors commandHeader with one placeholder per column, in the same order.
        ' When an insert is fully built, the two are joined around " ) VALUES ( " to form its
        ' text.
        Dim commandData As String
        ' rowCount is declared outside the loop, so its value carries from one item to the next
        ' unless the existence check refreshes it.
        Dim rowCount As Object = 0
        ' These strings start empty so none of them is Nothing when first concatenated or logged.
        ' Each is overwritten before its next real use.
        strQuery = ""
        ' commandString starts empty so the first catch has a defined value to log if the very
        ' first item fails before the per-item reset, for example in a CancelEvent handler.
        commandString = ""
        commandHeader = ""
        commandData = ""

        ' Each item is handled inside its own Try, so conversion or database errors affect only
        ' that item.
        For Each itm As VendorCredit In _vendorCreditList

            ' The Try covers the cancel check, the existence query and the whole update or insert.
            ' An error in any of them lands in the single catch at the bottom of this loop body
            ' and affects only the current item.
            Try
                ' Cancel is checked once per item, before any work on it. Exit Sub leaves the
                ' whole method, so every child pass is skipped as well. Rows already written in
                ' this run stay written.
                If gCancel Then
                    ' Handlers of CancelEvent run synchronously before Exit Sub, so they see the
                    ' counters as they stand after the last finished item. gRecordSent has not yet
                    ' been raised for the item that is being cancelled.
                    RaiseEvent CancelEvent()
                    ' Leaving here skips the catch and the rest of the list. gRowsUpdated and
                    ' gRowsAdded keep the counts reached so far, and no child pass runs in this
                    ' call.
                    Exit Sub
                End If
                ' gRecordSent counts items attempted, not items written. It is raised before any
                ' database work, so failed items still advance the progress shown against
                ' gtotalRecord.
                gRecordSent += 1
                ' The reset makes the catch log show only the statement built for this item. It
                ' stays empty when the failure came earlier, for example in the count query or a
                ' value conversion.
                commandString = ""
                ' The status text is raised once for each item in the list, not once per run, so a
                ' listener receives it repeatedly during a long batch.
                RaiseEvent StatusEvent("Sending to database: VendorCredit")
                ' The event carries the attempt number and gtotalRecord, which this method reads
                ' but never sets. With gRecordSent at 2 before this item and gtotalRecord at 10,
                ' the event carries (3, 10).
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The existence check runs only when gSupportUserDataField is set, gAppendData
                ' is empty or a refresh is writing. In every other case the update-or-insert choice rests on whatever
                ' rowCount already holds.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    ' The ? marker is the OLE DB positional placeholder. It binds to the single
                    ' parameter added next, whatever name that parameter is given.
                    strQuery = "SELECT COUNT(*) FROM vendorcredit WHERE TxnID = ?"

                    ' Each statement gets a fresh OleDbCommand in the shared commandAccess field,
                    ' so parameters from an earlier statement never carry into this one.
                    commandAccess = New OleDbCommand(strQuery, oConnAccess)
                    ' A Nothing TxnID is passed as an empty string rather than as a null value.
                    commandAccess.Parameters.AddWithValue("@TxnID", If(itm.TxnID, ""))
                    ' ExecuteScalar returns the first column of the first row, here the COUNT for
                    ' this TxnID, boxed as an Object. It needs oConnAccess to be open already; on
                    ' a closed connection it throws InvalidOperationException, and the catch logs
                    ' that for this item.
                    rowCount = commandAccess.ExecuteScalar()
                    ' The count command is disposed before commandAccess is replaced by the update
                    ' or insert command. In this loop only one command at a time is held in the
                    ' field.
                    commandAccess.Dispose()
                End If

                ' rowCount is an Object holding the boxed result of ExecuteScalar, so this
                ' comparison is late-bound. When the existence check above was skipped, rowCount
                ' keeps its value from the previous item. It is 0 until a check has run, so such
                ' an item goes down the insert path.
                If rowCount > 0 Then
                    ' OLE DB ignores parameter names and binds parameters by position. Each
                    ' AddWithValue below must therefore run in the same order as its placeholder
                    ' is appended to commandString. TxnID is added last because its placeholder
                    ' sits in the WHERE clause at the very end of the text. Moving any block, or
                    ' adding a field out of step with its text, silently binds values to the wrong
                    ' columns.
                    commandString = "UPDATE vendorcredit Set "
                    ' The connection and text are attached after the parameters are collected.
                    ' Order inside the With block does not matter, as long as all of it is done
                    ' before ExecuteNonQuery.
                    commandAccess = New OleDbCommand()
                    ' Everything up to End With only assembles text and parameters. The database
                    ' is not touched again until ExecuteNonQuery after the block, so a failed
                    ' conversion in here leaves the row unchanged.
                    With commandAccess
                        .Parameters.Clear()
                        ' In Visual Basic, comparing a Nothing string with "" using <> treats
                        ' Nothing as empty, so unset and empty fields are skipped alike. On update
                        ' a skipped field keeps its stored value rather than being cleared. On
                        ' insert it takes the column default.
                        If itm.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture and throws
                            ' FormatException on text it cannot read. The catch then logs the item
                            ' and moves on, so that item is neither updated nor counted. The same
                            ' holds for every conversion in both branches.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(itm.TimeCreated))
                            ' TimeCreated is the first SET clause and carries no leading comma,
                            ' while every later clause starts with one. When TimeCreated is empty
                            ' the text begins "Set ,", and the Replace after LSData removes that
                            ' comma.
                            commandString += "TimeCreated=@TimeCreated"
                        End If

                        ' TimeModified is converted like TimeCreated, with the current culture.
                        ' The same text can therefore be read differently, or rejected, on a
                        ' machine whose date order differs.
                        If itm.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(itm.TimeModified))
                            commandString += ",TimeModified=@TimeModified"
                        End If

                        ' EditSequence is passed through as text, with no check of its form or
                        ' length in this method.
                        If itm.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", itm.EditSequence)
                            commandString += ",EditSequence=@EditSequence"
                        End If

                        ' TxnNumber is the only header field parsed as Integer. Integer.Parse
                        ' allows surrounding spaces and a leading sign, so " 42 " binds 42 and
                        ' "-7" binds -7.
                        If itm.TxnNumber <> "" Then
                            ' Integer.Parse accepts only a whole number that fits in Int32. Text
                            ' such as "12.0" throws FormatException, and "2147483648" throws
                            ' OverflowException.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(itm.TxnNumber))
                            ' The placeholder is appended only after Integer.Parse has returned. A
                            ' failing parse therefore adds neither a parameter nor a placeholder
                            ' before the catch takes over.
                            commandString += ",TxnNumber=@TxnNumber"
                        End If

                        ' The vendor reference is stored in two independent columns. The ListID
                        ' and FullName blocks are tested separately, so either can be updated
                        ' without the other.
                        If itm.VendorRef_ListID <> "" Then
                            .Parameters.AddWithValue("@VendorRef_ListID", itm.VendorRef_ListID)
                            commandString += ",VendorRef_ListID=@VendorRef_ListID"
                        End If

                        ' A credit carrying only VendorRef_FullName updates that column and leaves
                        ' the stored VendorRef_ListID as it was.
                        If itm.VendorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VendorRef_FullName", itm.VendorRef_FullName)
                            commandString += ",VendorRef_FullName=@VendorRef_FullName"
                        End If

                        ' The APAccountRef pair follows the same two-column pattern as the vendor
                        ' reference, each half written only when non-empty.
                        If itm.APAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_ListID", itm.APAccountRef_ListID)
                            commandString += ",APAccountRef_ListID=@APAccountRef_ListID"
                        End If

                        ' APAccountRef_FullName is bound as a plain string parameter and is not
                        ' matched against APAccountRef_ListID here.
                        If itm.APAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_FullName", itm.APAccountRef_FullName)
                            commandString += ",APAccountRef_FullName=@APAccountRef_FullName"
                        End If

                        ' IsTaxIncluded is bound as a Boolean value, so the column receives true
                        ' or false rather than the original text.
                        If itm.IsTaxIncluded <> "" Then
                            ' Convert.ToBoolean on a string accepts only "True" or "False", in any
                            ' letter case. Text such as "1" or "0" throws FormatException.
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(itm.IsTaxIncluded))
                            ' The placeholder follows the conversion, so the positions of the
                            ' parameter and the placeholder still agree whenever this block
                            ' completes.
                            commandString += ",IsTaxIncluded=@IsTaxIncluded"
                        End If

                        ' The SalesTaxCodeRef pair is written column by column, each half only
                        ' when non-empty, like the other reference pairs of the header.
                        If itm.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", itm.SalesTaxCodeRef_ListID)
                            commandString += ",SalesTaxCodeRef_ListID=@SalesTaxCodeRef_ListID"
                        End If

                        ' SalesTaxCodeRef_FullName is stored as sent. An empty value keeps the
                        ' stored name on update, even when the ListID beside it changes.
                        If itm.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", itm.SalesTaxCodeRef_FullName)
                            commandString += ",SalesTaxCodeRef_FullName=@SalesTaxCodeRef_FullName"
                        End If

                        ' TxnDate, like the two timestamps, is parsed with the current culture.
                        ' The decimal fields below use the invariant culture instead.
                        If itm.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(itm.TxnDate))
                            commandString += ",TxnDate=@TxnDate"
                        End If

                        ' The invariant parse uses number style rules that accept a thousands
                        ' separator and a leading sign. "1,234.50" binds 1234.50 and "-50.00"
                        ' binds -50.00, while an exponent such as "1e3" throws FormatException.
                        If itm.CreditAmount <> "" Then
                            ' Convert.ToDecimal reads the text with the invariant culture, so
                            ' "1234.50" gives 1234.50 on any machine.
                            .Parameters.AddWithValue("@CreditAmount", Convert.ToDecimal(itm.CreditAmount, Globalization.CultureInfo.InvariantCulture))
                            ' CreditAmount is bound as a Decimal parameter, so its fractional
                            ' digits reach the provider as a number rather than as text.
                            commandString += ",CreditAmount=@CreditAmount"
                        End If

                        ' CurrencyRef_ListID and CurrencyRef_FullName are plain text and are
                        ' skipped independently when empty.
                        If itm.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", itm.CurrencyRef_ListID)
                            commandString += ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If

                        ' An empty CurrencyRef_FullName leaves the stored currency name untouched
                        ' on update.
                        If itm.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", itm.CurrencyRef_FullName)
                            commandString += ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If

                        ' ExchangeRate is parsed as Decimal with the invariant culture, so "1.25"
                        ' binds 1.25 on any machine. Nothing here checks it against CreditAmount
                        ' or CreditAmountInHomeCurrency.
                        If itm.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(itm.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            commandString += ",ExchangeRate=@ExchangeRate"
                        End If

                        ' CreditAmountInHomeCurrency is stored as the item carries it and is not
                        ' computed from CreditAmount and ExchangeRate. Amounts of 100 and 1.25 do
                        ' not yield 125 unless the item already holds that value.
                        If itm.CreditAmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@CreditAmountInHomeCurrency", Convert.ToDecimal(itm.CreditAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            commandString += ",CreditAmountInHomeCurrency=@CreditAmountInHomeCurrency"
                        End If


                        ' RefNumber is kept as text, so a value such as "007" keeps its leading
                        ' zeros.
                        If itm.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", itm.RefNumber)
                            commandString += ",RefNumber=@RefNumber"
                        End If

                        ' The parameter is named @FooMemo, but OLE DB binds by position, so the
                        ' name plays no part in binding. Only the order of the AddWithValue calls
                        ' matters.
                        If itm.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", itm.Memo)
                            ' Memo is a reserved word in Access SQL, so the column name stays in
                            ' square brackets here and in the insert below. Without the brackets
                            ' the statement does not parse and the whole item falls into the
                            ' catch.
                            commandString += ",[Memo]=@FooMemo"
                        End If


                        ' OpenAmount is parsed like CreditAmount and stored separately. This
                        ' method does not derive one amount from the other.
                        If itm.OpenAmount <> "" Then
                            .Parameters.AddWithValue("@OpenAmount", Convert.ToDecimal(itm.OpenAmount, Globalization.CultureInfo.InvariantCulture))
                            commandString += ",OpenAmount=@OpenAmount"
                        End If

                        ' ExternalGUID is written as text. Its form is not checked here, so any
                        ' non-empty string is stored.
                        If itm.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", itm.ExternalGUID)
                            commandString += ",ExternalGUID=@ExternalGUID"
                        End If
                        ' LSData is written as an empty string on every update, whatever the item
                        ' carries. The insert path never names this column, so new rows get the
                        ' table's default for it.
                        .Parameters.AddWithValue("@LSData", "")
                        ' LSData is appended unconditionally and before the Replace, so the SET
                        ' list is never empty even when every optional field above was skipped.
                        ' The smallest update is "UPDATE vendorcredit Set LSData=@LSData WHERE
                        ' TxnID=@TxnID".
                        commandString += ",LSData=@LSData"
                        ' Replace strips the comma left after "Set " when TimeCreated was empty:
                        ' "UPDATE vendorcredit Set ,TimeModified=..." becomes "UPDATE vendorcredit
                        ' Set TimeModified=...". It matches only that exact prefix, so the commas
                        ' between later clauses stay. It must run after LSData, because with every
                        ' field empty it would otherwise find nothing to remove.
                        commandString = commandString.Replace("UPDATE vendorcredit Set ,", "UPDATE vendorcredit Set ")

                        ' UserData is appended after the Replace. This works because LSData always
                        ' comes before it, so its leading comma never lands directly after "Set ".
                        If itm.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", itm.UserData)
                            commandString += ",UserData=@UserData"
                        End If


                        ' TxnID is bound last because its placeholder is the last one in the text.
                        .Parameters.AddWithValue("@TxnID", If(itm.TxnID, ""))
                        ' The WHERE clause names only TxnID, so the update touches every row
                        ' carrying this TxnID. The count from the existence check is used only as
                        ' a zero or non-zero test.
                        commandString += " WHERE TxnID=@TxnID"


                        ' No transaction is set on the command, so each statement stands alone
                        ' against oConnAccess.
                        .Connection = oConnAccess
                        ' Text is already the default CommandType of a new OleDbCommand. Setting
                        ' it states that CommandText holds SQL rather than a table or procedure
                        ' name.
                        .CommandType = CommandType.Text
                        ' Worked example: an item with only TimeCreated, CreditAmount and TxnID
                        ' set yields "UPDATE vendorcredit Set
                        ' TimeCreated=@TimeCreated,CreditAmount=@CreditAmount,LSData=@LSData WHERE
                        ' TxnID=@TxnID". Four parameters are bound in exactly that order.
                        .CommandText = commandString
                    End With
                    ' ExecuteNonQuery runs the update with the parameters bound in the order they
                    ' were added. It needs oConnAccess open, as the count query did.
                    commandAccess.ExecuteNonQuery()
                    ' Disposal comes before the counter moves. If ExecuteNonQuery throws, this
                    ' line is skipped and the catch disposes the command instead.
                    commandAccess.Dispose()
                    ' The counters move only after ExecuteNonQuery returns, so a statement that
                    ' throws is never counted. The affected-row count it returns is not read, so
                    ' an update that matches no row is still counted as updated.
                    gRowsUpdated += 1
                Else
                    ' The header and data strings are declared outside the loop. Without this
                    ' reset, the columns of the previously inserted item would be prefixed to this
                    ' one.
                    commandHeader = ""
                    commandData = ""
                    ' The insert is built in three parallel pieces: the column list in
                    ' commandHeader, the placeholder list in commandData, and the parameter
                    ' collection. All three grow in the same order, block by block, because OLE DB
                    ' binds by position. A new column has to touch all three inside one block, or
                    ' values shift into the wrong columns.
                    commandString = "INSERT INTO vendorcredit ( "
                    ' A new command keeps the parameters of the count query, or of the previous
                    ' item, out of this insert.
                    commandAccess = New OleDbCommand()
                    With commandAccess
                        .Parameters.Clear()
                        ' This first block starts the column and placeholder lists without a
                        ' leading comma. Every later block prepends one.
                        If itm.TxnID <> "" Then
                            ' Unlike the update, the insert binds itm.TxnID directly rather than
                            ' through If with an empty-string fallback, and only when it is
                            ' non-empty.
                            .Parameters.AddWithValue("@TxnID", itm.TxnID)
                            commandHeader += "TxnID"
                            commandData += "@TxnID"

                        End If

                        ' TimeCreated follows TxnID on insert, whereas it comes first on update.
                        ' The two paths keep their own orders, and each matches its own text.
                        If itm.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(itm.TimeCreated))
                            commandHeader += ",TimeCreated"
                            commandData += ",@TimeCreated"
                        End If

                        ' Both timestamps are converted with the current culture, as on the update
                        ' path.
                        If itm.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(itm.TimeModified))
                            commandHeader += ",TimeModified"
                            commandData += ",@TimeModified"
                        End If

                        ' EditSequence is stored verbatim as text.
                        If itm.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", itm.EditSequence)
                            commandHeader += ",EditSequence"
                            commandData += ",@EditSequence"
                        End If

                        ' TxnNumber goes through Integer.Parse here too, so text that would fail
                        ' on update fails on insert in the same way and sends the item to the
                        ' catch.
                        If itm.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(itm.TxnNumber))
                            commandHeader += ",TxnNumber"
                            commandData += ",@TxnNumber"
                        End If

                        ' The VendorRef pair is added column by column. A credit with only a
                        ' FullName inserts that column and leaves VendorRef_ListID to the table
                        ' default.
                        If itm.VendorRef_ListID <> "" Then
                            .Parameters.AddWithValue("@VendorRef_ListID", itm.VendorRef_ListID)
                            commandHeader += ",VendorRef_ListID"
                            commandData += ",@VendorRef_ListID"
                        End If

                        ' Column and placeholder are appended in the same block as the parameter,
                        ' which keeps all three lists aligned.
                        If itm.VendorRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VendorRef_FullName", itm.VendorRef_FullName)
                            commandHeader += ",VendorRef_FullName"
                            commandData += ",@VendorRef_FullName"
                        End If

                        ' The APAccountRef pair follows the same independent two-column rule as on
                        ' update.
                        If itm.APAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_ListID", itm.APAccountRef_ListID)
                            commandHeader += ",APAccountRef_ListID"
                            commandData += ",@APAccountRef_ListID"
                        End If

                        ' APAccountRef_FullName is optional and is stored as a string parameter.
                        If itm.APAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@APAccountRef_FullName", itm.APAccountRef_FullName)
                            commandHeader += ",APAccountRef_FullName"
                            commandData += ",@APAccountRef_FullName"
                        End If

                        ' IsTaxIncluded is bound as a Boolean, the same conversion as on the
                        ' update path.
                        If itm.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(itm.IsTaxIncluded))
                            commandHeader += ",IsTaxIncluded"
                            commandData += ",@IsTaxIncluded"
                        End If

                        ' SalesTaxCodeRef_ListID and its FullName are independent optional text
                        ' columns.
                        If itm.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", itm.SalesTaxCodeRef_ListID)
                            commandHeader += ",SalesTaxCodeRef_ListID"
                            commandData += ",@SalesTaxCodeRef_ListID"
                        End If

                        ' An empty SalesTaxCodeRef_FullName leaves that column to the table
                        ' default on insert.
                        If itm.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", itm.SalesTaxCodeRef_FullName)
                            commandHeader += ",SalesTaxCodeRef_FullName"
                            commandData += ",@SalesTaxCodeRef_FullName"
                        End If

                        ' TxnDate uses the current culture, unlike the decimal amounts that follow
                        ' it.
                        If itm.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(itm.TxnDate))
                            commandHeader += ",TxnDate"
                            commandData += ",@TxnDate"
                        End If

                        ' CreditAmount is parsed with the invariant culture, and a leading sign is
                        ' allowed, so "-50.00" binds -50.00.
                        If itm.CreditAmount <> "" Then
                            .Parameters.AddWithValue("@CreditAmount", Convert.ToDecimal(itm.CreditAmount, Globalization.CultureInfo.InvariantCulture))
                            commandHeader += ",CreditAmount"
                            commandData += ",@CreditAmount"
                        End If

                        ' The CurrencyRef pair is written only for the halves that are non-empty.
                        If itm.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", itm.CurrencyRef_ListID)
                            commandHeader += ",CurrencyRef_ListID"
                            commandData += ",@CurrencyRef_ListID"
                        End If

                        ' CurrencyRef_FullName is a plain string parameter.
                        If itm.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", itm.CurrencyRef_FullName)
                            commandHeader += ",CurrencyRef_FullName"
                            commandData += ",@CurrencyRef_FullName"
                        End If

                        ' ExchangeRate and CreditAmountInHomeCurrency are parsed independently. A
                        ' failure in either sends the item to the catch before anything is
                        ' inserted, because every conversion happens before ExecuteNonQuery.
                        If itm.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(itm.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            commandHeader += ",ExchangeRate"
                            commandData += ",@ExchangeRate"
                        End If

                        ' The home-currency amount is taken as sent, with no arithmetic against
                        ' ExchangeRate.
                        If itm.CreditAmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@CreditAmountInHomeCurrency", Convert.ToDecimal(itm.CreditAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            commandHeader += ",CreditAmountInHomeCurrency"
                            commandData += ",@CreditAmountInHomeCurrency"
                        End If


                        ' RefNumber is text on insert, as it is on update.
                        If itm.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", itm.RefNumber)
                            commandHeader += ",RefNumber"
                            commandData += ",@RefNumber"
                        End If

                        ' The same brackets apply as on update, because Memo is reserved in Access
                        ' SQL.
                        If itm.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", itm.Memo)
                            commandHeader += ",[Memo]"
                            commandData += ",@FooMemo"
                        End If


                        ' OpenAmount is parsed with the invariant culture like the other header
                        ' amounts.
                        If itm.OpenAmount <> "" Then
                            .Parameters.AddWithValue("@OpenAmount", Convert.ToDecimal(itm.OpenAmount, Globalization.CultureInfo.InvariantCulture))
                            commandHeader += ",OpenAmount"
                            commandData += ",@OpenAmount"
                        End If

                        ' ExternalGUID is inserted as text, with no format check.
                        If itm.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", itm.ExternalGUID)
                            commandHeader += ",ExternalGUID"
                            commandData += ",@ExternalGUID"
                        End If


                        ' UserData is the last optional insert column. Because LSData is never
                        ' named on insert, the insert and update paths write different column
                        ' sets.
                        If itm.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", itm.UserData)
                            commandHeader += ",UserData"
                            commandData += ",@UserData"
                        End If


                        ' Worked example: an item with only TxnID, TxnDate and CreditAmount set
                        ' yields "INSERT INTO vendorcredit ( TxnID,TxnDate,CreditAmount ) VALUES (
                        ' @TxnID,@TxnDate,@CreditAmount )". Three parameters are bound in that
                        ' order.
                        commandString += commandHeader + " ) VALUES ( " + commandData + " )"
                        ' The connection is attached only after the text is complete. All of it
                        ' must be in place before ExecuteNonQuery, which also needs oConnAccess
                        ' open.
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = commandString
                    End With
                    ' ExecuteNonQuery sends the insert. An error from the database, such as a
                    ' value the column type rejects, lands in the catch, and gRowsAdded is not
                    ' raised.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    ' gRowsAdded counts inserted header rows only. The child inserts further down
                    ' never touch it or gRowsUpdated.
                    gRowsAdded += 1

                End If

            Catch ex As Exception
                ' commandAccess is a field, so here it may still refer to a command from an
                ' earlier step or an earlier item if the failure came before a new one was
                ' created. The Nothing check covers a failure before any command has been made.
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                ' The log line carries the SQL text but none of the parameter values. After
                ' logging, the loop continues with the next item, so one bad credit does not stop
                ' the batch.
                glog.LogEntry(gError, "Error Populating Access db. TxnID:" + itm.TxnID + ". " + commandString + " " + ex.Message, gMyName)
                ' NewError receives only the exception message. The TxnID and the SQL text go to
                ' the log line above, not to this record.
                NewError(TableNameQB, "Populating Access", ex.Message)
            End Try

        Next


        'Update LinkedTxn
        If gSupportSubTablesPopulate Then
            ' The child passes walk the whole list again, including credits whose header write
            ' failed in the loop above. Child rows can therefore be written for a credit whose
            ' header row was not.
            For Each itmA As VendorCredit In _vendorCreditList
                ' A credit with an empty list runs only the delete, in the Else branch. Child rows
                ' stored for it by an earlier run are removed. The same rule holds in the expense,
                ' item and group passes below.
                If itmA.linkedTxnList.Count > 0 Then
                    ' The Try sits inside the If, so a credit with no linked transactions never
                    ' reaches the cancel check below.
                    Try
                        ' Cancel is tested once per credit that has links, before its delete. A
                        ' cancel requested while its links are being inserted takes effect at the
                        ' next credit that has links.
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        ' The existing rows for this credit are removed before the loop so that a
                        ' rerun replaces the set rather than adding to it. The delete and each
                        ' insert are separate statements. A failure part way through leaves the
                        ' delete done and the rows inserted before the failure in place.
                        DeleteChildRecordFromDB("linkedtxnret", itmA.TxnID)
                        ' The status text is raised again for each credit that has links, not once
                        ' for the whole pass.
                        RaiseEvent StatusEvent("Sending to database: LinkedTxn")
                        ' rowCount2 is local to this Try, so it starts at 0 for each credit. It
                        ' counts links attempted, including one that then throws.
                        Dim rowCount2 As Long = 0
                        ' Progress restarts at 1 for each credit, and the total is this credit's
                        ' own list count, not a count across all credits.
                        Dim rowCount2Total As Long = itmA.linkedTxnList.Count
                        ' itmR takes its type from the element type of linkedTxnList, so the field
                        ' names used below must exist on that type.
                        For Each itmR In itmA.linkedTxnList
                            ' The counter is raised before the insert is built, so the RecordEvent
                            ' for a link that fails is still reported.
                            rowCount2 += 1
                            RaiseEvent RecordEvent(rowCount2, rowCount2Total)
                            ' Resetting all three strings for each link keeps the previous link's
                            ' columns out of this statement. It also leaves commandString holding
                            ' this link's text for the catch log.
                            commandHeader = ""
                            commandData = ""
                            commandString = "INSERT INTO linkedtxnret ( "
                            ' Each link gets its own command, because the command of the previous
                            ' link was disposed after it ran.
                            commandAccess = New OleDbCommand()
                            With commandAccess
                                .Parameters.Clear()
                                ' TxnID here is the linked transaction's own id, taken from the
                                ' child object, not the id of the credit being written.
                                If itmR.TxnID <> "" Then
                                    .Parameters.AddWithValue("@TxnID", itmR.TxnID)
                                    commandHeader += "TxnID"
                                    commandData += "@TxnID"
                                End If


                                ' TxnType is stored as sent; nothing here limits it to particular
                                ' values.
                                If itmR.TxnType <> "" Then
                                    .Parameters.AddWithValue("@TxnType", itmR.TxnType)
                                    commandHeader += ",TxnType"
                                    commandData += ",@TxnType"
                                End If

                                ' The link's TxnDate is parsed with the current culture, as in the
                                ' header. Unreadable text ends the link pass for this credit.
                                If itmR.TxnDate <> "" Then
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(itmR.TxnDate))
                                    commandHeader += ",TxnDate"
                                    commandData += ",@TxnDate"
                                End If

                                ' The link's RefNumber is kept as text, like the header's.
                                If itmR.RefNumber <> "" Then
                                    .Parameters.AddWithValue("@RefNumber", itmR.RefNumber)
                                    commandHeader += ",RefNumber"
                                    commandData += ",@RefNumber"
                                End If

                                ' LinkType is plain text, written only when non-empty.
                                If itmR.LinkType <> "" Then
                                    .Parameters.AddWithValue("@LinkType", itmR.LinkType)
                                    commandHeader += ",LinkType"
                                    commandData += ",@LinkType"
                                End If

                                ' The link amount is parsed with the invariant culture, so "-12.5"
                                ' binds -12.5 on any machine.
                                If itmR.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(itmR.Amount, Globalization.CultureInfo.InvariantCulture))
                                    commandHeader += ",Amount"
                                    commandData += ",@Amount"
                                End If

                                ' PARENT_IDKEY is stored as the child object carries it. This
                                ' method never copies it from the credit's TxnID.
                                If itmR.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", itmR.PARENT_IDKEY)
                                    commandHeader += ",PARENT_IDKEY"
                                    commandData += ",@PARENT_IDKEY"
                                End If

                                ' -1 marks a line without a sequence number, and the column is
                                ' then left out. The value is passed as text, so the conversion to
                                ' the column's type happens in the database.
                                If (itmR.SeqNum <> -1) Then
                                    .Parameters.AddWithValue("@SeqNum", itmR.SeqNum.ToString)
                                    commandHeader += ",SeqNum"
                                    commandData += ",@SeqNum"
                                End If


                                ' A link with TxnID, TxnType, Amount and SeqNum 0 set yields
                                ' "INSERT INTO linkedtxnret ( TxnID,TxnType,Amount,SeqNum ) VALUES
                                ' ( @TxnID,@TxnType,@Amount,@SeqNum )", with SeqNum bound as the
                                ' text "0".
                                commandString += commandHeader + " ) VALUES ( " + commandData + " )"
                                ' Connection and text are set once the lists are complete, as in
                                ' the header insert.
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = commandString
                            End With
                            ' No counter records links written. Only the progress event reflects
                            ' them, and it was raised before this statement ran.
                            commandAccess.ExecuteNonQuery()
                            commandAccess.Dispose()
                        Next
                    Catch ex As Exception
                        ' commandAccess may hold the link command that failed, or an older one if
                        ' the failure came from DeleteChildRecordFromDB before any link command
                        ' was created.
                        If commandAccess IsNot Nothing Then commandAccess.Dispose()
                        ' One catch covers the whole linked-transaction list of a credit. The rest
                        ' of that credit's links are skipped after a failure, and the next credit
                        ' is still processed.
                        glog.LogEntry(gError, "Error Populating Access db. TxnID:" + itmA.TxnID + ". " + commandString + " " + ex.Message, gMyName)
                        ' The arguments match those used in the header pass, so this record does
                        ' not say which child table failed; the log line above carries the SQL
                        ' text that does.
                        NewError(TableNameQB, "Populating Access", ex.Message)
                    End Try
                Else
                    ' This delete runs outside any Try, so an exception escaping
                    ' DeleteChildRecordFromDB here is not caught in this method. No gCancel check
                    ' precedes it, so it still runs for credits without links after a cancel has
                    ' been requested.
                    DeleteChildRecordFromDB("linkedtxnret", itmA.TxnID)
                End If
            Next

            ' Expense lines start only after the link pass has covered every credit, so all links
            ' of all credits are handled before any expense line.
            For Each itmA As VendorCredit In _vendorCreditList
                'expenseLineRetList
                If itmA.expenseLineRetList.Count > 0 Then
                    ' As in the link pass, the Try and the cancel check are reached only when the
                    ' credit has expense lines.
                    Try
                        ' A cancel here leaves the links of every credit written and the expense
                        ' lines of earlier credits written.
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        ' This clears the stored expense lines for this credit before the list
                        ' below is reinserted.
                        DeleteChildRecordFromDB("expenselineret", itmA.TxnID)
                        ' The status text switches to the expense-line name when this pass reaches
                        ' each credit that has expense lines.
                        RaiseEvent StatusEvent("Sending to database: ExpenseLineRet")

                        ' rowCount2 is declared again inside this Try and starts at 0 for each
                        ' credit's expense lines.
                        Dim rowCount2 As Long = 0
                        Dim rowCount2Total As Long = itmA.expenseLineRetList.Count
                        ' Each expense line becomes one insert into expenselineret.
                        For Each itmR In itmA.expenseLineRetList

                            ' Progress runs from 1 to this credit's expense-line count. With three
                            ' lines the events are (1,3), (2,3) and (3,3).
                            rowCount2 += 1
                            RaiseEvent RecordEvent(rowCount2, rowCount2Total)
                            ' The reset keeps the previous expense line's columns out of this
                            ' statement.
                            commandHeader = ""
                            commandData = ""
                            commandString = "INSERT INTO expenselineret ( "
                            ' A fresh command for each line keeps the parameters of different
                            ' lines apart.
                            commandAccess = New OleDbCommand()
                            With commandAccess
                                .Parameters.Clear()
                                ' TxnLineID starts the lists without a comma, and later fields
                                ' prepend one.
                                If itmR.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", itmR.TxnLineID)
                                    commandHeader += "TxnLineID"
                                    commandData += "@TxnLineID"
                                End If


                                ' AccountRef_ListID and AccountRef_FullName are two optional text
                                ' columns, written independently.
                                If itmR.AccountRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@AccountRef_ListID", itmR.AccountRef_ListID)
                                    commandHeader += ",AccountRef_ListID"
                                    commandData += ",@AccountRef_ListID"
                                End If

                                ' An expense line with only an account name inserts
                                ' AccountRef_FullName and leaves the ListID to the table default.
                                If itmR.AccountRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@AccountRef_FullName", itmR.AccountRef_FullName)
                                    commandHeader += ",AccountRef_FullName"
                                    commandData += ",@AccountRef_FullName"
                                End If

                                ' The amount goes through Convert.ToDecimal with the invariant
                                ' culture. Unreadable text throws and skips the rest of this
                                ' credit's expense lines.
                                If itmR.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(itmR.Amount, Globalization.CultureInfo.InvariantCulture))
                                    commandHeader += ",Amount"
                                    commandData += ",@Amount"
                                End If

                                ' Memo is bracketed because it is reserved in Access SQL.
                                If itmR.Memo <> "" Then
                                    .Parameters.AddWithValue("@FooMemo", itmR.Memo)
                                    commandHeader += ",[Memo]"
                                    commandData += ",@FooMemo"
                                End If

                                ' The CustomerRef pair on an expense line is optional, each half
                                ' written only when non-empty.
                                If itmR.CustomerRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_ListID", itmR.CustomerRef_ListID)
                                    commandHeader += ",CustomerRef_ListID"
                                    commandData += ",@CustomerRef_ListID"
                                End If

                                ' CustomerRef_FullName is a plain string parameter.
                                If itmR.CustomerRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_FullName", itmR.CustomerRef_FullName)
                                    commandHeader += ",CustomerRef_FullName"
                                    commandData += ",@CustomerRef_FullName"
                                End If

                                ' The ClassRef pair follows the same independent two-column rule.
                                If itmR.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", itmR.ClassRef_ListID)
                                    commandHeader += ",ClassRef_ListID"
                                    commandData += ",@ClassRef_ListID"
                                End If

                                ' ClassRef_FullName is written only when the line carries it.
                                If itmR.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", itmR.ClassRef_FullName)
                                    commandHeader += ",ClassRef_FullName"
                                    commandData += ",@ClassRef_FullName"
                                End If

                                ' The expense line's own SalesTaxCodeRef pair is written here,
                                ' separate from the header's pair in vendorcredit.
                                If itmR.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", itmR.SalesTaxCodeRef_ListID)
                                    commandHeader += ",SalesTaxCodeRef_ListID"
                                    commandData += ",@SalesTaxCodeRef_ListID"
                                End If

                                ' SalesTaxCodeRef_FullName on the line is not compared with the
                                ' header's value.
                                If itmR.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", itmR.SalesTaxCodeRef_FullName)
                                    commandHeader += ",SalesTaxCodeRef_FullName"
                                    commandData += ",@SalesTaxCodeRef_FullName"
                                End If

                                ' BillableStatus is stored as text, exactly as sent.
                                If itmR.BillableStatus <> "" Then
                                    .Parameters.AddWithValue("@BillableStatus", itmR.BillableStatus)
                                    commandHeader += ",BillableStatus"
                                    commandData += ",@BillableStatus"
                                End If

                                ' SalesRepRef appears on expense lines and item lines but is not
                                ' part of the header statements.
                                If itmR.SalesRepRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_ListID", itmR.SalesRepRef_ListID)
                                    commandHeader += ",SalesRepRef_ListID"
                                    commandData += ",@SalesRepRef_ListID"
                                End If

                                ' SalesRepRef_FullName is independent of SalesRepRef_ListID, like
                                ' the other reference pairs.
                                If itmR.SalesRepRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_FullName", itmR.SalesRepRef_FullName)
                                    commandHeader += ",SalesRepRef_FullName"
                                    commandData += ",@SalesRepRef_FullName"
                                End If

                                ' CustomField1 through CustomField15 follow in numeric order, each
                                ' optional text. A line with only CustomField7 set adds a single
                                ' custom column at that point in the order.
                                If itmR.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", itmR.CustomField1)
                                    commandHeader += ",CustomField1"
                                    commandData += ",@CustomField1"
                                End If

                                If itmR.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", itmR.CustomField2)
                                    commandHeader += ",CustomField2"
                                    commandData += ",@CustomField2"
                                End If

                                If itmR.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", itmR.CustomField3)
                                    commandHeader += ",CustomField3"
                                    commandData += ",@CustomField3"
                                End If

                                If itmR.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", itmR.CustomField4)
                                    commandHeader += ",CustomField4"
                                    commandData += ",@CustomField4"
                                End If

                                If itmR.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", itmR.CustomField5)
                                    commandHeader += ",CustomField5"
                                    commandData += ",@CustomField5"
                                End If

                                ' Skipping an empty custom field shifts no later column. Each
                                ' present field still adds its parameter and its placeholder
                                ' together.
                                If itmR.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", itmR.CustomField6)
                                    commandHeader += ",CustomField6"
                                    commandData += ",@CustomField6"
                                End If

                                If itmR.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", itmR.CustomField7)
                                    commandHeader += ",CustomField7"
                                    commandData += ",@CustomField7"
                                End If

                                If itmR.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", itmR.CustomField8)
                                    commandHeader += ",CustomField8"
                                    commandData += ",@CustomField8"
                                End If

                                If itmR.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", itmR.CustomField9)
                                    commandHeader += ",CustomField9"
                                    commandData += ",@CustomField9"
                                End If

                                ' The custom fields are not parsed, so text such as "10" is bound
                                ' as the string "10", and any conversion to the column type
                                ' happens in the database.
                                If itmR.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", itmR.CustomField10)
                                    commandHeader += ",CustomField10"
                                    commandData += ",@CustomField10"
                                End If

                                If itmR.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", itmR.CustomField11)
                                    commandHeader += ",CustomField11"
                                    commandData += ",@CustomField11"
                                End If

                                If itmR.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", itmR.CustomField12)
                                    commandHeader += ",CustomField12"
                                    commandData += ",@CustomField12"
                                End If

                                If itmR.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", itmR.CustomField13)
                                    commandHeader += ",CustomField13"
                                    commandData += ",@CustomField13"
                                End If

                                If itmR.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", itmR.CustomField14)
                                    commandHeader += ",CustomField14"
                                    commandData += ",@CustomField14"
                                End If

                                ' CustomField15 is the last custom field; PARENT_IDKEY and SeqNum
                                ' come after it.
                                If itmR.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", itmR.CustomField15)
                                    commandHeader += ",CustomField15"
                                    commandData += ",@CustomField15"
                                End If

                                ' PARENT_IDKEY and SeqNum are the last two columns, so in every
                                ' expense insert they follow all the custom fields in both lists.
                                If itmR.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", itmR.PARENT_IDKEY)
                                    commandHeader += ",PARENT_IDKEY"
                                    commandData += ",@PARENT_IDKEY"
                                End If

                                ' This follows the same -1 rule as the linked transactions: the
                                ' sequence number is omitted when unset and sent as text
                                ' otherwise.
                                If (itmR.SeqNum <> -1) Then
                                    .Parameters.AddWithValue("@SeqNum", itmR.SeqNum.ToString)
                                    commandHeader += ",SeqNum"
                                    commandData += ",@SeqNum"
                                End If


                                ' A line with TxnLineID, Amount "40.00" and PARENT_IDKEY set
                                ' yields "INSERT INTO expenselineret (
                                ' TxnLineID,Amount,PARENT_IDKEY ) VALUES (
                                ' @TxnLineID,@Amount,@PARENT_IDKEY )", binding three parameters in
                                ' that order.
                                commandString += commandHeader + " ) VALUES ( " + commandData + " )"
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = commandString
                            End With
                            ' Each expense line is executed as soon as it is built, so lines
                            ' written before a later failure stay in the table.
                            commandAccess.ExecuteNonQuery()
                            commandAccess.Dispose()
                        Next
                    Catch ex As Exception
                        ' The command disposed here may be the failing line's command or one left
                        ' from an earlier step.
                        If commandAccess IsNot Nothing Then commandAccess.Dispose()
                        ' A failure on one expense line skips the remaining lines of that credit
                        ' only.
                        glog.LogEntry(gError, "Error Populating Access db. TxnID:" + itmA.TxnID + ". " + commandString + " " + ex.Message, gMyName)
                        ' As in the other passes, only the message reaches NewError.
                        NewError(TableNameQB, "Populating Access", ex.Message)
                    End Try
                Else
                    ' Credits without expense lines still have their stored lines removed, outside
                    ' any Try and without a cancel check, as in the link pass.
                    DeleteChildRecordFromDB("expenselineret", itmA.TxnID)
                End If
            Next

            ' The item-line pass starts only after every credit's expense lines have been handled.
            For Each itmA As VendorCredit In _vendorCreditList
                'itemLineRetList
                If itmA.itemLineRetList.Count > 0 Then
                    ' The Try wraps the delete and all inserts for this credit's direct item
                    ' lines.
                    Try
                        ' A cancel here stops before the direct item lines and the group lines of
                        ' this credit and of every later one.
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        ' Direct item lines are cleared by the credit's TxnID. This pass runs
                        ' before the group pass, which adds nested lines to the same table under
                        ' each group's TxnLineID.
                        DeleteChildRecordFromDB("itemlineret", itmA.TxnID)
                        ' The status text is raised once for each credit that has item lines.
                        RaiseEvent StatusEvent("Sending to database: ItemLineRet")

                        ' rowCount2 is declared again inside this Try and starts at 0 for each
                        ' credit's item lines.
                        Dim rowCount2 As Long = 0
                        Dim rowCount2Total As Long = itmA.itemLineRetList.Count
                        ' Each direct item line becomes one itemlineret insert.
                        For Each itmR In itmA.itemLineRetList

                            ' Progress for this pass counts direct item lines only, against this
                            ' credit's own total.
                            rowCount2 += 1
                            RaiseEvent RecordEvent(rowCount2, rowCount2Total)
                            ' The reset keeps the previous item line's columns out of this
                            ' statement.
                            commandHeader = ""
                            commandData = ""
                            commandString = "INSERT INTO itemlineret ( "
                            ' A fresh command for each line keeps the parameters of different
                            ' lines apart.
                            commandAccess = New OleDbCommand()
                            With commandAccess
                                .Parameters.Clear()
                                If itmR.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", itmR.TxnLineID)
                                    commandHeader += "TxnLineID"
                                    commandData += "@TxnLineID"
                                End If


                                ' The ItemRef pair is optional on each line, each half written
                                ' independently.
                                If itmR.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", itmR.ItemRef_ListID)
                                    commandHeader += ",ItemRef_ListID"
                                    commandData += ",@ItemRef_ListID"
                                End If

                                If itmR.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", itmR.ItemRef_FullName)
                                    commandHeader += ",ItemRef_FullName"
                                    commandData += ",@ItemRef_FullName"
                                End If

                                ' The SalesRepRef pair is written here too, as on expense lines.
                                If itmR.SalesRepRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_ListID", itmR.SalesRepRef_ListID)
                                    commandHeader += ",SalesRepRef_ListID"
                                    commandData += ",@SalesRepRef_ListID"
                                End If

                                If itmR.SalesRepRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_FullName", itmR.SalesRepRef_FullName)
                                    commandHeader += ",SalesRepRef_FullName"
                                    commandData += ",@SalesRepRef_FullName"
                                End If

                                ' InvSiteRef and InvSiteLocRef are two separate reference pairs,
                                ' each split into ListID and FullName and written independently.
                                If itmR.InvSiteRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", itmR.InvSiteRef_ListID)
                                    commandHeader += ",InvSiteRef_ListID"
                                    commandData += ",@InvSiteRef_ListID"
                                End If

                                If itmR.InvSiteRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", itmR.InvSiteRef_FullName)
                                    commandHeader += ",InvSiteRef_FullName"
                                    commandData += ",@InvSiteRef_FullName"
                                End If

                                ' An InvSiteLocRef can be stored without an InvSiteRef, because
                                ' nothing here ties the two pairs together.
                                If itmR.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", itmR.InvSiteLocRef_ListID)
                                    commandHeader += ",InvSiteLocRef_ListID"
                                    commandData += ",@InvSiteLocRef_ListID"
                                End If

                                If itmR.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", itmR.InvSiteLocRef_FullName)
                                    commandHeader += ",InvSiteLocRef_FullName"
                                    commandData += ",@InvSiteLocRef_FullName"
                                End If

                                ' SerialNumber and LotNumber are plain text and independent of
                                ' each other: a line can carry either, both or neither.
                                If itmR.SerialNumber <> "" Then
                                    .Parameters.AddWithValue("@SerialNumber", itmR.SerialNumber)
                                    commandHeader += ",SerialNumber"
                                    commandData += ",@SerialNumber"
                                End If

                                ' LotNumber is stored as sent, with no format check.
                                If itmR.LotNumber <> "" Then
                                    .Parameters.AddWithValue("@LotNumber", itmR.LotNumber)
                                    commandHeader += ",LotNumber"
                                    commandData += ",@LotNumber"
                                End If

                                ' Desc is a reserved word in Access SQL, so the column stays
                                ' bracketed. Without the brackets the insert does not parse.
                                If itmR.Desc <> "" Then
                                    .Parameters.AddWithValue("@FooDesc", itmR.Desc)
                                    commandHeader += ",[Desc]"
                                    commandData += ",@FooDesc"
                                End If

                                ' Quantity is stored as a decimal, so fractional quantities such
                                ' as "2.5" are kept. Text the invariant culture cannot read throws.
                                If itmR.Quantity <> "" Then
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(itmR.Quantity, Globalization.CultureInfo.InvariantCulture))
                                    commandHeader += ",Quantity"
                                    commandData += ",@Quantity"
                                End If

                                ' UnitOfMeasure is stored as text next to Quantity; nothing here
                                ' checks the two together.
                                If itmR.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", itmR.UnitOfMeasure)
                                    commandHeader += ",UnitOfMeasure"
                                    commandData += ",@UnitOfMeasure"
                                End If


                                ' Cost and Amount both go through Convert.ToDecimal, and either
                                ' one can throw on unreadable text and skip the rest of this
                                ' credit's item lines.
                                If itmR.Cost <> "" Then
                                    .Parameters.AddWithValue("@Cost", Convert.ToDecimal(itmR.Cost, Globalization.CultureInfo.InvariantCulture))
                                    commandHeader += ",Cost"
                                    commandData += ",@Cost"
                                End If

                                If itmR.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(itmR.Amount, Globalization.CultureInfo.InvariantCulture))
                                    commandHeader += ",Amount"
                                    commandData += ",@Amount"
                                End If

                                ' The line's CustomerRef pair is optional, half by half.
                                If itmR.CustomerRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_ListID", itmR.CustomerRef_ListID)
                                    commandHeader += ",CustomerRef_ListID"
                                    commandData += ",@CustomerRef_ListID"
                                End If

                                If itmR.CustomerRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_FullName", itmR.CustomerRef_FullName)
                                    commandHeader += ",CustomerRef_FullName"
                                    commandData += ",@CustomerRef_FullName"
                                End If

                                ' The ClassRef pair follows the same optional two-column rule.
                                If itmR.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", itmR.ClassRef_ListID)
                                    commandHeader += ",ClassRef_ListID"
                                    commandData += ",@ClassRef_ListID"
                                End If

                                If itmR.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", itmR.ClassRef_FullName)
                                    commandHeader += ",ClassRef_FullName"
                                    commandData += ",@ClassRef_FullName"
                                End If

                                ' The line's SalesTaxCodeRef pair is written here, separate from
                                ' the header's.
                                If itmR.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", itmR.SalesTaxCodeRef_ListID)
                                    commandHeader += ",SalesTaxCodeRef_ListID"
                                    commandData += ",@SalesTaxCodeRef_ListID"
                                End If

                                If itmR.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", itmR.SalesTaxCodeRef_FullName)
                                    commandHeader += ",SalesTaxCodeRef_FullName"
                                    commandData += ",@SalesTaxCodeRef_FullName"
                                End If

                                ' BillableStatus is text, exactly as sent.
                                If itmR.BillableStatus <> "" Then
                                    .Parameters.AddWithValue("@BillableStatus", itmR.BillableStatus)
                                    commandHeader += ",BillableStatus"
                                    commandData += ",@BillableStatus"
                                End If

                                ' LinkedTxnID and LinkedTxnLineID are stored as text on the line.
                                ' They are not checked against the linkedtxnret rows written in
                                ' the first pass.
                                If itmR.LinkedTxnID <> "" Then
                                    .Parameters.AddWithValue("@LinkedTxnID", itmR.LinkedTxnID)
                                    commandHeader += ",LinkedTxnID"
                                    commandData += ",@LinkedTxnID"
                                End If

                                ' LinkedTxnLineID can be written without LinkedTxnID, since each
                                ' is tested on its own.
                                If itmR.LinkedTxnLineID <> "" Then
                                    .Parameters.AddWithValue("@LinkedTxnLineID", itmR.LinkedTxnLineID)
                                    commandHeader += ",LinkedTxnLineID"
                                    commandData += ",@LinkedTxnLineID"
                                End If

                                ' The fifteen custom fields follow in numeric order, each optional
                                ' text bound as a string parameter.
                                If itmR.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", itmR.CustomField1)
                                    commandHeader += ",CustomField1"
                                    commandData += ",@CustomField1"
                                End If

                                If itmR.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", itmR.CustomField2)
                                    commandHeader += ",CustomField2"
                                    commandData += ",@CustomField2"
                                End If

                                If itmR.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", itmR.CustomField3)
                                    commandHeader += ",CustomField3"
                                    commandData += ",@CustomField3"
                                End If

                                If itmR.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", itmR.CustomField4)
                                    commandHeader += ",CustomField4"
                                    commandData += ",@CustomField4"
                                End If

                                If itmR.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", itmR.CustomField5)
                                    commandHeader += ",CustomField5"
                                    commandData += ",@CustomField5"
                                End If

                                If itmR.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", itmR.CustomField6)
                                    commandHeader += ",CustomField6"
                                    commandData += ",@CustomField6"
                                End If

                                If itmR.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", itmR.CustomField7)
                                    commandHeader += ",CustomField7"
                                    commandData += ",@CustomField7"
                                End If

                                If itmR.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", itmR.CustomField8)
                                    commandHeader += ",CustomField8"
                                    commandData += ",@CustomField8"
                                End If

                                If itmR.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", itmR.CustomField9)
                                    commandHeader += ",CustomField9"
                                    commandData += ",@CustomField9"
                                End If

                                ' An empty custom field is left out entirely, so the column takes
                                ' its default rather than an empty string.
                                If itmR.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", itmR.CustomField10)
                                    commandHeader += ",CustomField10"
                                    commandData += ",@CustomField10"
                                End If

                                If itmR.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", itmR.CustomField11)
                                    commandHeader += ",CustomField11"
                                    commandData += ",@CustomField11"
                                End If

                                If itmR.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", itmR.CustomField12)
                                    commandHeader += ",CustomField12"
                                    commandData += ",@CustomField12"
                                End If

                                If itmR.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", itmR.CustomField13)
                                    commandHeader += ",CustomField13"
                                    commandData += ",@CustomField13"
                                End If

                                If itmR.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", itmR.CustomField14)
                                    commandHeader += ",CustomField14"
                                    commandData += ",@CustomField14"
                                End If

                                ' CustomField15 is the last custom field, before the key columns.
                                If itmR.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", itmR.CustomField15)
                                    commandHeader += ",CustomField15"
                                    commandData += ",@CustomField15"
                                End If

                                ' PARENT_IDKEY comes after the custom fields and before
                                ' GroupPARENT_IDKEY and SeqNum.
                                If itmR.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", itmR.PARENT_IDKEY)
                                    commandHeader += ",PARENT_IDKEY"
                                    commandData += ",@PARENT_IDKEY"
                                End If

                                ' GroupPARENT_IDKEY is written only when the line carries it.
                                ' Otherwise the column takes its default.
                                If itmR.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", itmR.GroupPARENT_IDKEY)
                                    commandHeader += ",GroupPARENT_IDKEY"
                                    commandData += ",@GroupPARENT_IDKEY"
                                End If

                                ' This follows the same -1 rule for an absent sequence number as
                                ' in the other child tables.
                                If (itmR.SeqNum <> -1) Then
                                    .Parameters.AddWithValue("@SeqNum", itmR.SeqNum.ToString)
                                    commandHeader += ",SeqNum"
                                    commandData += ",@SeqNum"
                                End If


                                ' A line with TxnLineID, ItemRef_ListID, Quantity "2.5" and SeqNum
                                ' 1 yields "INSERT INTO itemlineret (
                                ' TxnLineID,ItemRef_ListID,Quantity,SeqNum ) VALUES (
                                ' @TxnLineID,@ItemRef_ListID,@Quantity,@SeqNum )". Quantity binds
                                ' as 2.5 and SeqNum as "1".
                                commandString += commandHeader + " ) VALUES ( " + commandData + " )"
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = commandString
                            End With
                            ' Each line runs as its own statement as soon as it is built.
                            commandAccess.ExecuteNonQuery()
                            commandAccess.Dispose()
                        Next
                    Catch ex As Exception
                        ' The disposed command may be the failing line's or one from an earlier
                        ' step.
                        If commandAccess IsNot Nothing Then commandAccess.Dispose()
                        ' One catch per credit covers all of its item lines.
                        glog.LogEntry(gError, "Error Populating Access db. TxnID:" + itmA.TxnID + ". " + commandString + " " + ex.Message, gMyName)
                        ' As in the other passes, only the message is recorded here, while the SQL
                        ' text goes to the log line above.
                        NewError(TableNameQB, "Populating Access", ex.Message)
                    End Try
                Else
                    ' The delete in this branch uses the credit's TxnID and runs outside any Try,
                    ' without a cancel check.
                    DeleteChildRecordFromDB("itemlineret", itmA.TxnID)
                End If
            Next

            ' The group pass runs last, after the direct item lines of every credit have been
            ' written to itemlineret.
            For Each itmA As VendorCredit In _vendorCreditList
                'itemGroupLineRetList
                If itmA.itemGroupLineRetList.Count > 0 Then
                    ' The Try wraps the group delete, each group insert and every nested line of
                    ' this credit.
                    Try
                        ' A cancel here still leaves all earlier passes complete for every credit.
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        ' The group rows for this credit are cleared by its TxnID before the
                        ' groups are reinserted.
                        DeleteChildRecordFromDB("itemgrouplineret", itmA.TxnID)
                        ' The status text reads ItemGroupLine, not the table name
                        ' itemgrouplineret.
                        RaiseEvent StatusEvent("Sending to database: ItemGroupLine")

                        ' rowCount2 starts at 0 for each credit's groups.
                        Dim rowCount2 As Long = 0
                        Dim rowCount2Total As Long = itmA.itemGroupLineRetList.Count
                        ' Each group is written first, and then its nested item lines are written
                        ' under the group's TxnLineID.
                        For Each itmR In itmA.itemGroupLineRetList

                            ' Progress is raised before each group insert is built.
                            rowCount2 += 1
                            RaiseEvent RecordEvent(rowCount2, rowCount2Total)
                            ' The reset keeps the previous group's columns, and the last nested
                            ' line's columns, out of this statement.
                            commandHeader = ""
                            commandData = ""
                            commandString = "INSERT INTO itemgrouplineret ( "
                            ' The nested lines of the previous group reused commandAccess, so each
                            ' group gets a fresh command.
                            commandAccess = New OleDbCommand()
                            With commandAccess
                                .Parameters.Clear()
                                ' The group's TxnLineID is its first column, and the same value
                                ' later keys the removal of its nested item lines.
                                If itmR.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", itmR.TxnLineID)
                                    commandHeader += "TxnLineID"
                                    commandData += "@TxnLineID"
                                End If

                                'ItemRef
                                If itmR.ItemRef_ListID <> "" Then
                                    ' A group row can carry both an ItemRef pair and an
                                    ' ItemGroupRef pair. Each of the four halves is optional.
                                    .Parameters.AddWithValue("@ItemRef_ListID", itmR.ItemRef_ListID)
                                    commandHeader += ",ItemRef_ListID"
                                    commandData += ",@ItemRef_ListID"
                                End If

                                If itmR.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", itmR.ItemRef_FullName)
                                    commandHeader += ",ItemRef_FullName"
                                    commandData += ",@ItemRef_FullName"
                                End If

                                ' ItemGroupRef_ListID and ItemGroupRef_FullName are written
                                ' independently, like every other reference pair.
                                If itmR.ItemGroupRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", itmR.ItemGroupRef_ListID)
                                    commandHeader += ",ItemGroupRef_ListID"
                                    commandData += ",@ItemGroupRef_ListID"
                                End If

                                If itmR.ItemGroupRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", itmR.ItemGroupRef_FullName)
                                    commandHeader += ",ItemGroupRef_FullName"
                                    commandData += ",@ItemGroupRef_FullName"
                                End If

                                ' Desc is bracketed for the same reserved-word reason as in the
                                ' item lines.
                                If itmR.Desc <> "" Then
                                    .Parameters.AddWithValue("@FooDesc", itmR.Desc)
                                    commandHeader += ",[Desc]"
                                    commandData += ",@FooDesc"
                                End If

                                ' The group's Quantity is parsed with the invariant culture like
                                ' line quantities, so "3" binds 3.
                                If itmR.Quantity <> "" Then
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(itmR.Quantity, Globalization.CultureInfo.InvariantCulture))
                                    commandHeader += ",Quantity"
                                    commandData += ",@Quantity"
                                End If

                                ' UnitOfMeasure on the group is stored as text.
                                If itmR.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", itmR.UnitOfMeasure)
                                    commandHeader += ",UnitOfMeasure"
                                    commandData += ",@UnitOfMeasure"
                                End If

                                ' TotalAmount is parsed with the invariant culture like the other
                                ' amounts.
                                If itmR.TotalAmount <> "" Then
                                    ' A TotalAmount such as "99.90" binds 99.90. The sum of the
                                    ' nested line amounts is not checked against it.
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(itmR.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                                    commandHeader += ",TotalAmount"
                                    commandData += ",@TotalAmount"
                                End If

                                ' The group row carries its own fifteen custom fields, separate
                                ' from those of its nested lines.
                                If itmR.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", itmR.CustomField1)
                                    commandHeader += ",CustomField1"
                                    commandData += ",@CustomField1"
                                End If

                                If itmR.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", itmR.CustomField2)
                                    commandHeader += ",CustomField2"
                                    commandData += ",@CustomField2"
                                End If

                                If itmR.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", itmR.CustomField3)
                                    commandHeader += ",CustomField3"
                                    commandData += ",@CustomField3"
                                End If

                                If itmR.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", itmR.CustomField4)
                                    commandHeader += ",CustomField4"
                                    commandData += ",@CustomField4"
                                End If

                                If itmR.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", itmR.CustomField5)
                                    commandHeader += ",CustomField5"
                                    commandData += ",@CustomField5"
                                End If

                                If itmR.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", itmR.CustomField6)
                                    commandHeader += ",CustomField6"
                                    commandData += ",@CustomField6"
                                End If

                                If itmR.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", itmR.CustomField7)
                                    commandHeader += ",CustomField7"
                                    commandData += ",@CustomField7"
                                End If

                                If itmR.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", itmR.CustomField8)
                                    commandHeader += ",CustomField8"
                                    commandData += ",@CustomField8"
                                End If

                                If itmR.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", itmR.CustomField9)
                                    commandHeader += ",CustomField9"
                                    commandData += ",@CustomField9"
                                End If

                                If itmR.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", itmR.CustomField10)
                                    commandHeader += ",CustomField10"
                                    commandData += ",@CustomField10"
                                End If

                                If itmR.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", itmR.CustomField11)
                                    commandHeader += ",CustomField11"
                                    commandData += ",@CustomField11"
                                End If

                                If itmR.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", itmR.CustomField12)
                                    commandHeader += ",CustomField12"
                                    commandData += ",@CustomField12"
                                End If

                                If itmR.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", itmR.CustomField13)
                                    commandHeader += ",CustomField13"
                                    commandData += ",@CustomField13"
                                End If

                                If itmR.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", itmR.CustomField14)
                                    commandHeader += ",CustomField14"
                                    commandData += ",@CustomField14"
                                End If

                                If itmR.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", itmR.CustomField15)
                                    commandHeader += ",CustomField15"
                                    commandData += ",@CustomField15"
                                End If

                                ' The group row has PARENT_IDKEY but no GroupPARENT_IDKEY column;
                                ' that column appears only on item lines.
                                If itmR.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", itmR.PARENT_IDKEY)
                                    commandHeader += ",PARENT_IDKEY"
                                    commandData += ",@PARENT_IDKEY"
                                End If

                                ' A SeqNum of 0 or above is written as text, and only -1 is left
                                ' out.
                                If (itmR.SeqNum <> -1) Then
                                    .Parameters.AddWithValue("@SeqNum", itmR.SeqNum.ToString)
                                    commandHeader += ",SeqNum"
                                    commandData += ",@SeqNum"
                                End If


                                ' A group with TxnLineID, ItemGroupRef_ListID and TotalAmount
                                ' "99.90" set yields "INSERT INTO itemgrouplineret (
                                ' TxnLineID,ItemGroupRef_ListID,TotalAmount ) VALUES (
                                ' @TxnLineID,@ItemGroupRef_ListID,@TotalAmount )".
                                commandString += commandHeader + " ) VALUES ( " + commandData + " )"
                                ' Connection and text are attached only after the group's lists
                                ' are complete.
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = commandString
                            End With
                            ' The group row is inserted before its nested lines. If this insert
                            ' throws, its nested lines and all later groups of the same credit are
                            ' skipped by the catch below.
                            commandAccess.ExecuteNonQuery()
                            ' The group command is disposed before the nested inserts reuse the
                            ' commandAccess field.
                            commandAccess.Dispose()
                            ' The nested item lines of a group are cleared by the group line's
                            ' TxnLineID, not by the credit's TxnID. They are written into the same
                            ' itemlineret table that the item-line pass filled earlier. Only the
                            ' group, not the whole credit, is rewritten at this point.
                            DeleteChildRecordFromDB("itemlineret", itmR.TxnLineID)
                            ' Nested lines raise no RecordEvent, so progress during this pass
                            ' counts group lines only.
                            For Each itmR2 In itmR.itemLineRetList
                                ' The three strings are reset for each nested line, so a nested
                                ' insert never inherits the group's columns or a sibling line's.
                                commandHeader = ""
                                commandData = ""
                                commandString = "INSERT INTO itemlineret ( "
                                ' Each nested line gets a fresh command in the shared field,
                                ' replacing the disposed group command.
                                commandAccess = New OleDbCommand()
                                With commandAccess
                                    .Parameters.Clear()
                                    ' The nested lines use the same column order and rules as the
                                    ' direct item lines above. The parameter order must match the
                                    ' placeholder order here too.
                                    If itmR2.TxnLineID <> "" Then
                                        .Parameters.AddWithValue("@TxnLineID", itmR2.TxnLineID)
                                        commandHeader += "TxnLineID"
                                        commandData += "@TxnLineID"
                                    End If


                                    ' The nested ItemRef pair is optional, half by half, as on
                                    ' direct lines.
                                    If itmR2.ItemRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_ListID", itmR2.ItemRef_ListID)
                                        commandHeader += ",ItemRef_ListID"
                                        commandData += ",@ItemRef_ListID"
                                    End If

                                    If itmR2.ItemRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", itmR2.ItemRef_FullName)
                                        commandHeader += ",ItemRef_FullName"
                                        commandData += ",@ItemRef_FullName"
                                    End If

                                    If itmR2.SalesRepRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesRepRef_ListID", itmR2.SalesRepRef_ListID)
                                        commandHeader += ",SalesRepRef_ListID"
                                        commandData += ",@SalesRepRef_ListID"
                                    End If

                                    If itmR2.SalesRepRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesRepRef_FullName", itmR2.SalesRepRef_FullName)
                                        commandHeader += ",SalesRepRef_FullName"
                                        commandData += ",@SalesRepRef_FullName"
                                    End If

                                    ' The nested InvSiteRef and InvSiteLocRef pairs are written
                                    ' independently.
                                    If itmR2.InvSiteRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_ListID", itmR2.InvSiteRef_ListID)
                                        commandHeader += ",InvSiteRef_ListID"
                                        commandData += ",@InvSiteRef_ListID"
                                    End If

                                    If itmR2.InvSiteRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_FullName", itmR2.InvSiteRef_FullName)
                                        commandHeader += ",InvSiteRef_FullName"
                                        commandData += ",@InvSiteRef_FullName"
                                    End If

                                    If itmR2.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", itmR2.InvSiteLocRef_ListID)
                                        commandHeader += ",InvSiteLocRef_ListID"
                                        commandData += ",@InvSiteLocRef_ListID"
                                    End If

                                    If itmR2.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", itmR2.InvSiteLocRef_FullName)
                                        commandHeader += ",InvSiteLocRef_FullName"
                                        commandData += ",@InvSiteLocRef_FullName"
                                    End If

                                    If itmR2.SerialNumber <> "" Then
                                        .Parameters.AddWithValue("@SerialNumber", itmR2.SerialNumber)
                                        commandHeader += ",SerialNumber"
                                        commandData += ",@SerialNumber"
                                    End If

                                    If itmR2.LotNumber <> "" Then
                                        .Parameters.AddWithValue("@LotNumber", itmR2.LotNumber)
                                        commandHeader += ",LotNumber"
                                        commandData += ",@LotNumber"
                                    End If

                                    ' Desc is bracketed because it is reserved in Access SQL.
                                    If itmR2.Desc <> "" Then
                                        .Parameters.AddWithValue("@FooDesc", itmR2.Desc)
                                        commandHeader += ",[Desc]"
                                        commandData += ",@FooDesc"
                                    End If

                                    ' A nested quantity such as "2.5" binds 2.5 under the
                                    ' invariant culture.
                                    If itmR2.Quantity <> "" Then
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(itmR2.Quantity, Globalization.CultureInfo.InvariantCulture))
                                        commandHeader += ",Quantity"
                                        commandData += ",@Quantity"
                                    End If

                                    If itmR2.UnitOfMeasure <> "" Then
                                        .Parameters.AddWithValue("@UnitOfMeasure", itmR2.UnitOfMeasure)
                                        commandHeader += ",UnitOfMeasure"
                                        commandData += ",@UnitOfMeasure"
                                    End If


                                    ' Cost and Amount of a nested line are parsed separately.
                                    ' Either can throw and end the group pass for this credit.
                                    If itmR2.Cost <> "" Then
                                        .Parameters.AddWithValue("@Cost", Convert.ToDecimal(itmR2.Cost, Globalization.CultureInfo.InvariantCulture))
                                        commandHeader += ",Cost"
                                        commandData += ",@Cost"
                                    End If

                                    If itmR2.Amount <> "" Then
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(itmR2.Amount, Globalization.CultureInfo.InvariantCulture))
                                        commandHeader += ",Amount"
                                        commandData += ",@Amount"
                                    End If

                                    If itmR2.CustomerRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@CustomerRef_ListID", itmR2.CustomerRef_ListID)
                                        commandHeader += ",CustomerRef_ListID"
                                        commandData += ",@CustomerRef_ListID"
                                    End If

                                    If itmR2.CustomerRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@CustomerRef_FullName", itmR2.CustomerRef_FullName)
                                        commandHeader += ",CustomerRef_FullName"
                                        commandData += ",@CustomerRef_FullName"
                                    End If

                                    If itmR2.ClassRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", itmR2.ClassRef_ListID)
                                        commandHeader += ",ClassRef_ListID"
                                        commandData += ",@ClassRef_ListID"
                                    End If

                                    If itmR2.ClassRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", itmR2.ClassRef_FullName)
                                        commandHeader += ",ClassRef_FullName"
                                        commandData += ",@ClassRef_FullName"
                                    End If

                                    If itmR2.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", itmR2.SalesTaxCodeRef_ListID)
                                        commandHeader += ",SalesTaxCodeRef_ListID"
                                        commandData += ",@SalesTaxCodeRef_ListID"
                                    End If

                                    If itmR2.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", itmR2.SalesTaxCodeRef_FullName)
                                        commandHeader += ",SalesTaxCodeRef_FullName"
                                        commandData += ",@SalesTaxCodeRef_FullName"
                                    End If

                                    If itmR2.BillableStatus <> "" Then
                                        .Parameters.AddWithValue("@BillableStatus", itmR2.BillableStatus)
                                        commandHeader += ",BillableStatus"
                                        commandData += ",@BillableStatus"
                                    End If

                                    ' Nested LinkedTxnID and LinkedTxnLineID are stored as text
                                    ' without any cross-check.
                                    If itmR2.LinkedTxnID <> "" Then
                                        .Parameters.AddWithValue("@LinkedTxnID", itmR2.LinkedTxnID)
                                        commandHeader += ",LinkedTxnID"
                                        commandData += ",@LinkedTxnID"
                                    End If

                                    If itmR2.LinkedTxnLineID <> "" Then
                                        .Parameters.AddWithValue("@LinkedTxnLineID", itmR2.LinkedTxnLineID)
                                        commandHeader += ",LinkedTxnLineID"
                                        commandData += ",@LinkedTxnLineID"
                                    End If

                                    ' The nested line's fifteen custom fields follow, each
                                    ' optional text.
                                    If itmR2.CustomField1 <> "" Then
                                        .Parameters.AddWithValue("@CustomField1", itmR2.CustomField1)
                                        commandHeader += ",CustomField1"
                                        commandData += ",@CustomField1"
                                    End If

                                    If itmR2.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@CustomField2", itmR2.CustomField2)
                                        commandHeader += ",CustomField2"
                                        commandData += ",@CustomField2"
                                    End If

                                    If itmR2.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@CustomField3", itmR2.CustomField3)
                                        commandHeader += ",CustomField3"
                                        commandData += ",@CustomField3"
                                    End If

                                    If itmR2.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@CustomField4", itmR2.CustomField4)
                                        commandHeader += ",CustomField4"
                                        commandData += ",@CustomField4"
                                    End If

                                    If itmR2.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@CustomField5", itmR2.CustomField5)
                                        commandHeader += ",CustomField5"
                                        commandData += ",@CustomField5"
                                    End If

                                    If itmR2.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@CustomField6", itmR2.CustomField6)
                                        commandHeader += ",CustomField6"
                                        commandData += ",@CustomField6"
                                    End If

                                    If itmR2.CustomField7 <> "" Then
                                        .Parameters.AddWithValue("@CustomField7", itmR2.CustomField7)
                                        commandHeader += ",CustomField7"
                                        commandData += ",@CustomField7"
                                    End If

                                    If itmR2.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@CustomField8", itmR2.CustomField8)
                                        commandHeader += ",CustomField8"
                                        commandData += ",@CustomField8"
                                    End If

                                    If itmR2.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@CustomField9", itmR2.CustomField9)
                                        commandHeader += ",CustomField9"
                                        commandData += ",@CustomField9"
                                    End If

                                    If itmR2.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@CustomField10", itmR2.CustomField10)
                                        commandHeader += ",CustomField10"
                                        commandData += ",@CustomField10"
                                    End If

                                    If itmR2.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@CustomField11", itmR2.CustomField11)
                                        commandHeader += ",CustomField11"
                                        commandData += ",@CustomField11"
                                    End If

                                    If itmR2.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@CustomField12", itmR2.CustomField12)
                                        commandHeader += ",CustomField12"
                                        commandData += ",@CustomField12"
                                    End If

                                    If itmR2.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@CustomField13", itmR2.CustomField13)
                                        commandHeader += ",CustomField13"
                                        commandData += ",@CustomField13"
                                    End If

                                    If itmR2.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@CustomField14", itmR2.CustomField14)
                                        commandHeader += ",CustomField14"
                                        commandData += ",@CustomField14"
                                    End If

                                    If itmR2.CustomField15 <> "" Then
                                        .Parameters.AddWithValue("@CustomField15", itmR2.CustomField15)
                                        commandHeader += ",CustomField15"
                                        commandData += ",@CustomField15"
                                    End If

                                    ' Nested lines take PARENT_IDKEY and GroupPARENT_IDKEY from
                                    ' the line object itself. This loop does not fill them from
                                    ' the group or the credit.
                                    If itmR2.PARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", itmR2.PARENT_IDKEY)
                                        commandHeader += ",PARENT_IDKEY"
                                        commandData += ",@PARENT_IDKEY"
                                    End If

                                    If itmR2.GroupPARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", itmR2.GroupPARENT_IDKEY)
                                        commandHeader += ",GroupPARENT_IDKEY"
                                        commandData += ",@GroupPARENT_IDKEY"
                                    End If

                                    ' This follows the same -1 rule: an absent sequence number is
                                    ' omitted, and the value is sent as text otherwise.
                                    If (itmR2.SeqNum <> -1) Then
                                        .Parameters.AddWithValue("@SeqNum", itmR2.SeqNum.ToString)
                                        commandHeader += ",SeqNum"
                                        commandData += ",@SeqNum"
                                    End If


                                    ' A nested line with TxnLineID, ItemRef_FullName and
                                    ' GroupPARENT_IDKEY set yields "INSERT INTO itemlineret (
                                    ' TxnLineID,ItemRef_FullName,GroupPARENT_IDKEY ) VALUES (
                                    ' @TxnLineID,@ItemRef_FullName,@GroupPARENT_IDKEY )".
                                    commandString += commandHeader + " ) VALUES ( " + commandData + " )"
                                    .Connection = oConnAccess
                                    .CommandType = CommandType.Text
                                    .CommandText = commandString
                                End With
                                ' Nested lines run one statement each. No counter or progress
                                ' event records them.
                                commandAccess.ExecuteNonQuery()
                                commandAccess.Dispose()
                            Next
                        Next
                    Catch ex As Exception
                        ' The command disposed here may be a nested line's command, the group's,
                        ' or one from an earlier step.
                        If commandAccess IsNot Nothing Then commandAccess.Dispose()
                        ' A single catch covers a credit's groups and all their nested lines. A
                        ' failure in a nested line skips the remaining nested lines and groups of
                        ' that credit.
                        glog.LogEntry(gError, "Error Populating Access db. TxnID:" + itmA.TxnID + ". " + commandString + " " + ex.Message, gMyName)
                        ' Only the message reaches NewError, as in every pass.
                        NewError(TableNameQB, "Populating Access", ex.Message)
                    End Try
                Else
                    ' Credits without groups have only their group rows removed here. Their nested
                    ' item lines in itemlineret are not deleted by this branch, since the nested
                    ' delete runs only inside the group loop.
                    DeleteChildRecordFromDB("itemgrouplineret", itmA.TxnID)
                End If
            Next

        End If

    End Sub


End Class
