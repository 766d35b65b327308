Imports System.xml
Imports MySql.Data.MySqlClient
Imports System.Data.OleDb
Imports System.Data
Imports System.Data.Odbc
Imports SDKDatabase
Imports Oracle.ManagedDataAccess.Client

Partial Public Class CreditCardCharges

#Region "MySQLServerPopulate"

    'ExpenseLineRet and ItemLineRet and ItemGroupLineRet
    Private Sub MySQLServerPopulate(ByVal _creditCardChargeList As List(Of CreditCardCharge))
        ' Sends each charge as an UPDATE when a row with its TxnID is found, otherwise as an
        ' INSERT. Then, if sub-tables are enabled, it replaces the charge's expense, item and
        ' item-group lines in three separate passes. The string variables live at method level so
        ' the Catch blocks can log the last statement built.
        Dim strSelect As String = ""
        ' strInsert is reset only when a new statement starts. A Catch therefore logs the text
        ' built so far for the current statement. If the COUNT lookup throws, it logs the previous
        ' charge's statement, or "" for the first charge. If a conversion throws partway through
        ' an UPDATE, it logs the SET list up to the column that failed.
        Dim strInsert As String = ""
        ' strFields is the comma-joined column list of the INSERT being built. It is joined onto
        ' strInsert only after the last column is added. If a conversion throws before then, the
        ' logged strInsert shows just the "INSERT INTO table ( " prefix with no columns.
        Dim strFields As String = ""
        ' strValues is the placeholder list that runs alongside strFields. Every append to one has
        ' a twin append to the other in the same If block, so the third name in strFields always
        ' matches the third placeholder here.
        Dim strValues As String = ""
        ' mysqlCount is set only when the lookup below runs. When that lookup is skipped, the
        ' branch at the UPDATE/INSERT test reuses the count from the last charge that did run it,
        ' or 0 if none has. So with the lookup off from the start, every charge takes the INSERT
        ' path.
        Dim mysqlCount As Object = 0
        ' After the header loop ends, this variable still refers to the last charge in the list.
        ' Each child pass then reassigns it as it walks the list again from the start.
        Dim oMySQLCreditCardCharge As CreditCardCharge

        ' The loop variable is declared above and reused by the child passes, and each Catch reads
        ' it to log the failing charge's TxnID.
        For Each oMySQLCreditCardCharge In _creditCardChargeList

            ' The Try covers the status events, the cancel check, the COUNT lookup and the write.
            ' An exception from any of them, including one thrown by an event handler, is logged
            ' and recorded the same way as a failed write.
            Try
                ' Raised once per charge, so listeners see the same status text repeated for each
                ' row.
                RaiseEvent StatusEvent("Sending to database: CreditCardCharge")

                ' gRecordSent is bumped before the cancel check and before any SQL runs. It counts
                ' charges attempted, including ones that later fail or are cancelled, not charges
                ' written.
                gRecordSent = gRecordSent + 1
                ' gtotalRecord is only read here, so the second argument stays the same for the
                ' whole header loop while the first climbs by one per charge. With 100 charges,
                ' listeners see (1,100), (2,100) and so on up to (100,100), unless a cancel stops
                ' it first.
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' Cancel is checked once per charge, before its SQL. Charges already sent stay
                ' written, and Exit Sub skips all three child passes, so no child rows are
                ' replaced on a cancelled run.
                If gCancel = True Then
                    ' The Sub returns normally after a cancel, without throwing and with no value,
                    ' so this event is the only signal the caller's listeners get that the run
                    ' stopped early.
                    RaiseEvent CancelEvent()
                    ' The command built for the previous charge was already disposed after its
                    ' statement or in its Catch. Leaving here therefore abandons no command
                    ' created by this method.
                    Exit Sub
                End If

                ' The COUNT lookup runs when user-data support is on, gAppendData is empty or a
                ' refresh is writing. In every other case no row is looked up, and the
                ' UPDATE/INSERT choice rests on whatever mysqlCount already holds.
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    'If transaction is already there, we don't to check by txnid. We just need to add the data.
                    strSelect = "SELECT COUNT(*) FROM creditcardcharge WHERE TxnID = @TxnID"
                    ' The lookup runs on oConnMySQL, the same connection the UPDATE or INSERT
                    ' uses. TxnID is bound as a parameter rather than pasted into the text, so
                    ' quotes inside a TxnID cannot change the statement.
                    commandMySQL = New MySqlCommand(strSelect, oConnMySQL)
                    ' If() turns a Nothing TxnID into an empty string, so the parameter always has
                    ' a value and the query counts rows whose TxnID is ''.
                    commandMySQL.Parameters.AddWithValue("@TxnID", If(oMySQLCreditCardCharge.TxnID, ""))
                    ' For COUNT(*), ExecuteScalar returns a non-null count, never an empty result.
                    ' If a TxnID is stored twice, the count is 2. That still selects the UPDATE
                    ' path, and its WHERE clause then changes both rows.
                    mysqlCount = commandMySQL.ExecuteScalar()
                    ' The lookup command is disposed at once because commandMySQL is about to be
                    ' pointed at a new command for the write. Otherwise the old command would be
                    ' dropped without being disposed.
                    commandMySQL.Dispose()
                End If


                ' mysqlCount is an Object holding whatever ExecuteScalar returned, so this
                ' comparison is late-bound and compiles only with Option Strict Off. Any count
                ' above zero means update, and zero means insert.
                If mysqlCount > 0 Then
                    ' The SET list begins with TimeCreated with no leading comma, and every later
                    ' column appends ",Column=@Column". When TimeCreated is empty, the leading
                    ' comma is removed after LSData. Example: with TimeCreated and Amount present it
                    ' reads "UPDATE creditcardcharge Set
                    ' TimeCreated=@TimeCreated,Amount=@Amount,LSData=@LSData WHERE TxnID=@TxnID".
                    strInsert = "UPDATE creditcardcharge Set "
                    ' The write gets a fresh command rather than reusing the lookup's. No @TxnID
                    ' from the COUNT query carries over into its parameters, which is why @TxnID
                    ' is added again just before the WHERE clause.
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        ' Each `<> ""` test is also false for Nothing, because VB compares a
                        ' Nothing string as equal to "". An empty or missing field is left out of
                        ' the SET list, so an update never clears a stored column: the row keeps
                        ' its old value for that field.
                        .Parameters.Clear()
                        '                    FieldName                                  Column Name
                        If oMySQLCreditCardCharge.TimeCreated <> "" Then
                            ' Text fields are converted to typed values before AddWithValue, so
                            ' the parameter takes its MySQL type from the .NET type (DateTime,
                            ' Decimal, Integer, Boolean) rather than being sent as a string.
                            ' Convert.ToDateTime parses with the current culture. If the text
                            ' carries a UTC offset, the result is shifted to the machine's local
                            ' time. Unparseable text throws FormatException, and the Catch logs
                            ' and skips the whole charge.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(oMySQLCreditCardCharge.TimeCreated))
                            strInsert = strInsert & "TimeCreated=@TimeCreated"
                        End If
                        ' TimeModified goes through the same DateTime conversion as TimeCreated.
                        ' Both timestamps must parse, or the whole UPDATE for this charge is
                        ' skipped, including every field that converted without trouble.
                        If oMySQLCreditCardCharge.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(oMySQLCreditCardCharge.TimeModified))
                            strInsert = strInsert & ",TimeModified=@TimeModified"
                        End If
                        If oMySQLCreditCardCharge.EditSequence <> "" Then
                            ' EditSequence is bound as text with no conversion, so any non-empty
                            ' value gets past this step. Whether it fits the column is decided
                            ' only when MySQL runs the statement.
                            .Parameters.AddWithValue("@EditSequence", oMySQLCreditCardCharge.EditSequence)
                            strInsert = strInsert & ",EditSequence=@EditSequence"
                        End If
                        If oMySQLCreditCardCharge.TxnNumber <> "" Then
                            ' Integer.Parse takes whole numbers only, within Int32 range. "42"
                            ' works, "42.0" throws FormatException, and "3000000000" throws
                            ' OverflowException. Either way the charge is logged and skipped.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(oMySQLCreditCardCharge.TxnNumber))
                            strInsert = strInsert & ",TxnNumber=@TxnNumber"
                        End If
                        ' The ListID and FullName of each reference are tested separately, so an
                        ' update can change one and leave the other as stored. For example, a
                        ' charge with only AccountRef_FullName set rewrites the name and keeps the
                        ' row's old AccountRef_ListID.
                        If oMySQLCreditCardCharge.AccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@AccountRef_ListID", oMySQLCreditCardCharge.AccountRef_ListID)
                            strInsert = strInsert & ",AccountRef_ListID=@AccountRef_ListID"
                        End If
                        If oMySQLCreditCardCharge.AccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@AccountRef_FullName", oMySQLCreditCardCharge.AccountRef_FullName)
                            strInsert = strInsert & ",AccountRef_FullName=@AccountRef_FullName"
                        End If
                        ' Both payee columns are optional. A charge with neither set leaves the
                        ' stored payee untouched on update.
                        If oMySQLCreditCardCharge.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", oMySQLCreditCardCharge.PayeeEntityRef_ListID)
                            strInsert = strInsert & ",PayeeEntityRef_ListID=@PayeeEntityRef_ListID"
                        End If
                        If oMySQLCreditCardCharge.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", oMySQLCreditCardCharge.PayeeEntityRef_FullName)
                            strInsert = strInsert & ",PayeeEntityRef_FullName=@PayeeEntityRef_FullName"
                        End If
                        If oMySQLCreditCardCharge.TxnDate <> "" Then
                            ' A date-only string yields a DateTime at midnight of that day, and
                            ' that full value is what gets bound. The time part of the column is
                            ' then zero.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(oMySQLCreditCardCharge.TxnDate))
                            strInsert = strInsert & ",TxnDate=@TxnDate"
                        End If
                        ' The invariant culture reads "," as a thousands separator and does not
                        ' check group sizes. "1,234.50" becomes 1234.50, but "12,50", written with
                        ' a comma as the decimal mark, becomes 1250. Text with an exponent such as
                        ' "1E3" throws, because the Number style used for decimals does not allow
                        ' exponents.
                        If oMySQLCreditCardCharge.Amount <> "" Then
                            ' Convert.ToDecimal uses the invariant culture, so "12.50" becomes
                            ' 12.50 whatever the machine's decimal separator.
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(oMySQLCreditCardCharge.Amount, Globalization.CultureInfo.InvariantCulture))
                            strInsert = strInsert & ",Amount=@Amount"
                        End If
                        ' The currency ListID and FullName follow the same independent rule as the
                        ' account and payee pairs. Either one alone is written, and the other
                        ' stays as stored.
                        If oMySQLCreditCardCharge.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", oMySQLCreditCardCharge.CurrencyRef_ListID)
                            strInsert = strInsert & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If
                        If oMySQLCreditCardCharge.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", oMySQLCreditCardCharge.CurrencyRef_FullName)
                            strInsert = strInsert & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If
                        ' Decimal keeps the digits exactly as written, so "1.2345" is bound as
                        ' 1.2345 with no binary rounding. A leading minus sign is accepted,
                        ' because no range check is applied here.
                        If oMySQLCreditCardCharge.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(oMySQLCreditCardCharge.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            strInsert = strInsert & ",ExchangeRate=@ExchangeRate"
                        End If
                        ' AmountInHomeCurrency is taken as given, not computed from Amount and
                        ' ExchangeRate. The three stored values agree only as far as the source
                        ' values agree.
                        If oMySQLCreditCardCharge.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(oMySQLCreditCardCharge.AmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            strInsert = strInsert & ",AmountInHomeCurrency=@AmountInHomeCurrency"
                        End If
                        If oMySQLCreditCardCharge.RefNumber <> "" Then
                            ' RefNumber is bound as text even when it looks numeric, so a value
                            ' such as "00042" keeps its leading zeros in the parameter.
                            .Parameters.AddWithValue("@RefNumber", oMySQLCreditCardCharge.RefNumber)
                            strInsert = strInsert & ",RefNumber=@RefNumber"
                        End If
                        If oMySQLCreditCardCharge.Memo <> "" Then
                            ' Memo goes in as a parameter value, so apostrophes, semicolons or
                            ' line breaks in it are stored as data and never become part of the
                            ' SQL text.
                            .Parameters.AddWithValue("@Memo", oMySQLCreditCardCharge.Memo)
                            strInsert = strInsert & ",Memo=@Memo"
                        End If
                        If oMySQLCreditCardCharge.IsTaxIncluded <> "" Then
                            ' Convert.ToBoolean on a string accepts only "true" or "false", in any
                            ' letter case. Text such as "1" or "yes" throws, and the charge is
                            ' skipped.
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(oMySQLCreditCardCharge.IsTaxIncluded))
                            strInsert = strInsert & ",IsTaxIncluded=@IsTaxIncluded"
                        End If
                        ' The sales tax code pair is tested like the other references. Each half
                        ' is written only when present, and an empty half is neither cleared nor
                        ' overwritten.
                        If oMySQLCreditCardCharge.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", oMySQLCreditCardCharge.SalesTaxCodeRef_ListID)
                            strInsert = strInsert & ",SalesTaxCodeRef_ListID=@SalesTaxCodeRef_ListID"
                        End If
                        If oMySQLCreditCardCharge.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", oMySQLCreditCardCharge.SalesTaxCodeRef_FullName)
                            strInsert = strInsert & ",SalesTaxCodeRef_FullName=@SalesTaxCodeRef_FullName"
                        End If
                        If oMySQLCreditCardCharge.ExternalGUID <> "" Then
                            ' ExternalGUID is bound as plain text. Its format is not checked
                            ' before the statement runs.
                            .Parameters.AddWithValue("@ExternalGUID", oMySQLCreditCardCharge.ExternalGUID)
                            strInsert = strInsert & ",ExternalGUID=@ExternalGUID"
                        End If
                        ' LSData is blanked on every update, whatever the charge holds. The INSERT
                        ' branch never names LSData, so new rows get the column's default.
                        .Parameters.AddWithValue("@LSData", "")
                        ' LSData is always appended, so the SET list is never empty. A charge with
                        ' every optional field empty still produces "UPDATE creditcardcharge Set
                        ' ,LSData=@LSData", and the next line turns that into a valid statement.
                        strInsert = strInsert & ",LSData=@LSData"
                        ' The Replace matches only the exact text "Set ,", so it changes anything
                        ' only when TimeCreated was absent. It runs before UserData is appended,
                        ' so UserData can keep its leading comma and still join the list
                        ' correctly.
                        strInsert = strInsert.Replace("UPDATE creditcardcharge Set ,", "UPDATE creditcardcharge Set ")
                        ' UserData is written only when non-empty. An empty value keeps what the
                        ' row already has instead of clearing it.
                        If oMySQLCreditCardCharge.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", oMySQLCreditCardCharge.UserData)
                            strInsert = strInsert & ",UserData=@UserData"
                        End If

                        ' The row is matched on the same TxnID value the existence check counted.
                        .Parameters.AddWithValue("@TxnID", If(oMySQLCreditCardCharge.TxnID, ""))
                        ' MySql.Data binds @name placeholders by name, so @TxnID can be added last
                        ' to the collection even though the statement's other parameters came
                        ' before it in a different order.
                        strInsert = strInsert & " WHERE TxnID=@TxnID"

                        ' The command runs on the shared oConnMySQL, which must already be open. A
                        ' closed connection makes every ExecuteNonQuery throw, so every charge
                        ' would be logged as failed.
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        ' CommandText is set only once the statement is complete. The parameters
                        ' added above are bound when the command executes, not when they were
                        ' added.
                        .CommandText = strInsert
                    End With

                    ' gRowsUpdated counts only statements that returned without throwing. It
                    ' counts executed updates, not rows MySQL reports as changed.
                    commandMySQL.ExecuteNonQuery()
                    ' The command is disposed before the counter is bumped. If ExecuteNonQuery
                    ' throws, neither line runs, and the Catch disposes the command instead.
                    commandMySQL.Dispose()
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    ' Both lists are method-level, so they are cleared here. Otherwise the
                    ' previous charge's INSERT columns would be prepended to this one.
                    strFields = ""
                    strValues = ""
                    ' The column list starts with TxnID with no leading comma, and every later
                    ' column appends ",Column" plus ",@Column". The list is well formed only when
                    ' TxnID is non-empty.
                    strInsert = "INSERT INTO creditcardcharge ( "
                    ' A new command is built for the INSERT, so the COUNT lookup's @TxnID
                    ' parameter is not present. Each column, TxnID included, adds its own
                    ' parameter below.
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        '                    FieldName                                  Column Name
                        If oMySQLCreditCardCharge.TxnID <> "" Then
                            ' Here TxnID is bound only when non-empty. The lookup and the UPDATE
                            ' instead bind "" for a Nothing TxnID, so the two branches treat a
                            ' missing TxnID differently.
                            .Parameters.AddWithValue("@TxnID", oMySQLCreditCardCharge.TxnID)
                            strFields = strFields & "TxnID"
                            strValues = strValues & "@TxnID"
                        End If
                        If oMySQLCreditCardCharge.TimeCreated <> "" Then
                            ' Each field is converted the same way in both branches. A charge that
                            ' inserts without error will also update without error on a later run,
                            ' as long as its text is unchanged.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(oMySQLCreditCardCharge.TimeCreated))
                            strFields = strFields & ",TimeCreated"
                            strValues = strValues & ",@TimeCreated"
                        End If
                        If oMySQLCreditCardCharge.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(oMySQLCreditCardCharge.TimeModified))
                            strFields = strFields & ",TimeModified"
                            strValues = strValues & ",@TimeModified"
                        End If
                        If oMySQLCreditCardCharge.EditSequence <> "" Then
                            ' EditSequence is stored as given. Nothing here compares it with any
                            ' value already in the table, because on this path no row with the
                            ' TxnID was found, or the lookup did not run.
                            .Parameters.AddWithValue("@EditSequence", oMySQLCreditCardCharge.EditSequence)
                            strFields = strFields & ",EditSequence"
                            strValues = strValues & ",@EditSequence"
                        End If
                        If oMySQLCreditCardCharge.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(oMySQLCreditCardCharge.TxnNumber))
                            ' TxnNumber is stored as Int32, so any text outside that range throws
                            ' OverflowException and the new charge is not inserted.
                            strFields = strFields & ",TxnNumber"
                            strValues = strValues & ",@TxnNumber"
                        End If
                        If oMySQLCreditCardCharge.AccountRef_ListID <> "" Then
                            ' Unlike the UPDATE, where an absent column keeps its stored value, an
                            ' INSERT leaves absent columns to the table's defaults.
                            .Parameters.AddWithValue("@AccountRef_ListID", oMySQLCreditCardCharge.AccountRef_ListID)
                            strFields = strFields & ",AccountRef_ListID"
                            strValues = strValues & ",@AccountRef_ListID"
                        End If
                        If oMySQLCreditCardCharge.AccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@AccountRef_FullName", oMySQLCreditCardCharge.AccountRef_FullName)
                            strFields = strFields & ",AccountRef_FullName"
                            strValues = strValues & ",@AccountRef_FullName"
                        End If
                        If oMySQLCreditCardCharge.PayeeEntityRef_ListID <> "" Then
                            ' The payee pair is written independently here too, so a new row can
                            ' have a FullName with no ListID, or the reverse, depending on what
                            ' the charge holds.
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", oMySQLCreditCardCharge.PayeeEntityRef_ListID)
                            strFields = strFields & ",PayeeEntityRef_ListID"
                            strValues = strValues & ",@PayeeEntityRef_ListID"
                        End If
                        If oMySQLCreditCardCharge.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", oMySQLCreditCardCharge.PayeeEntityRef_FullName)
                            strFields = strFields & ",PayeeEntityRef_FullName"
                            strValues = strValues & ",@PayeeEntityRef_FullName"
                        End If
                        If oMySQLCreditCardCharge.TxnDate <> "" Then
                            ' TxnDate is parsed with the current culture, so the same text can
                            ' yield different dates on machines with different regional settings.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(oMySQLCreditCardCharge.TxnDate))
                            strFields = strFields & ",TxnDate"
                            strValues = strValues & ",@TxnDate"
                        End If
                        If oMySQLCreditCardCharge.Amount <> "" Then
                            ' Same parsing as the update branch. "  12.50  " is accepted because
                            ' surrounding whitespace is allowed, while "12.50 USD" throws and the
                            ' charge is not inserted.
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(oMySQLCreditCardCharge.Amount, Globalization.CultureInfo.InvariantCulture))
                            strFields = strFields & ",Amount"
                            strValues = strValues & ",@Amount"
                        End If
                        If oMySQLCreditCardCharge.CurrencyRef_ListID <> "" Then
                            ' The currency ListID and FullName are bound separately, so whichever
                            ' halves are present go into the new row and the others take their
                            ' defaults.
                            .Parameters.AddWithValue("@CurrencyRef_ListID", oMySQLCreditCardCharge.CurrencyRef_ListID)
                            strFields = strFields & ",CurrencyRef_ListID"
                            strValues = strValues & ",@CurrencyRef_ListID"
                        End If
                        If oMySQLCreditCardCharge.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", oMySQLCreditCardCharge.CurrencyRef_FullName)
                            strFields = strFields & ",CurrencyRef_FullName"
                            strValues = strValues & ",@CurrencyRef_FullName"
                        End If
                        If oMySQLCreditCardCharge.ExchangeRate <> "" Then
                            ' ExchangeRate must be plain decimal text. "0.85" works, but "85%"
                            ' throws, because the percent sign is not part of the allowed number
                            ' style.
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(oMySQLCreditCardCharge.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            strFields = strFields & ",ExchangeRate"
                            strValues = strValues & ",@ExchangeRate"
                        End If
                        If oMySQLCreditCardCharge.AmountInHomeCurrency <> "" Then
                            ' Like Amount, AmountInHomeCurrency is converted on its own. A bad
                            ' value in either one stops the whole insert for this charge.
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(oMySQLCreditCardCharge.AmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            strFields = strFields & ",AmountInHomeCurrency"
                            strValues = strValues & ",@AmountInHomeCurrency"
                        End If
                        If oMySQLCreditCardCharge.RefNumber <> "" Then
                            ' RefNumber is bound as text, so any characters it holds reach the
                            ' column unchanged.
                            .Parameters.AddWithValue("@RefNumber", oMySQLCreditCardCharge.RefNumber)
                            strFields = strFields & ",RefNumber"
                            strValues = strValues & ",@RefNumber"
                        End If
                        If oMySQLCreditCardCharge.Memo <> "" Then
                            ' Memo is bound as a parameter value, so its contents never alter the
                            ' statement text, whatever characters it contains.
                            .Parameters.AddWithValue("@Memo", oMySQLCreditCardCharge.Memo)
                            strFields = strFields & ",Memo"
                            strValues = strValues & ",@Memo"
                        End If
                        If oMySQLCreditCardCharge.IsTaxIncluded <> "" Then
                            ' Same true/false rule as in the update branch. Any other text skips
                            ' the insert for this charge.
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(oMySQLCreditCardCharge.IsTaxIncluded))
                            strFields = strFields & ",IsTaxIncluded"
                            strValues = strValues & ",@IsTaxIncluded"
                        End If
                        If oMySQLCreditCardCharge.SalesTaxCodeRef_ListID <> "" Then
                            ' The sales tax code pair follows the same presence test as every
                            ' other optional column.
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", oMySQLCreditCardCharge.SalesTaxCodeRef_ListID)
                            strFields = strFields & ",SalesTaxCodeRef_ListID"
                            strValues = strValues & ",@SalesTaxCodeRef_ListID"
                        End If
                        If oMySQLCreditCardCharge.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", oMySQLCreditCardCharge.SalesTaxCodeRef_FullName)
                            strFields = strFields & ",SalesTaxCodeRef_FullName"
                            strValues = strValues & ",@SalesTaxCodeRef_FullName"
                        End If
                        If oMySQLCreditCardCharge.ExternalGUID <> "" Then
                            ' ExternalGUID is written only when the charge has one. Otherwise the
                            ' column starts at its default.
                            .Parameters.AddWithValue("@ExternalGUID", oMySQLCreditCardCharge.ExternalGUID)
                            strFields = strFields & ",ExternalGUID"
                            strValues = strValues & ",@ExternalGUID"
                        End If
                        If oMySQLCreditCardCharge.UserData <> "" Then
                            ' UserData comes last in both lists. When present, it is always the
                            ' final column and the final placeholder of the INSERT.
                            .Parameters.AddWithValue("@UserData", oMySQLCreditCardCharge.UserData)
                            strFields = strFields & ",UserData"
                            strValues = strValues & ",@UserData"
                        End If

                        ' Worked example: with only TxnID, Amount and Memo set, the text becomes
                        ' "INSERT INTO creditcardcharge ( TxnID,Amount,Memo ) VALUES (
                        ' TxnID,@Amount,@Memo )" with an @ before TxnID as well. The field and
                        ' value lists are built in step, so the nth column always pairs with the
                        ' nth parameter.
                        strInsert = strInsert & strFields & " ) VALUES ( " & strValues & " )"
                        ' The INSERT uses the same shared connection as the lookup, so it fails in
                        ' the same way if that connection is not open.
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = strInsert
                    End With

                    ' Running the INSERT is the first point where MySQL checks column types and
                    ' keys. A duplicate TxnID under a unique key would throw here rather than
                    ' during the build.
                    commandMySQL.ExecuteNonQuery()
                    ' The command is disposed right after a successful insert, before the counter
                    ' changes. The next charge then starts with a new command.
                    commandMySQL.Dispose()
                    ' gRowsAdded likewise counts only inserts that completed. A duplicate-key or
                    ' type error goes to the Catch and is not counted.
                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception
                ' The command disposed here is whichever one commandMySQL last pointed to: the
                ' lookup, the half-built write, or the command that threw on execution.
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                ' strInsert carries the SQL text with @ placeholders, not the values, so the log
                ' shows which columns were sent but not their contents. VB's & treats a Nothing
                ' TxnID as "", so building this message does not throw.
                glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & oMySQLCreditCardCharge.TxnID & ". " & strInsert & " " & ex.Message, gMyName, False)
                ' NewError is keyed by TableNameQB and the charge's TxnID. The child passes
                ' instead pass a literal table name and the line's TxnLineID.
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, oMySQLCreditCardCharge.TxnID, Nothing)
                ' One failed charge does not stop the run. Its row counter is not bumped, because
                ' the increment comes after ExecuteNonQuery, and processing moves on to the next
                ' charge.
                Continue For
            End Try
        Next

        'ExpenseLineRet and ItemLineRet and ItemGroupLineRet

        If gSupportSubTablesPopulate = True Then
            'ExpenseLineRet
            For Each oMySQLCreditCardCharge In _creditCardChargeList
                ' Each child pass runs over every charge in the list, including charges whose
                ' header row failed above, so child rows can be written for a charge with no
                ' header row. The delete is called for every charge. An empty list gets only the
                ' delete, so existing expense rows for that TxnID are removed.
                If oMySQLCreditCardCharge.expenseLineRetList.Count > 0 Then
                    ' Cancel is checked only for charges that have lines of this kind, before the
                    ' delete. Exit Sub here also skips the ItemLineRet and ItemGroupLineRet passes
                    ' entirely, while child rows already replaced stay replaced.
                    If gCancel = True Then
                        ' CancelEvent is raised again here, so listeners can see a cancel that
                        ' happens after the header loop has finished.
                        RaiseEvent CancelEvent()
                        ' Exit Sub here leaves the remaining charges with their old expense rows,
                        ' while charges already processed in this pass keep their new ones.
                        Exit Sub
                    End If

                    'Delete the child which is the expenseLineRet
                    DeleteChildRecordFromDB("expenselineret", oMySQLCreditCardCharge.TxnID)

                    ' The status text is raised once per charge that has expense lines. A run with
                    ' 50 such charges sends it 50 times.
                    RaiseEvent StatusEvent("Sending to database: ExpenseLineRet")

                    ' Progress for child lines restarts for each charge. A charge with 3 expense
                    ' lines raises RecordEvent (1,3), (2,3), (3,3), and then the next charge
                    ' starts again at 1. This differs from the header pass, which reports against
                    ' the global total.
                    Dim a As Long = 0
                    ' b is read once before the inner loop, so the total reported with each line
                    ' stays fixed for this charge even as a counts up.
                    Dim b As Long = oMySQLCreditCardCharge.expenseLineRetList.Count
                    ' The line variable is declared outside the inner For Each so the Catch can
                    ' read it and log the TxnLineID of the line that failed.
                    Dim oMySQLExpenseLineRet As ExpenseLineRet
                    For Each oMySQLExpenseLineRet In oMySQLCreditCardCharge.expenseLineRetList
                        ' Each expense line has its own Try, so a failure skips only that line and
                        ' the loop goes on with the next one.
                        Try
                            ' a is bumped before any work on the line. A failing line still
                            ' advances the count, so a charge whose second of 3 lines fails
                            ' reports (2,3) and then (3,3).
                            a = a + 1
                            RaiseEvent RecordEvent(a, b)

                            ' Both lists are cleared for every line. Otherwise the previous line's
                            ' columns would be carried into this INSERT.
                            strFields = ""
                            strValues = ""
                            ' Each line gets its own INSERT and its own call to the server. A
                            ' charge with 3 expense lines costs 3 round trips, with no batching.
                            strInsert = "INSERT INTO expenselineret ( "
                            ' A new command per line means no parameters from the previous line's
                            ' command can leak into this one.
                            commandMySQL = New MySqlCommand
                            With commandMySQL
                                .Parameters.Clear()
                                '                    FieldName                                  Column Name
                                If oMySQLExpenseLineRet.TxnLineID <> "" Then
                                    ' TxnLineID opens both lists. Every later expense column
                                    ' appends with a leading comma on the assumption that
                                    ' TxnLineID came first.
                                    .Parameters.AddWithValue("@TxnLineID", oMySQLExpenseLineRet.TxnLineID)
                                    strFields = strFields & "TxnLineID"
                                    strValues = strValues & "@TxnLineID"
                                End If
                                If oMySQLExpenseLineRet.AccountRef_ListID <> "" Then
                                    ' The account pair of an expense line is written
                                    ' independently, so a line may store its ListID, its FullName
                                    ' or both.
                                    .Parameters.AddWithValue("@AccountRef_ListID", oMySQLExpenseLineRet.AccountRef_ListID)
                                    strFields = strFields & ",AccountRef_ListID"
                                    strValues = strValues & ",@AccountRef_ListID"
                                End If
                                If oMySQLExpenseLineRet.AccountRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@AccountRef_FullName", oMySQLExpenseLineRet.AccountRef_FullName)
                                    strFields = strFields & ",AccountRef_FullName"
                                    strValues = strValues & ",@AccountRef_FullName"
                                End If
                                If oMySQLExpenseLineRet.Amount <> "" Then
                                    ' The line Amount uses the same invariant decimal parse as the
                                    ' header Amount. "1,234.50" becomes 1234.50, and "12,50"
                                    ' becomes 1250.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(oMySQLExpenseLineRet.Amount, Globalization.CultureInfo.InvariantCulture))
                                    strFields = strFields & ",Amount"
                                    strValues = strValues & ",@Amount"
                                End If
                                If oMySQLExpenseLineRet.Memo <> "" Then
                                    ' The line Memo is bound as text, separately from the charge's
                                    ' Memo. The two are stored in different tables.
                                    .Parameters.AddWithValue("@Memo", oMySQLExpenseLineRet.Memo)
                                    strFields = strFields & ",Memo"
                                    strValues = strValues & ",@Memo"
                                End If
                                If oMySQLExpenseLineRet.CustomerRef_ListID <> "" Then
                                    ' The customer pair is optional on every line. A line without
                                    ' a customer leaves both columns at their defaults.
                                    .Parameters.AddWithValue("@CustomerRef_ListID", oMySQLExpenseLineRet.CustomerRef_ListID)
                                    strFields = strFields & ",CustomerRef_ListID"
                                    strValues = strValues & ",@CustomerRef_ListID"
                                End If
                                If oMySQLExpenseLineRet.CustomerRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_FullName", oMySQLExpenseLineRet.CustomerRef_FullName)
                                    strFields = strFields & ",CustomerRef_FullName"
                                    strValues = strValues & ",@CustomerRef_FullName"
                                End If
                                If oMySQLExpenseLineRet.ClassRef_ListID <> "" Then
                                    ' The class pair follows the same independent presence rule as
                                    ' the other references on the line.
                                    .Parameters.AddWithValue("@ClassRef_ListID", oMySQLExpenseLineRet.ClassRef_ListID)
                                    strFields = strFields & ",ClassRef_ListID"
                                    strValues = strValues & ",@ClassRef_ListID"
                                End If
                                If oMySQLExpenseLineRet.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", oMySQLExpenseLineRet.ClassRef_FullName)
                                    strFields = strFields & ",ClassRef_FullName"
                                    strValues = strValues & ",@ClassRef_FullName"
                                End If
                                If oMySQLExpenseLineRet.SalesTaxCodeRef_ListID <> "" Then
                                    ' The line's sales tax code is separate from the header's.
                                    ' Each is written only from its own object.
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", oMySQLExpenseLineRet.SalesTaxCodeRef_ListID)
                                    strFields = strFields & ",SalesTaxCodeRef_ListID"
                                    strValues = strValues & ",@SalesTaxCodeRef_ListID"
                                End If
                                If oMySQLExpenseLineRet.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", oMySQLExpenseLineRet.SalesTaxCodeRef_FullName)
                                    strFields = strFields & ",SalesTaxCodeRef_FullName"
                                    strValues = strValues & ",@SalesTaxCodeRef_FullName"
                                End If
                                If oMySQLExpenseLineRet.BillableStatus <> "" Then
                                    ' BillableStatus is bound as text without validation. Any
                                    ' value outside what the column allows is rejected only when
                                    ' the statement runs.
                                    .Parameters.AddWithValue("@BillableStatus", oMySQLExpenseLineRet.BillableStatus)
                                    strFields = strFields & ",BillableStatus"
                                    strValues = strValues & ",@BillableStatus"
                                End If
                                If oMySQLExpenseLineRet.SalesRepRef_ListID <> "" Then
                                    ' The sales rep pair is tested like the other references: each
                                    ' half is written only when non-empty.
                                    .Parameters.AddWithValue("@SalesRepRef_ListID", oMySQLExpenseLineRet.SalesRepRef_ListID)
                                    strFields = strFields & ",SalesRepRef_ListID"
                                    strValues = strValues & ",@SalesRepRef_ListID"
                                End If
                                If oMySQLExpenseLineRet.SalesRepRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_FullName", oMySQLExpenseLineRet.SalesRepRef_FullName)
                                    strFields = strFields & ",SalesRepRef_FullName"
                                    strValues = strValues & ",@SalesRepRef_FullName"
                                End If
                                If oMySQLExpenseLineRet.CustomField1 <> "" Then
                                    ' CustomField1 to CustomField15 are tested one by one. A line
                                    ' with only CustomField7 set sends just that one custom
                                    ' column, and the others take their defaults.
                                    .Parameters.AddWithValue("@CustomField1", oMySQLExpenseLineRet.CustomField1)
                                    strFields = strFields & ",CustomField1"
                                    strValues = strValues & ",@CustomField1"
                                End If
                                If oMySQLExpenseLineRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", oMySQLExpenseLineRet.CustomField2)
                                    strFields = strFields & ",CustomField2"
                                    strValues = strValues & ",@CustomField2"
                                End If
                                If oMySQLExpenseLineRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", oMySQLExpenseLineRet.CustomField3)
                                    strFields = strFields & ",CustomField3"
                                    strValues = strValues & ",@CustomField3"
                                End If
                                If oMySQLExpenseLineRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", oMySQLExpenseLineRet.CustomField4)
                                    strFields = strFields & ",CustomField4"
                                    strValues = strValues & ",@CustomField4"
                                End If
                                If oMySQLExpenseLineRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", oMySQLExpenseLineRet.CustomField5)
                                    strFields = strFields & ",CustomField5"
                                    strValues = strValues & ",@CustomField5"
                                End If
                                If oMySQLExpenseLineRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", oMySQLExpenseLineRet.CustomField6)
                                    strFields = strFields & ",CustomField6"
                                    strValues = strValues & ",@CustomField6"
                                End If
                                If oMySQLExpenseLineRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", oMySQLExpenseLineRet.CustomField7)
                                    strFields = strFields & ",CustomField7"
                                    strValues = strValues & ",@CustomField7"
                                End If
                                If oMySQLExpenseLineRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", oMySQLExpenseLineRet.CustomField8)
                                    strFields = strFields & ",CustomField8"
                                    strValues = strValues & ",@CustomField8"
                                End If
                                If oMySQLExpenseLineRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", oMySQLExpenseLineRet.CustomField9)
                                    strFields = strFields & ",CustomField9"
                                    strValues = strValues & ",@CustomField9"
                                End If
                                If oMySQLExpenseLineRet.CustomField10 <> "" Then
                                    ' CustomField10 through CustomField15 follow the same rule.
                                    ' The number in the property name is the number in the column
                                    ' and parameter names.
                                    .Parameters.AddWithValue("@CustomField10", oMySQLExpenseLineRet.CustomField10)
                                    strFields = strFields & ",CustomField10"
                                    strValues = strValues & ",@CustomField10"
                                End If
                                If oMySQLExpenseLineRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", oMySQLExpenseLineRet.CustomField11)
                                    strFields = strFields & ",CustomField11"
                                    strValues = strValues & ",@CustomField11"
                                End If
                                If oMySQLExpenseLineRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", oMySQLExpenseLineRet.CustomField12)
                                    strFields = strFields & ",CustomField12"
                                    strValues = strValues & ",@CustomField12"
                                End If
                                If oMySQLExpenseLineRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", oMySQLExpenseLineRet.CustomField13)
                                    strFields = strFields & ",CustomField13"
                                    strValues = strValues & ",@CustomField13"
                                End If
                                If oMySQLExpenseLineRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", oMySQLExpenseLineRet.CustomField14)
                                    strFields = strFields & ",CustomField14"
                                    strValues = strValues & ",@CustomField14"
                                End If
                                If oMySQLExpenseLineRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", oMySQLExpenseLineRet.CustomField15)
                                    strFields = strFields & ",CustomField15"
                                    strValues = strValues & ",@CustomField15"
                                End If

                                ' PARENT_IDKEY is taken as given from the line object. This method
                                ' never copies the charge's TxnID into it, so the link to the
                                ' parent row is only as good as the value the line already holds.
                                If oMySQLExpenseLineRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", oMySQLExpenseLineRet.PARENT_IDKEY)
                                    strFields = strFields & ",PARENT_IDKEY"
                                    strValues = strValues & ",@PARENT_IDKEY"
                                End If
                                ' CStr lets the emptiness test work whatever type SeqNum has, and
                                ' a Nothing string becomes "". Integer.Parse then needs its text
                                ' to be a whole number within Int32 range, or the line is logged
                                ' and skipped.
                                If CStr(oMySQLExpenseLineRet.SeqNum) <> "" Then
                                    .Parameters.AddWithValue("@SeqNum", Integer.Parse(oMySQLExpenseLineRet.SeqNum))
                                    strFields = strFields & ",SeqNum"
                                    strValues = strValues & ",@SeqNum"
                                End If

                                ' TxnLineID opens both lists without a comma, so an expense line
                                ' needs a non-empty TxnLineID for the statement to be well formed.
                                strInsert = strInsert & strFields & " ) VALUES ( " & strValues & " )"
                                ' The expense insert runs on the same shared connection as the
                                ' header statements.
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = strInsert
                            End With

                            ' Each expense insert runs on its own, outside the START TRANSACTION
                            ' and COMMIT used later for nested group item lines. A failed line
                            ' does not undo lines already inserted for the same charge.
                            commandMySQL.ExecuteNonQuery()
                            ' The command is disposed before the next line builds its own. The
                            ' Catch disposes it instead when execution throws.
                            commandMySQL.Dispose()
                        Catch ex As Exception
                            If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                            ' Only this expense line is skipped. The delete for the charge has
                            ' already run, so a failure leaves the charge with fewer expense rows
                            ' than it had in the source.
                            glog.LogEntry(gError, "Error Populating MySQL server db. TxnLineID:" & oMySQLExpenseLineRet.TxnLineID & ". " & strInsert & " " & ex.Message, gMyName, False)
                            ' The error entry carries the line's TxnLineID, not the parent
                            ' charge's TxnID, and the literal name "ExpenseLineRet".
                            NewError("ExpenseLineRet", "Populating MySQL server db", ex.Message, oMySQLExpenseLineRet.TxnLineID, Nothing)
                            Continue For
                        End Try
                    Next
                Else
                    ' This delete raises no status or progress event. It also runs when gCancel is
                    ' set, because the cancel check sits only in the branch for charges with
                    ' expense lines.
                    DeleteChildRecordFromDB("expenselineret", oMySQLCreditCardCharge.TxnID)
                End If
            Next

            'ItemLineRet
            For Each oMySQLCreditCardCharge In _creditCardChargeList
                ' Item lines are handled only after every charge's expense lines are done. The
                ' passes run in the order expense, item, item group, and a cancel in an earlier
                ' pass means later passes never start.
                If oMySQLCreditCardCharge.itemLineRetList.Count > 0 Then
                    ' Cancel is checked per charge that has item lines, so a cancel set during the
                    ' expense pass stops here at the first such charge, or in a later pass if no
                    ' charge has item lines.
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        ' Leaving here skips the group pass entirely. Charges that were not
                        ' reached keep their old item rows and their old group rows.
                        Exit Sub
                    End If

                    'Delete the child which is the ItemLineRet
                    DeleteChildRecordFromDB("itemlineret", oMySQLCreditCardCharge.TxnID)

                    ' The status text changes to the item pass once per charge that has item
                    ' lines.
                    RaiseEvent StatusEvent("Sending to database: ItemLineRet")

                    ' The progress counters restart for each charge, as in the expense pass. Item
                    ' lines of one charge report against that charge's own count.
                    Dim a As Long = 0
                    ' b counts only the charge's top-level item lines. Item lines nested under
                    ' group lines are not included and raise no progress events.
                    Dim b As Long = oMySQLCreditCardCharge.itemLineRetList.Count
                    Dim oMySQLItemLineRet As ItemLineRet
                    ' Each top-level item line gets its own Try, so one bad line does not stop the
                    ' others on the same charge.
                    For Each oMySQLItemLineRet In oMySQLCreditCardCharge.itemLineRetList
                        Try
                            a = a + 1
                            RaiseEvent RecordEvent(a, b)

                            strFields = ""
                            strValues = ""
                            ' Top-level and nested item lines insert into the same itemlineret
                            ' table with the same column set.
                            strInsert = "INSERT INTO itemlineret ( "
                            commandMySQL = New MySqlCommand
                            With commandMySQL
                                .Parameters.Clear()
                                '                    FieldName                                  Column Name
                                If oMySQLItemLineRet.TxnLineID <> "" Then
                                    ' TxnLineID opens both lists without a comma, like the other
                                    ' child inserts.
                                    .Parameters.AddWithValue("@TxnLineID", oMySQLItemLineRet.TxnLineID)
                                    strFields = strFields & "TxnLineID"
                                    strValues = strValues & "@TxnLineID"
                                End If
                                If oMySQLItemLineRet.ItemRef_ListID <> "" Then
                                    ' The item reference pair is written independently. A line
                                    ' with only ItemRef_FullName stores the name and leaves the
                                    ' ListID column at its default.
                                    .Parameters.AddWithValue("@ItemRef_ListID", oMySQLItemLineRet.ItemRef_ListID)
                                    strFields = strFields & ",ItemRef_ListID"
                                    strValues = strValues & ",@ItemRef_ListID"
                                End If
                                If oMySQLItemLineRet.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", oMySQLItemLineRet.ItemRef_FullName)
                                    strFields = strFields & ",ItemRef_FullName"
                                    strValues = strValues & ",@ItemRef_FullName"
                                End If
                                If oMySQLItemLineRet.SalesRepRef_ListID <> "" Then
                                    ' The sales rep pair on an item line is optional and tested
                                    ' per half.
                                    .Parameters.AddWithValue("@SalesRepRef_ListID", oMySQLItemLineRet.SalesRepRef_ListID)
                                    strFields = strFields & ",SalesRepRef_ListID"
                                    strValues = strValues & ",@SalesRepRef_ListID"
                                End If
                                If oMySQLItemLineRet.SalesRepRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_FullName", oMySQLItemLineRet.SalesRepRef_FullName)
                                    strFields = strFields & ",SalesRepRef_FullName"
                                    strValues = strValues & ",@SalesRepRef_FullName"
                                End If
                                If oMySQLItemLineRet.InvSiteRef_ListID <> "" Then
                                    ' The inventory site and site location pairs are each tested
                                    ' separately. A line can name a site without a location.
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", oMySQLItemLineRet.InvSiteRef_ListID)
                                    strFields = strFields & ",InvSiteRef_ListID"
                                    strValues = strValues & ",@InvSiteRef_ListID"
                                End If
                                If oMySQLItemLineRet.InvSiteRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", oMySQLItemLineRet.InvSiteRef_FullName)
                                    strFields = strFields & ",InvSiteRef_FullName"
                                    strValues = strValues & ",@InvSiteRef_FullName"
                                End If
                                If oMySQLItemLineRet.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", oMySQLItemLineRet.InvSiteLocRef_ListID)
                                    strFields = strFields & ",InvSiteLocRef_ListID"
                                    strValues = strValues & ",@InvSiteLocRef_ListID"
                                End If
                                If oMySQLItemLineRet.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", oMySQLItemLineRet.InvSiteLocRef_FullName)
                                    strFields = strFields & ",InvSiteLocRef_FullName"
                                    strValues = strValues & ",@InvSiteLocRef_FullName"
                                End If
                                If oMySQLItemLineRet.SerialNumber <> "" Then
                                    ' SerialNumber and LotNumber are bound as text when present.
                                    ' Neither is checked against the other.
                                    .Parameters.AddWithValue("@SerialNumber", oMySQLItemLineRet.SerialNumber)
                                    strFields = strFields & ",SerialNumber"
                                    strValues = strValues & ",@SerialNumber"
                                End If
                                If oMySQLItemLineRet.LotNumber <> "" Then
                                    .Parameters.AddWithValue("@LotNumber", oMySQLItemLineRet.LotNumber)
                                    strFields = strFields & ",LotNumber"
                                    strValues = strValues & ",@LotNumber"
                                End If
                                If oMySQLItemLineRet.Desc <> "" Then
                                    ' The Desc property is stored in a column named Description,
                                    ' and the parameter uses that name too. DESC is a reserved
                                    ' word in MySQL.
                                    .Parameters.AddWithValue("@Description", oMySQLItemLineRet.Desc)
                                    strFields = strFields & ",Description"
                                    strValues = strValues & ",@Description"
                                End If
                                If oMySQLItemLineRet.Quantity <> "" Then
                                    ' Quantity uses the invariant decimal parse. "2.5" becomes
                                    ' 2.5, and "-1" is accepted as a negative quantity because no
                                    ' range check is made.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(oMySQLItemLineRet.Quantity, Globalization.CultureInfo.InvariantCulture))
                                    strFields = strFields & ",Quantity"
                                    strValues = strValues & ",@Quantity"
                                End If
                                If oMySQLItemLineRet.UnitOfMeasure <> "" Then
                                    ' UnitOfMeasure is bound as text, as given.
                                    .Parameters.AddWithValue("@UnitOfMeasure", oMySQLItemLineRet.UnitOfMeasure)
                                    strFields = strFields & ",UnitOfMeasure"
                                    strValues = strValues & ",@UnitOfMeasure"
                                End If
                                If oMySQLItemLineRet.OverrideUOMSetRef_ListID <> "" Then
                                    ' The UOM set override pair follows the same independent
                                    ' presence rule as the other references.
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", oMySQLItemLineRet.OverrideUOMSetRef_ListID)
                                    strFields = strFields & ",OverrideUOMSetRef_ListID"
                                    strValues = strValues & ",@OverrideUOMSetRef_ListID"
                                End If
                                If oMySQLItemLineRet.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", oMySQLItemLineRet.OverrideUOMSetRef_FullName)
                                    strFields = strFields & ",OverrideUOMSetRef_FullName"
                                    strValues = strValues & ",@OverrideUOMSetRef_FullName"
                                End If
                                If oMySQLItemLineRet.Cost <> "" Then
                                    ' Cost uses the invariant decimal parse. "1,000" becomes 1000,
                                    ' because the comma is read as a thousands separator.
                                    .Parameters.AddWithValue("@Cost", Convert.ToDecimal(oMySQLItemLineRet.Cost, Globalization.CultureInfo.InvariantCulture))
                                    strFields = strFields & ",Cost"
                                    strValues = strValues & ",@Cost"
                                End If
                                If oMySQLItemLineRet.Amount <> "" Then
                                    ' Amount and Cost are converted separately. A bad value in
                                    ' either throws, and the whole line is skipped.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(oMySQLItemLineRet.Amount, Globalization.CultureInfo.InvariantCulture))
                                    strFields = strFields & ",Amount"
                                    strValues = strValues & ",@Amount"
                                End If
                                If oMySQLItemLineRet.CustomerRef_ListID <> "" Then
                                    ' The customer pair on an item line is written only from the
                                    ' values it holds.
                                    .Parameters.AddWithValue("@CustomerRef_ListID", oMySQLItemLineRet.CustomerRef_ListID)
                                    strFields = strFields & ",CustomerRef_ListID"
                                    strValues = strValues & ",@CustomerRef_ListID"
                                End If
                                If oMySQLItemLineRet.CustomerRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_FullName", oMySQLItemLineRet.CustomerRef_FullName)
                                    strFields = strFields & ",CustomerRef_FullName"
                                    strValues = strValues & ",@CustomerRef_FullName"
                                End If
                                If oMySQLItemLineRet.ClassRef_ListID <> "" Then
                                    ' The class pair is optional per line and tested per half.
                                    .Parameters.AddWithValue("@ClassRef_ListID", oMySQLItemLineRet.ClassRef_ListID)
                                    strFields = strFields & ",ClassRef_ListID"
                                    strValues = strValues & ",@ClassRef_ListID"
                                End If
                                If oMySQLItemLineRet.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", oMySQLItemLineRet.ClassRef_FullName)
                                    strFields = strFields & ",ClassRef_FullName"
                                    strValues = strValues & ",@ClassRef_FullName"
                                End If
                                If oMySQLItemLineRet.SalesTaxCodeRef_ListID <> "" Then
                                    ' The line's sales tax code pair is bound when present,
                                    ' independently of the header's.
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", oMySQLItemLineRet.SalesTaxCodeRef_ListID)
                                    strFields = strFields & ",SalesTaxCodeRef_ListID"
                                    strValues = strValues & ",@SalesTaxCodeRef_ListID"
                                End If
                                If oMySQLItemLineRet.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", oMySQLItemLineRet.SalesTaxCodeRef_FullName)
                                    strFields = strFields & ",SalesTaxCodeRef_FullName"
                                    strValues = strValues & ",@SalesTaxCodeRef_FullName"
                                End If
                                If oMySQLItemLineRet.BillableStatus <> "" Then
                                    ' BillableStatus is text, passed through without checking.
                                    .Parameters.AddWithValue("@BillableStatus", oMySQLItemLineRet.BillableStatus)
                                    strFields = strFields & ",BillableStatus"
                                    strValues = strValues & ",@BillableStatus"
                                End If
                                If oMySQLItemLineRet.LinkedTxnID <> "" Then
                                    ' LinkedTxnID and LinkedTxnLineID are tested separately, so a
                                    ' row can store one without the other.
                                    .Parameters.AddWithValue("@LinkedTxnID", oMySQLItemLineRet.LinkedTxnID)
                                    strFields = strFields & ",LinkedTxnID"
                                    strValues = strValues & ",@LinkedTxnID"
                                End If
                                If oMySQLItemLineRet.LinkedTxnLineID <> "" Then
                                    .Parameters.AddWithValue("@LinkedTxnLineID", oMySQLItemLineRet.LinkedTxnLineID)
                                    strFields = strFields & ",LinkedTxnLineID"
                                    strValues = strValues & ",@LinkedTxnLineID"
                                End If
                                If oMySQLItemLineRet.CustomField1 <> "" Then
                                    ' CustomField1 to CustomField15 on item lines follow the same
                                    ' one-by-one rule as expense lines. Only the non-empty ones
                                    ' become columns.
                                    .Parameters.AddWithValue("@CustomField1", oMySQLItemLineRet.CustomField1)
                                    strFields = strFields & ",CustomField1"
                                    strValues = strValues & ",@CustomField1"
                                End If
                                If oMySQLItemLineRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", oMySQLItemLineRet.CustomField2)
                                    strFields = strFields & ",CustomField2"
                                    strValues = strValues & ",@CustomField2"
                                End If
                                If oMySQLItemLineRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", oMySQLItemLineRet.CustomField3)
                                    strFields = strFields & ",CustomField3"
                                    strValues = strValues & ",@CustomField3"
                                End If
                                If oMySQLItemLineRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", oMySQLItemLineRet.CustomField4)
                                    strFields = strFields & ",CustomField4"
                                    strValues = strValues & ",@CustomField4"
                                End If
                                If oMySQLItemLineRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", oMySQLItemLineRet.CustomField5)
                                    strFields = strFields & ",CustomField5"
                                    strValues = strValues & ",@CustomField5"
                                End If
                                If oMySQLItemLineRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", oMySQLItemLineRet.CustomField6)
                                    strFields = strFields & ",CustomField6"
                                    strValues = strValues & ",@CustomField6"
                                End If
                                If oMySQLItemLineRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", oMySQLItemLineRet.CustomField7)
                                    strFields = strFields & ",CustomField7"
                                    strValues = strValues & ",@CustomField7"
                                End If
                                If oMySQLItemLineRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", oMySQLItemLineRet.CustomField8)
                                    strFields = strFields & ",CustomField8"
                                    strValues = strValues & ",@CustomField8"
                                End If
                                If oMySQLItemLineRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", oMySQLItemLineRet.CustomField9)
                                    strFields = strFields & ",CustomField9"
                                    strValues = strValues & ",@CustomField9"
                                End If
                                If oMySQLItemLineRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", oMySQLItemLineRet.CustomField10)
                                    strFields = strFields & ",CustomField10"
                                    strValues = strValues & ",@CustomField10"
                                End If
                                If oMySQLItemLineRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", oMySQLItemLineRet.CustomField11)
                                    strFields = strFields & ",CustomField11"
                                    strValues = strValues & ",@CustomField11"
                                End If
                                If oMySQLItemLineRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", oMySQLItemLineRet.CustomField12)
                                    strFields = strFields & ",CustomField12"
                                    strValues = strValues & ",@CustomField12"
                                End If
                                If oMySQLItemLineRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", oMySQLItemLineRet.CustomField13)
                                    strFields = strFields & ",CustomField13"
                                    strValues = strValues & ",@CustomField13"
                                End If
                                If oMySQLItemLineRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", oMySQLItemLineRet.CustomField14)
                                    strFields = strFields & ",CustomField14"
                                    strValues = strValues & ",@CustomField14"
                                End If
                                If oMySQLItemLineRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", oMySQLItemLineRet.CustomField15)
                                    strFields = strFields & ",CustomField15"
                                    strValues = strValues & ",@CustomField15"
                                End If

                                If oMySQLItemLineRet.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY is copied from the line object as given, as in
                                    ' the expense pass.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", oMySQLItemLineRet.PARENT_IDKEY)
                                    strFields = strFields & ",PARENT_IDKEY"
                                    strValues = strValues & ",@PARENT_IDKEY"
                                End If

                                ' GroupPARENT_IDKEY is sent only when non-empty. Item lines
                                ' without it are inserted with the column's default.
                                If oMySQLItemLineRet.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", oMySQLItemLineRet.GroupPARENT_IDKEY)
                                    strFields = strFields & ",GroupPARENT_IDKEY"
                                    strValues = strValues & ",@GroupPARENT_IDKEY"
                                End If

                                If CStr(oMySQLItemLineRet.SeqNum) <> "" Then
                                    ' SeqNum must parse as a whole Int32. " 3 " works because
                                    ' surrounding whitespace is allowed, while "1,000" throws
                                    ' because the Integer style accepts no thousands separator.
                                    .Parameters.AddWithValue("@SeqNum", Integer.Parse(oMySQLItemLineRet.SeqNum))
                                    strFields = strFields & ",SeqNum"
                                    strValues = strValues & ",@SeqNum"
                                End If

                                ' Same paired-list rule as the other inserts. An item line with an
                                ' empty TxnLineID produces a list starting with a comma.
                                strInsert = strInsert & strFields & " ) VALUES ( " & strValues & " )"
                                ' The item insert runs on the same shared connection as every
                                ' other statement in this method.
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = strInsert
                            End With

                            ' The item line is inserted outside any transaction. A later failure
                            ' on the same charge does not undo it.
                            commandMySQL.ExecuteNonQuery()
                            ' The command is disposed before the next item line creates its own.
                            commandMySQL.Dispose()
                        Catch ex As Exception
                            If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                            ' Only this item line is skipped. The charge's earlier item rows were
                            ' already deleted, so a failure leaves fewer item rows than the source
                            ' has.
                            glog.LogEntry(gError, "Error Populating MySQL server db. TxnLineID:" & oMySQLItemLineRet.TxnLineID & ". " & strInsert & " " & ex.Message, gMyName, False)
                            ' The error entry uses the literal name "ItemLineRet" and the line's
                            ' TxnLineID.
                            NewError("ItemLineRet", "Populating MySQL server db", ex.Message, oMySQLItemLineRet.TxnLineID, Nothing)
                            ' Continue For here only moves on to the next item line of the same
                            ' charge.
                            Continue For
                        End Try
                    Next
                Else
                    ' The delete for a charge with no item lines runs with no events and no cancel
                    ' check, as in the expense pass.
                    DeleteChildRecordFromDB("itemlineret", oMySQLCreditCardCharge.TxnID)
                End If
            Next

            'ItemGroupLine
            For Each oMySQLCreditCardCharge In _creditCardChargeList
                ' Group lines are handled last, after every charge's plain item lines are written.
                ' Each group line also deletes and re-inserts its own nested item lines.
                If oMySQLCreditCardCharge.itemGroupLineRetList.Count > 0 Then
                    ' The cancel check comes before this charge's group delete, so a cancel leaves
                    ' that charge's group rows as they were.
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        ' Exit Sub here ends the whole method. Group lines already rewritten for
                        ' earlier charges stay rewritten.
                        Exit Sub
                    End If

                    'Delete the child which is the itemgrouplineret
                    DeleteChildRecordFromDB("itemgrouplineret", oMySQLCreditCardCharge.TxnID)
                    ' The status text says "ItemGroupLine", matching the name this pass uses when
                    ' recording errors.
                    RaiseEvent StatusEvent("Sending to database: ItemGroupLine")

                    ' The progress counters restart per charge and count only group lines, not the
                    ' item lines nested under them.
                    Dim a As Long = 0
                    ' b is fixed before the loop to the number of group lines on this charge.
                    Dim b As Long = oMySQLCreditCardCharge.itemGroupLineRetList.Count
                    ' The group variable lives outside the For Each so the Catch can log its
                    ' TxnLineID, even when the failure was in a nested item line.
                    Dim oMySQLItemGroupLineRet As ItemGroupLineRet
                    ' Each group line, together with its nested item lines, shares one Try. A
                    ' failure moves on to the next group line.
                    For Each oMySQLItemGroupLineRet In oMySQLCreditCardCharge.itemGroupLineRetList
                        Try
                            a = a + 1
                            RaiseEvent RecordEvent(a, b)

                            strFields = ""
                            strValues = ""
                            ' strInsert is set afresh for each group line. Once nested lines
                            ' start, it is overwritten with their statements.
                            strInsert = "INSERT INTO itemgrouplineret ( "
                            commandMySQL = New MySqlCommand
                            With commandMySQL
                                .Parameters.Clear()
                                '                    FieldName                                  Column Name
                                If oMySQLItemGroupLineRet.TxnLineID <> "" Then
                                    ' TxnLineID opens the group line's column lists, so every
                                    ' later group column appends with a leading comma.
                                    .Parameters.AddWithValue("@TxnLineID", oMySQLItemGroupLineRet.TxnLineID)
                                    strFields = strFields & "TxnLineID"
                                    strValues = strValues & "@TxnLineID"
                                End If
                                If oMySQLItemGroupLineRet.ItemRef_ListID <> "" Then
                                    ' The group line's item reference pair is bound only from the
                                    ' halves that are present.
                                    .Parameters.AddWithValue("@ItemRef_ListID", oMySQLItemGroupLineRet.ItemRef_ListID)
                                    strFields = strFields & ",ItemRef_ListID"
                                    strValues = strValues & ",@ItemRef_ListID"
                                End If
                                If oMySQLItemGroupLineRet.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", oMySQLItemGroupLineRet.ItemRef_FullName)
                                    strFields = strFields & ",ItemRef_FullName"
                                    strValues = strValues & ",@ItemRef_FullName"
                                End If
                                If oMySQLItemGroupLineRet.ItemGroupRef_ListID <> "" Then
                                    ' The item group reference pair is tested per half, like the
                                    ' item reference above it.
                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", oMySQLItemGroupLineRet.ItemGroupRef_ListID)
                                    strFields = strFields & ",ItemGroupRef_ListID"
                                    strValues = strValues & ",@ItemGroupRef_ListID"
                                End If
                                If oMySQLItemGroupLineRet.ItemGroupRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", oMySQLItemGroupLineRet.ItemGroupRef_FullName)
                                    strFields = strFields & ",ItemGroupRef_FullName"
                                    strValues = strValues & ",@ItemGroupRef_FullName"
                                End If
                                If oMySQLItemGroupLineRet.Desc <> "" Then
                                    ' Desc goes into the Description column through the
                                    ' @Description parameter, as with item lines.
                                    .Parameters.AddWithValue("@Description", oMySQLItemGroupLineRet.Desc)
                                    strFields = strFields & ",Description"
                                    strValues = strValues & ",@Description"
                                End If
                                If oMySQLItemGroupLineRet.Quantity <> "" Then
                                    ' The group Quantity uses the invariant decimal parse, with
                                    ' the same comma-as-thousands reading as other decimals.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(oMySQLItemGroupLineRet.Quantity, Globalization.CultureInfo.InvariantCulture))
                                    strFields = strFields & ",Quantity"
                                    strValues = strValues & ",@Quantity"
                                End If
                                If oMySQLItemGroupLineRet.UnitOfMeasure <> "" Then
                                    ' UnitOfMeasure is bound as text, unchanged.
                                    .Parameters.AddWithValue("@UnitOfMeasure", oMySQLItemGroupLineRet.UnitOfMeasure)
                                    strFields = strFields & ",UnitOfMeasure"
                                    strValues = strValues & ",@UnitOfMeasure"
                                End If
                                If oMySQLItemGroupLineRet.OverrideUOMSetRef_ListID <> "" Then
                                    ' The UOM set override pair on a group line is bound per half
                                    ' when present.
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", oMySQLItemGroupLineRet.OverrideUOMSetRef_ListID)
                                    strFields = strFields & ",OverrideUOMSetRef_ListID"
                                    strValues = strValues & ",@OverrideUOMSetRef_ListID"
                                End If
                                If oMySQLItemGroupLineRet.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", oMySQLItemGroupLineRet.OverrideUOMSetRef_FullName)
                                    strFields = strFields & ",OverrideUOMSetRef_FullName"
                                    strValues = strValues & ",@OverrideUOMSetRef_FullName"
                                End If
                                ' TotalAmount follows the same invariant-culture decimal parsing
                                ' as the header's Amount.
                                If oMySQLItemGroupLineRet.TotalAmount <> "" Then
                                    ' TotalAmount is taken from the group line as given. It is not
                                    ' summed from the nested item lines' Amount values.
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(oMySQLItemGroupLineRet.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                                    strFields = strFields & ",TotalAmount"
                                    strValues = strValues & ",@TotalAmount"
                                End If
                                If oMySQLItemGroupLineRet.CustomField1 <> "" Then
                                    ' The group line's fifteen custom fields follow the same
                                    ' presence rule as on item and expense lines.
                                    .Parameters.AddWithValue("@CustomField1", oMySQLItemGroupLineRet.CustomField1)
                                    strFields = strFields & ",CustomField1"
                                    strValues = strValues & ",@CustomField1"
                                End If
                                If oMySQLItemGroupLineRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", oMySQLItemGroupLineRet.CustomField2)
                                    strFields = strFields & ",CustomField2"
                                    strValues = strValues & ",@CustomField2"
                                End If
                                If oMySQLItemGroupLineRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", oMySQLItemGroupLineRet.CustomField3)
                                    strFields = strFields & ",CustomField3"
                                    strValues = strValues & ",@CustomField3"
                                End If
                                If oMySQLItemGroupLineRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", oMySQLItemGroupLineRet.CustomField4)
                                    strFields = strFields & ",CustomField4"
                                    strValues = strValues & ",@CustomField4"
                                End If
                                If oMySQLItemGroupLineRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", oMySQLItemGroupLineRet.CustomField5)
                                    strFields = strFields & ",CustomField5"
                                    strValues = strValues & ",@CustomField5"
                                End If
                                If oMySQLItemGroupLineRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", oMySQLItemGroupLineRet.CustomField6)
                                    strFields = strFields & ",CustomField6"
                                    strValues = strValues & ",@CustomField6"
                                End If
                                If oMySQLItemGroupLineRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", oMySQLItemGroupLineRet.CustomField7)
                                    strFields = strFields & ",CustomField7"
                                    strValues = strValues & ",@CustomField7"
                                End If
                                If oMySQLItemGroupLineRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", oMySQLItemGroupLineRet.CustomField8)
                                    strFields = strFields & ",CustomField8"
                                    strValues = strValues & ",@CustomField8"
                                End If
                                If oMySQLItemGroupLineRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", oMySQLItemGroupLineRet.CustomField9)
                                    strFields = strFields & ",CustomField9"
                                    strValues = strValues & ",@CustomField9"
                                End If
                                If oMySQLItemGroupLineRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", oMySQLItemGroupLineRet.CustomField10)
                                    strFields = strFields & ",CustomField10"
                                    strValues = strValues & ",@CustomField10"
                                End If
                                If oMySQLItemGroupLineRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", oMySQLItemGroupLineRet.CustomField11)
                                    strFields = strFields & ",CustomField11"
                                    strValues = strValues & ",@CustomField11"
                                End If
                                If oMySQLItemGroupLineRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", oMySQLItemGroupLineRet.CustomField12)
                                    strFields = strFields & ",CustomField12"
                                    strValues = strValues & ",@CustomField12"
                                End If
                                If oMySQLItemGroupLineRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", oMySQLItemGroupLineRet.CustomField13)
                                    strFields = strFields & ",CustomField13"
                                    strValues = strValues & ",@CustomField13"
                                End If
                                If oMySQLItemGroupLineRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", oMySQLItemGroupLineRet.CustomField14)
                                    strFields = strFields & ",CustomField14"
                                    strValues = strValues & ",@CustomField14"
                                End If
                                If oMySQLItemGroupLineRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", oMySQLItemGroupLineRet.CustomField15)
                                    strFields = strFields & ",CustomField15"
                                    strValues = strValues & ",@CustomField15"
                                End If

                                If oMySQLItemGroupLineRet.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY of the group line is copied from the object,
                                    ' not derived from the charge.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", oMySQLItemGroupLineRet.PARENT_IDKEY)
                                    strFields = strFields & ",PARENT_IDKEY"
                                    strValues = strValues & ",@PARENT_IDKEY"
                                End If

                                If CStr(oMySQLItemGroupLineRet.SeqNum) <> "" Then
                                    ' SeqNum on a group line follows the same whole-number Int32
                                    ' rule as on the other lines.
                                    .Parameters.AddWithValue("@SeqNum", Integer.Parse(oMySQLItemGroupLineRet.SeqNum))
                                    strFields = strFields & ",SeqNum"
                                    strValues = strValues & ",@SeqNum"
                                End If

                                ' Same paired-list rule as the other inserts: TxnLineID opens both
                                ' lists without a comma, so a group line needs a non-empty
                                ' TxnLineID for the statement to be well formed.
                                strInsert = strInsert & strFields & " ) VALUES ( " & strValues & " )"
                                ' The group insert uses the shared connection, as do the
                                ' transaction statements that follow it.
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = strInsert
                            End With

                            ' The nested item lines below are deleted and inserted only after this
                            ' group row is written. If this insert throws, the Catch skips them,
                            ' and that group's nested item lines are neither deleted nor written.
                            commandMySQL.ExecuteNonQuery()
                            ' The group command is disposed before commandMySQL is reassigned for
                            ' the nested item lines.
                            commandMySQL.Dispose()

                            'Delete the child which is the itemlineret
                            ExecMySQLTxnText("START TRANSACTION")
                            ' This delete is keyed by the group line's TxnLineID, not the charge's
                            ' TxnID. It is called between START TRANSACTION and the COMMIT below.
                            DeleteChildRecordFromDB("itemlineret", oMySQLItemGroupLineRet.TxnLineID)

                            'ItemLineRet under the ItemGroupLineRet
                            For Each oMySQLItemLineRet As ItemLineRet In oMySQLItemGroupLineRet.itemLineRetList
                                ' Nested item lines share the Try of their group line. The first
                                ' failing nested insert stops the rest of that group's nested
                                ' lines, while the group row already inserted stays; the delete
                                ' and the nested lines run in one transaction, rolled back then.
                                ' These lines raise no RecordEvent and have no cancel check. The
                                ' columns match the top-level ItemLineRet insert.
                                strFields = ""
                                ' Both lists are cleared for each nested line, since they still
                                ' hold the group line's columns or the previous nested line's.
                                strValues = ""
                                ' Resetting strInsert here drops the group line's statement text.
                                ' After this, a failure logs the nested statement instead.
                                strInsert = "INSERT INTO itemlineret ( "
                                ' Each nested item line gets a fresh command, so no parameter from
                                ' the group insert carries over.
                                commandMySQL = New MySqlCommand
                                With commandMySQL
                                    .Parameters.Clear()
                                    '                    FieldName                                  Column Name
                                    If oMySQLItemLineRet.TxnLineID <> "" Then
                                        ' TxnLineID opens both lists for the nested insert, as it
                                        ' does for top-level item lines.
                                        .Parameters.AddWithValue("@TxnLineID", oMySQLItemLineRet.TxnLineID)
                                        strFields = strFields & "TxnLineID"
                                        strValues = strValues & "@TxnLineID"
                                    End If
                                    If oMySQLItemLineRet.ItemRef_ListID <> "" Then
                                        ' The nested item reference pair is bound per half, the
                                        ' same as for top-level item lines.
                                        .Parameters.AddWithValue("@ItemRef_ListID", oMySQLItemLineRet.ItemRef_ListID)
                                        strFields = strFields & ",ItemRef_ListID"
                                        strValues = strValues & ",@ItemRef_ListID"
                                    End If
                                    If oMySQLItemLineRet.ItemRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", oMySQLItemLineRet.ItemRef_FullName)
                                        strFields = strFields & ",ItemRef_FullName"
                                        strValues = strValues & ",@ItemRef_FullName"
                                    End If
                                    If oMySQLItemLineRet.SalesRepRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesRepRef_ListID", oMySQLItemLineRet.SalesRepRef_ListID)
                                        strFields = strFields & ",SalesRepRef_ListID"
                                        strValues = strValues & ",@SalesRepRef_ListID"
                                    End If
                                    If oMySQLItemLineRet.SalesRepRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesRepRef_FullName", oMySQLItemLineRet.SalesRepRef_FullName)
                                        strFields = strFields & ",SalesRepRef_FullName"
                                        strValues = strValues & ",@SalesRepRef_FullName"
                                    End If
                                    If oMySQLItemLineRet.InvSiteRef_ListID <> "" Then
                                        ' The nested inventory site and location pairs are tested
                                        ' separately, as for top-level lines.
                                        .Parameters.AddWithValue("@InvSiteRef_ListID", oMySQLItemLineRet.InvSiteRef_ListID)
                                        strFields = strFields & ",InvSiteRef_ListID"
                                        strValues = strValues & ",@InvSiteRef_ListID"
                                    End If
                                    If oMySQLItemLineRet.InvSiteRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_FullName", oMySQLItemLineRet.InvSiteRef_FullName)
                                        strFields = strFields & ",InvSiteRef_FullName"
                                        strValues = strValues & ",@InvSiteRef_FullName"
                                    End If
                                    If oMySQLItemLineRet.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", oMySQLItemLineRet.InvSiteLocRef_ListID)
                                        strFields = strFields & ",InvSiteLocRef_ListID"
                                        strValues = strValues & ",@InvSiteLocRef_ListID"
                                    End If
                                    If oMySQLItemLineRet.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", oMySQLItemLineRet.InvSiteLocRef_FullName)
                                        strFields = strFields & ",InvSiteLocRef_FullName"
                                        strValues = strValues & ",@InvSiteLocRef_FullName"
                                    End If
                                    If oMySQLItemLineRet.SerialNumber <> "" Then
                                        .Parameters.AddWithValue("@SerialNumber", oMySQLItemLineRet.SerialNumber)
                                        strFields = strFields & ",SerialNumber"
                                        strValues = strValues & ",@SerialNumber"
                                    End If
                                    If oMySQLItemLineRet.LotNumber <> "" Then
                                        .Parameters.AddWithValue("@LotNumber", oMySQLItemLineRet.LotNumber)
                                        strFields = strFields & ",LotNumber"
                                        strValues = strValues & ",@LotNumber"
                                    End If
                                    ' Stored in the Description column, as in the top-level item
                                    ' line insert.
                                    If oMySQLItemLineRet.Desc <> "" Then
                                        ' Desc maps to Description here too, so nested and
                                        ' top-level item lines fill the same column.
                                        .Parameters.AddWithValue("@Description", oMySQLItemLineRet.Desc)
                                        strFields = strFields & ",Description"
                                        strValues = strValues & ",@Description"
                                    End If
                                    If oMySQLItemLineRet.Quantity <> "" Then
                                        ' Nested Quantity uses the invariant decimal parse. A bad
                                        ' value throws into the group's Catch and ends that
                                        ' group's nested inserts.
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(oMySQLItemLineRet.Quantity, Globalization.CultureInfo.InvariantCulture))
                                        strFields = strFields & ",Quantity"
                                        strValues = strValues & ",@Quantity"
                                    End If
                                    If oMySQLItemLineRet.UnitOfMeasure <> "" Then
                                        .Parameters.AddWithValue("@UnitOfMeasure", oMySQLItemLineRet.UnitOfMeasure)
                                        strFields = strFields & ",UnitOfMeasure"
                                        strValues = strValues & ",@UnitOfMeasure"
                                    End If
                                    If oMySQLItemLineRet.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", oMySQLItemLineRet.OverrideUOMSetRef_ListID)
                                        strFields = strFields & ",OverrideUOMSetRef_ListID"
                                        strValues = strValues & ",@OverrideUOMSetRef_ListID"
                                    End If
                                    If oMySQLItemLineRet.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", oMySQLItemLineRet.OverrideUOMSetRef_FullName)
                                        strFields = strFields & ",OverrideUOMSetRef_FullName"
                                        strValues = strValues & ",@OverrideUOMSetRef_FullName"
                                    End If
                                    If oMySQLItemLineRet.Cost <> "" Then
                                        ' Nested Cost and Amount are converted one after the
                                        ' other. If either fails, the rest of the group's nested
                                        ' lines are skipped.
                                        .Parameters.AddWithValue("@Cost", Convert.ToDecimal(oMySQLItemLineRet.Cost, Globalization.CultureInfo.InvariantCulture))
                                        strFields = strFields & ",Cost"
                                        strValues = strValues & ",@Cost"
                                    End If
                                    If oMySQLItemLineRet.Amount <> "" Then
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(oMySQLItemLineRet.Amount, Globalization.CultureInfo.InvariantCulture))
                                        strFields = strFields & ",Amount"
                                        strValues = strValues & ",@Amount"
                                    End If
                                    If oMySQLItemLineRet.CustomerRef_ListID <> "" Then
                                        ' The nested customer pair is written only from the halves
                                        ' present on the line.
                                        .Parameters.AddWithValue("@CustomerRef_ListID", oMySQLItemLineRet.CustomerRef_ListID)
                                        strFields = strFields & ",CustomerRef_ListID"
                                        strValues = strValues & ",@CustomerRef_ListID"
                                    End If
                                    If oMySQLItemLineRet.CustomerRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@CustomerRef_FullName", oMySQLItemLineRet.CustomerRef_FullName)
                                        strFields = strFields & ",CustomerRef_FullName"
                                        strValues = strValues & ",@CustomerRef_FullName"
                                    End If
                                    If oMySQLItemLineRet.ClassRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", oMySQLItemLineRet.ClassRef_ListID)
                                        strFields = strFields & ",ClassRef_ListID"
                                        strValues = strValues & ",@ClassRef_ListID"
                                    End If
                                    If oMySQLItemLineRet.ClassRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", oMySQLItemLineRet.ClassRef_FullName)
                                        strFields = strFields & ",ClassRef_FullName"
                                        strValues = strValues & ",@ClassRef_FullName"
                                    End If
                                    If oMySQLItemLineRet.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", oMySQLItemLineRet.SalesTaxCodeRef_ListID)
                                        strFields = strFields & ",SalesTaxCodeRef_ListID"
                                        strValues = strValues & ",@SalesTaxCodeRef_ListID"
                                    End If
                                    If oMySQLItemLineRet.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", oMySQLItemLineRet.SalesTaxCodeRef_FullName)
                                        strFields = strFields & ",SalesTaxCodeRef_FullName"
                                        strValues = strValues & ",@SalesTaxCodeRef_FullName"
                                    End If
                                    If oMySQLItemLineRet.BillableStatus <> "" Then
                                        ' BillableStatus on nested lines is text, bound unchanged.
                                        .Parameters.AddWithValue("@BillableStatus", oMySQLItemLineRet.BillableStatus)
                                        strFields = strFields & ",BillableStatus"
                                        strValues = strValues & ",@BillableStatus"
                                    End If
                                    If oMySQLItemLineRet.LinkedTxnID <> "" Then
                                        ' The nested linked transaction pair is tested per half,
                                        ' as for top-level lines.
                                        .Parameters.AddWithValue("@LinkedTxnID", oMySQLItemLineRet.LinkedTxnID)
                                        strFields = strFields & ",LinkedTxnID"
                                        strValues = strValues & ",@LinkedTxnID"
                                    End If
                                    If oMySQLItemLineRet.LinkedTxnLineID <> "" Then
                                        .Parameters.AddWithValue("@LinkedTxnLineID", oMySQLItemLineRet.LinkedTxnLineID)
                                        strFields = strFields & ",LinkedTxnLineID"
                                        strValues = strValues & ",@LinkedTxnLineID"
                                    End If
                                    If oMySQLItemLineRet.CustomField1 <> "" Then
                                        ' The nested custom fields follow the same one-by-one
                                        ' presence rule as everywhere else in this method.
                                        .Parameters.AddWithValue("@CustomField1", oMySQLItemLineRet.CustomField1)
                                        strFields = strFields & ",CustomField1"
                                        strValues = strValues & ",@CustomField1"
                                    End If
                                    If oMySQLItemLineRet.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@CustomField2", oMySQLItemLineRet.CustomField2)
                                        strFields = strFields & ",CustomField2"
                                        strValues = strValues & ",@CustomField2"
                                    End If
                                    If oMySQLItemLineRet.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@CustomField3", oMySQLItemLineRet.CustomField3)
                                        strFields = strFields & ",CustomField3"
                                        strValues = strValues & ",@CustomField3"
                                    End If
                                    If oMySQLItemLineRet.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@CustomField4", oMySQLItemLineRet.CustomField4)
                                        strFields = strFields & ",CustomField4"
                                        strValues = strValues & ",@CustomField4"
                                    End If
                                    If oMySQLItemLineRet.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@CustomField5", oMySQLItemLineRet.CustomField5)
                                        strFields = strFields & ",CustomField5"
                                        strValues = strValues & ",@CustomField5"
                                    End If
                                    If oMySQLItemLineRet.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@CustomField6", oMySQLItemLineRet.CustomField6)
                                        strFields = strFields & ",CustomField6"
                                        strValues = strValues & ",@CustomField6"
                                    End If
                                    If oMySQLItemLineRet.CustomField7 <> "" Then
                                        .Parameters.AddWithValue("@CustomField7", oMySQLItemLineRet.CustomField7)
                                        strFields = strFields & ",CustomField7"
                                        strValues = strValues & ",@CustomField7"
                                    End If
                                    If oMySQLItemLineRet.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@CustomField8", oMySQLItemLineRet.CustomField8)
                                        strFields = strFields & ",CustomField8"
                                        strValues = strValues & ",@CustomField8"
                                    End If
                                    If oMySQLItemLineRet.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@CustomField9", oMySQLItemLineRet.CustomField9)
                                        strFields = strFields & ",CustomField9"
                                        strValues = strValues & ",@CustomField9"
                                    End If
                                    If oMySQLItemLineRet.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@CustomField10", oMySQLItemLineRet.CustomField10)
                                        strFields = strFields & ",CustomField10"
                                        strValues = strValues & ",@CustomField10"
                                    End If
                                    If oMySQLItemLineRet.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@CustomField11", oMySQLItemLineRet.CustomField11)
                                        strFields = strFields & ",CustomField11"
                                        strValues = strValues & ",@CustomField11"
                                    End If
                                    If oMySQLItemLineRet.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@CustomField12", oMySQLItemLineRet.CustomField12)
                                        strFields = strFields & ",CustomField12"
                                        strValues = strValues & ",@CustomField12"
                                    End If
                                    If oMySQLItemLineRet.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@CustomField13", oMySQLItemLineRet.CustomField13)
                                        strFields = strFields & ",CustomField13"
                                        strValues = strValues & ",@CustomField13"
                                    End If
                                    If oMySQLItemLineRet.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@CustomField14", oMySQLItemLineRet.CustomField14)
                                        strFields = strFields & ",CustomField14"
                                        strValues = strValues & ",@CustomField14"
                                    End If
                                    If oMySQLItemLineRet.CustomField15 <> "" Then
                                        .Parameters.AddWithValue("@CustomField15", oMySQLItemLineRet.CustomField15)
                                        strFields = strFields & ",CustomField15"
                                        strValues = strValues & ",@CustomField15"
                                    End If

                                    If oMySQLItemLineRet.PARENT_IDKEY <> "" Then
                                        ' The nested PARENT_IDKEY is copied from the line object
                                        ' as given.
                                        .Parameters.AddWithValue("@PARENT_IDKEY", oMySQLItemLineRet.PARENT_IDKEY)
                                        strFields = strFields & ",PARENT_IDKEY"
                                        strValues = strValues & ",@PARENT_IDKEY"
                                    End If

                                    If oMySQLItemLineRet.GroupPARENT_IDKEY <> "" Then
                                        ' GroupPARENT_IDKEY is taken from the nested line. This
                                        ' method does not copy the group line's TxnLineID into it.
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", oMySQLItemLineRet.GroupPARENT_IDKEY)
                                        strFields = strFields & ",GroupPARENT_IDKEY"
                                        strValues = strValues & ",@GroupPARENT_IDKEY"
                                    End If

                                    If CStr(oMySQLItemLineRet.SeqNum) <> "" Then
                                        ' A nested SeqNum that is not a whole Int32 throws and
                                        ' ends this group's nested inserts.
                                        .Parameters.AddWithValue("@SeqNum", Integer.Parse(oMySQLItemLineRet.SeqNum))
                                        strFields = strFields & ",SeqNum"
                                        strValues = strValues & ",@SeqNum"
                                    End If

                                    ' Example: a nested line with TxnLineID, ItemRef_ListID and
                                    ' SeqNum builds "INSERT INTO itemlineret (
                                    ' TxnLineID,ItemRef_ListID,SeqNum ) VALUES (
                                    ' @TxnLineID,@ItemRef_ListID,@SeqNum )".
                                    strInsert = strInsert & strFields & " ) VALUES ( " & strValues & " )"
                                    ' Nested inserts run on the same shared connection that
                                    ' received START TRANSACTION.
                                    .Connection = oConnMySQL
                                    .CommandType = CommandType.Text
                                    .CommandText = strInsert
                                End With

                                ' A throw here jumps straight to the group's Catch. Nested lines
                                ' after this one are not attempted.
                                commandMySQL.ExecuteNonQuery()
                                ' The nested command is disposed before the next nested line
                                ' builds its own.
                                commandMySQL.Dispose()
                            Next
                            ' COMMIT is reached only when every nested insert has succeeded. A
                            ' group with no nested lines commits just the delete.
                            ExecMySQLTxnText("COMMIT")

                        Catch ex As Exception
                            ' The command disposed here may be the group command or a nested one,
                            ' whichever commandMySQL held when the exception was thrown.
                            If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                            ' RollbackMySQLTxn is called for every exception in this Try,
                            ' whichever step threw.
                            RollbackMySQLTxn()
                            ' The TxnLineID logged is the group line's, even when a nested item
                            ' line failed. In that case strInsert holds the nested itemlineret
                            ' statement, not the group's.
                            glog.LogEntry(gError, "Error Populating MySQL server db. TxnLineID:" & oMySQLItemGroupLineRet.TxnLineID & ". " & strInsert & " " & ex.Message, gMyName, False)
                            ' Errors from this pass, including nested item line failures, are
                            ' recorded under "ItemGroupLine", not "ItemGroupLineRet".
                            NewError("ItemGroupLine", "Populating MySQL server db", ex.Message, oMySQLItemGroupLineRet.TxnLineID, Nothing)
                            ' Continue For moves on to the next group line of the same charge. The
                            ' counters a and b are unaffected.
                            Continue For
                        End Try
                    Next
                Else
                    ' The delete for a charge with no group lines runs with no events and no
                    ' cancel check, as in the two earlier passes.
                    DeleteChildRecordFromDB("itemgrouplineret", oMySQLCreditCardCharge.TxnID)
                End If
            Next
        End If
    End Sub
#End Region


End Class
