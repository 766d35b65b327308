Imports System.Data.OleDb

Partial Public Class CreditCardCharges


#Region "Access Methods"
    ''' <summary>
    ''' Writes every charge to the local creditcardcharge table: it updates the row if it exists and
    ''' inserts it if not. Then, if gSupportSubTablesPopulate is set, it replaces expense, item and
    ''' item-group lines in three separate passes over the same list. oConnAccess must already be
    ''' open: this method never opens or closes it. An empty list raises no events and writes
    ''' nothing.
    ''' </summary>
    Private Sub AccessPopulate(_creditCardChargeList As List(Of CreditCardCharge))
        ' sSqlCmd is shared by every statement this method builds, across the charge loop and all
        ' three child passes, and each Catch logs it. When a charge fails in its count query, no
        ' new text has been assigned to it yet. The log then shows the statement left from the
        ' previous charge, or an empty string for the first one.
        Dim sSqlCmd As String = ""
        ' sSqlCmd2 holds only the existence-check query. Its text is the same for every charge,
        ' and it is never written to the log.
        Dim sSqlCmd2 As String = ""
        ' This variable and the next one are the two halves of every INSERT: the column list and
        ' the matching placeholder list. They are reused across charges and lines, so each INSERT
        ' path clears both before use; otherwise they would still hold the previous statement's
        ' columns.
        Dim sSqlDataFields As String = ""
        ' Placeholders are appended together with their columns and parameters in every field
        ' block. The nth placeholder therefore pairs with the nth column and with the nth
        ' parameter added to the command.
        Dim sSqlParamFieldNames As String = ""


        ' iCount is typed Object because it receives the Object that ExecuteScalar returns, so the
        ' comparison with 0 further down is resolved at run time. It is declared outside the loop
        ' and never reset per charge. When the check is skipped it keeps its last assigned value,
        ' which is 0 unless an earlier charge in this call ran the check.
        Dim iCount As Object = 0
        ' qbTran takes its type from the list by inference. This method only reads the list, here
        ' and in the three later passes, and never changes it.
        For Each qbTran In _creditCardChargeList
            Try
                ' The status text is raised once per charge with the same message, so listeners
                ' see it repeated for every record.
                RaiseEvent StatusEvent("Sending to database: CreditCardCharge")

                ' gRecordSent is raised before the cancel check, so a cancelled record is already
                ' counted in the progress reported. The progress total is gtotalRecord, which this
                ' method reads but never sets.
                gRecordSent += 1
                ' Listeners receive the running count together with gtotalRecord. With
                ' gtotalRecord at 10 and gRecordSent at 4 before this charge, the event reports 5
                ' of 10. gRecordSent is global, so it continues from whatever value earlier calls
                ' left in it.
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' Cancelling returns at once. Charges already written stay written, and none of
                ' the child-table passes below run for this call.
                If gCancel = True Then
                    ' Listeners learn of the cancel only through this event. The method undoes
                    ' nothing it has already written.
                    RaiseEvent CancelEvent()
                    ' Exit Sub inside the Try leaves the method without passing through the Catch.
                    ' gCancel is not reset here, so it stays set for any later check.
                    Exit Sub
                End If

                ' The existence check runs only when gSupportUserDataField is True, gAppendData
                ' is empty or a refresh is writing. Otherwise iCount stays at its earlier value and
                ' the charge takes the insert path. A TxnID that already exists locally then meets
                ' whatever key rule the table has, and any failure is caught below.
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    ' The query names its parameter @TxnID, but with OLE DB only position counts.
                    ' The single parameter added below fills the single placeholder.
                    sSqlCmd2 = "SELECT COUNT(*) FROM creditcardcharge WHERE TxnID = @TxnID"
                    ' oConnAccess is shared by every command in this method and must be open
                    ' before the call, since ExecuteScalar and ExecuteNonQuery need an open
                    ' connection.
                    commandAccess = New OleDbCommand(sSqlCmd2, oConnAccess)
                    ' A null TxnID is sent as an empty string instead. The count then matches only
                    ' rows whose TxnID is empty, and the same charge is counted and written with
                    ' that empty key.
                    commandAccess.Parameters.AddWithValue("@TxnID", If(qbTran.TxnID, ""))
                    ' ExecuteScalar returns the first column of the first row, which here is the
                    ' count. If the connection is closed the call throws, and the Catch then logs
                    ' this charge with the stale sSqlCmd described above.
                    iCount = commandAccess.ExecuteScalar
                    ' If ExecuteScalar throws, this Dispose is skipped. The Catch then disposes
                    ' the count command instead, because commandAccess still points at it.
                    commandAccess.Dispose()
                End If

                ' COUNT(*) returns 0 or more. A count of 2 or more also takes this path, and the
                ' UPDATE then changes every local row with that TxnID.
                If iCount > 0 Then
                    ' Only nonempty source fields get a SET clause. A field that arrives empty
                    ' leaves the stored column as it was rather than clearing it, so the local row
                    ' can keep a value the source no longer has.
                    sSqlCmd = "UPDATE creditcardcharge Set "
                    ' Each statement gets a fresh command. Connection, CommandType and CommandText
                    ' are set after the parameters, and that order does not matter as long as all
                    ' are set before ExecuteNonQuery.
                    commandAccess = New OleDbCommand
                    ' No connection is passed to the constructor. It is attached below, once the
                    ' SQL text is complete.
                    With commandAccess
                        ' The parameter collection of a newly created command is already empty, so
                        ' this Clear changes nothing at this point.
                        .Parameters.Clear()

                        ' This is the only SET fragment without a leading comma. Every later
                        ' fragment starts with one; when TimeCreated is empty, the leading comma
                        ' is removed after LSData is added. With
                        ' TimeCreated and Amount present, the text reads "UPDATE creditcardcharge
                        ' Set TimeCreated=@TimeCreated,Amount=@Amount,LSData=@LSData WHERE
                        ' TxnID=@TxnID".
                        If qbTran.TimeCreated <> "" Then
                            ' Convert.ToDateTime also follows the current culture. Text it cannot
                            ' read throws a FormatException, which the Catch logs, and this charge
                            ' is neither inserted nor updated.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(qbTran.TimeCreated))
                            ' The order of these appends is the order of the placeholders.
                            ' Parameters are added in that same order, and that is what lines up
                            ' the positional binding.
                            sSqlCmd += "TimeCreated=@TimeCreated"
                        End If
                        ' In Visual Basic a string that is Nothing compares equal to "", so a
                        ' field that was never set is skipped just like an empty one, and its
                        ' column is not touched. TimeModified is parsed with the current culture
                        ' like TimeCreated, so the order of day and month depends on the machine's
                        ' regional settings.
                        If qbTran.TimeModified <> "" Then
                            ' AddWithValue takes the parameter type from the .NET type of the
                            ' value, so this column is sent as a date and time rather than as
                            ' text. The same holds for the Decimal, Integer and Boolean values
                            ' below.
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(qbTran.TimeModified))
                            sSqlCmd += ",TimeModified=@TimeModified"
                        End If
                        ' EditSequence is sent as text without parsing, so any value, including
                        ' one with letters, reaches the column as received.
                        If qbTran.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", qbTran.EditSequence)
                            sSqlCmd += ",EditSequence=@EditSequence"
                        End If
                        ' Integer.Parse reads the text with the current culture and allows
                        ' surrounding spaces and a leading sign, so " 42 " gives 42 and "-5" gives
                        ' -5.
                        If qbTran.TxnNumber <> "" Then
                            ' Integer.Parse throws on text with a fraction or separators, and on
                            ' values above 2,147,483,647. Either error lands in the Catch and
                            ' skips the whole charge, not only this column.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(qbTran.TxnNumber))
                            sSqlCmd += ",TxnNumber=@TxnNumber"
                        End If
                        ' The ListID and FullName of each reference are checked separately. An
                        ' update can therefore change one and keep the stored other, for example
                        ' writing a new AccountRef_FullName while leaving an older
                        ' AccountRef_ListID in place.
                        If qbTran.AccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@AccountRef_ListID", qbTran.AccountRef_ListID)
                            sSqlCmd += ",AccountRef_ListID=@AccountRef_ListID"
                        End If
                        If qbTran.AccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@AccountRef_FullName", qbTran.AccountRef_FullName)
                            sSqlCmd += ",AccountRef_FullName=@AccountRef_FullName"
                        End If
                        ' The payee reference pair follows the same separate ListID and FullName
                        ' rule as the account reference.
                        If qbTran.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", qbTran.PayeeEntityRef_ListID)
                            sSqlCmd += ",PayeeEntityRef_ListID=@PayeeEntityRef_ListID"
                        End If
                        If qbTran.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", qbTran.PayeeEntityRef_FullName)
                            sSqlCmd += ",PayeeEntityRef_FullName=@PayeeEntityRef_FullName"
                        End If
                        ' TxnDate goes through Convert.ToDateTime with the current culture, as the
                        ' two time stamps do. A date-only text produces a value whose time part is
                        ' midnight.
                        If qbTran.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(qbTran.TxnDate))
                            sSqlCmd += ",TxnDate=@TxnDate"
                        End If
                        ' Under the invariant culture commas are read as group separators.
                        ' "1,234.50" becomes 1234.50, and "12,50" becomes 1250, not 12.5.
                        If qbTran.Amount <> "" Then
                            ' Convert.ToDecimal parses with the invariant culture and allows group
                            ' separators. The text 12.50 becomes 12.50 whatever the machine's
                            ' regional settings.
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(qbTran.Amount, Globalization.CultureInfo.InvariantCulture))
                            sSqlCmd += ",Amount=@Amount"
                        End If
                        ' The currency reference pair also follows the separate ListID and
                        ' FullName rule.
                        If qbTran.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", qbTran.CurrencyRef_ListID)
                            sSqlCmd += ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If
                        If qbTran.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", qbTran.CurrencyRef_FullName)
                            sSqlCmd += ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If
                        ' ExchangeRate is parsed to Decimal, so a rate such as 1.25 keeps its
                        ' exact decimal digits instead of passing through a floating-point type.
                        If qbTran.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(qbTran.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            sSqlCmd += ",ExchangeRate=@ExchangeRate"
                        End If
                        ' AmountInHomeCurrency is parsed on its own. This method never computes it
                        ' from Amount and ExchangeRate, so the stored value is whatever the source
                        ' sent.
                        If qbTran.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(qbTran.AmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            sSqlCmd += ",AmountInHomeCurrency=@AmountInHomeCurrency"
                        End If
                        ' RefNumber is kept as text and not parsed, so leading zeros, as in 007,
                        ' are kept.
                        If qbTran.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", qbTran.RefNumber)
                            sSqlCmd += ",RefNumber=@RefNumber"
                        End If
                        If qbTran.Memo <> "" Then
                            ' Memo is a reserved word in Access SQL, so the column is bracketed.
                            ' The same bracketed form is used in the INSERT below and in the
                            ' expense lines.
                            .Parameters.AddWithValue("@FooMemo", qbTran.Memo)
                            sSqlCmd += ",[Memo]=@FooMemo"
                        End If
                        If qbTran.IsTaxIncluded <> "" Then
                            ' Convert.ToBoolean on a string accepts only "True" or "False",
                            ' ignoring case and surrounding spaces. Text such as "1" or "yes"
                            ' throws, and the charge is skipped.
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(qbTran.IsTaxIncluded))
                            sSqlCmd += ",IsTaxIncluded=@IsTaxIncluded"
                        End If
                        ' The sales tax code reference pair follows the same separate ListID and
                        ' FullName rule.
                        If qbTran.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", qbTran.SalesTaxCodeRef_ListID)
                            sSqlCmd += ",SalesTaxCodeRef_ListID=@SalesTaxCodeRef_ListID"
                        End If
                        If qbTran.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", qbTran.SalesTaxCodeRef_FullName)
                            sSqlCmd += ",SalesTaxCodeRef_FullName=@SalesTaxCodeRef_FullName"
                        End If
                        ' ExternalGUID is passed as the text it arrives in. Nothing here checks
                        ' that it has the form of a GUID.
                        If qbTran.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", qbTran.ExternalGUID)
                            sSqlCmd += ",ExternalGUID=@ExternalGUID"
                        End If

                        ' LSData is written on every update, always as an empty string, so an
                        ' existing LSData value is cleared each time a charge is updated. The
                        ' insert path never lists LSData, so new rows get the column's default.
                        ' Its parameter sits between ExternalGUID and UserData, matching its place
                        ' in the SET text.
                        .Parameters.AddWithValue("@LSData", "")
                        ' Because LSData is always appended, the SET list is never empty. When
                        ' every optional field is blank, the finished statement reads "UPDATE
                        ' creditcardcharge Set LSData=@LSData WHERE TxnID=@TxnID" after the
                        ' Replace below.
                        sSqlCmd += ",LSData=@LSData"
                        ' Example: with TimeCreated empty and only Amount present, the text so far
                        ' is "UPDATE creditcardcharge Set ,Amount=@Amount,LSData=@LSData", and
                        ' this Replace turns it into "UPDATE creditcardcharge Set
                        ' Amount=@Amount,LSData=@LSData". When TimeCreated is present the search
                        ' text does not occur, and nothing changes.
                        sSqlCmd = sSqlCmd.Replace("UPDATE creditcardcharge Set ,", "UPDATE creditcardcharge Set ")

                        ' UserData gets a SET clause only when it is nonempty, so an empty value
                        ' keeps the stored UserData. This differs from LSData above, which is
                        ' overwritten every time.
                        If qbTran.UserData <> "" Then
                            ' UserData is appended after the Replace. Its leading comma is still
                            ' correct, because LSData always comes before it, so that comma never
                            ' lands right after "Set".
                            .Parameters.AddWithValue("@UserData", qbTran.UserData)
                            sSqlCmd += ",UserData=@UserData"
                        End If

                        ' OLE DB binds these parameters by position, not by name. @TxnID is added
                        ' after every SET parameter because its placeholder is the last one in the
                        ' text. If this block moved above the SET blocks, each value would bind to
                        ' the wrong column.
                        .Parameters.AddWithValue("@TxnID", If(qbTran.TxnID, ""))
                        ' The WHERE clause is appended last so that the @TxnID placeholder is the
                        ' final one, matching the parameter added just above.
                        sSqlCmd += " WHERE TxnID=@TxnID"

                        ' The shared oConnAccess is attached only now. Nothing in this block opens
                        ' it or checks its state.
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        ' The finished text has exactly as many placeholders as parameters added,
                        ' in the same order. An example is "UPDATE creditcardcharge Set
                        ' Amount=@Amount,LSData=@LSData,UserData=@UserData WHERE TxnID=@TxnID".
                        .CommandText = sSqlCmd
                    End With
                    ' An UPDATE that matches no row does not throw, so the update counter below
                    ' still rises. The counter counts statements sent, not rows changed.
                    commandAccess.ExecuteNonQuery()

                    ' This Dispose runs only after ExecuteNonQuery succeeds. On failure the Catch
                    ' disposes the same command.
                    commandAccess.Dispose()

                    ' Reached only when ExecuteNonQuery returned normally. A charge that throws
                    ' anywhere above is counted in neither gRowsUpdated nor gRowsAdded.
                    GlobalVariable.gRowsUpdated += 1

                Else
                    ' Both lists are reset for each charge because they still hold the previous
                    ' charge's INSERT columns. Without the reset, columns would pile up and stop
                    ' matching the parameters of the new command.
                    sSqlDataFields = ""
                    sSqlParamFieldNames = ""
                    ' The opening parenthesis is part of this prefix. The column list, the VALUES
                    ' keyword and both closing parentheses are appended in one step, after every
                    ' field has been checked.
                    sSqlCmd = "INSERT INTO creditcardcharge ( "
                    ' A fresh command per charge keeps the parameters of one charge out of the
                    ' next one's statement, since every charge can have a different set of
                    ' columns.
                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()

                        ' The INSERT column list has the same rule: TxnID is the only fragment
                        ' without a leading comma. Every later column assumes TxnID was written
                        ' first, so the statement parses only when TxnID is nonempty.
                        If qbTran.TxnID <> "" Then
                            ' A TxnID that is Nothing counts as empty in the comparison above, so
                            ' it is left out of the INSERT. The count query and the UPDATE behave
                            ' differently: they send Nothing as "".
                            .Parameters.AddWithValue("@TxnID", qbTran.TxnID)
                            sSqlDataFields += "TxnID"
                            sSqlParamFieldNames += "@TxnID"
                        End If
                        ' On this path TimeCreated is the first optional column after TxnID, so it
                        ' carries a leading comma. On the update path it is the fragment without a
                        ' comma.
                        If qbTran.TimeCreated <> "" Then
                            ' The dates are parsed as in the update. A parse failure happens
                            ' before ExecuteNonQuery, so no partial row is written.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(qbTran.TimeCreated))
                            sSqlDataFields += ",TimeCreated"
                            sSqlParamFieldNames += ",@TimeCreated"
                        End If
                        If qbTran.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(qbTran.TimeModified))
                            sSqlDataFields += ",TimeModified"
                            sSqlParamFieldNames += ",@TimeModified"
                        End If
                        If qbTran.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", qbTran.EditSequence)
                            sSqlDataFields += ",EditSequence"
                            sSqlParamFieldNames += ",@EditSequence"
                        End If
                        ' Same parsing rule as the update path: a non-integer or overflowing
                        ' TxnNumber throws, and the charge is not inserted.
                        If qbTran.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(qbTran.TxnNumber))
                            sSqlDataFields += ",TxnNumber"
                            sSqlParamFieldNames += ",@TxnNumber"
                        End If
                        ' On the insert path an empty field simply leaves its column out of the
                        ' INSERT, so the new row gets that column's default.
                        If qbTran.AccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@AccountRef_ListID", qbTran.AccountRef_ListID)
                            sSqlDataFields += ",AccountRef_ListID"
                            sSqlParamFieldNames += ",@AccountRef_ListID"
                        End If
                        If qbTran.AccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@AccountRef_FullName", qbTran.AccountRef_FullName)
                            sSqlDataFields += ",AccountRef_FullName"
                            sSqlParamFieldNames += ",@AccountRef_FullName"
                        End If
                        If qbTran.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", qbTran.PayeeEntityRef_ListID)
                            sSqlDataFields += ",PayeeEntityRef_ListID"
                            sSqlParamFieldNames += ",@PayeeEntityRef_ListID"
                        End If
                        If qbTran.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", qbTran.PayeeEntityRef_FullName)
                            sSqlDataFields += ",PayeeEntityRef_FullName"
                            sSqlParamFieldNames += ",@PayeeEntityRef_FullName"
                        End If
                        If qbTran.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(qbTran.TxnDate))
                            sSqlDataFields += ",TxnDate"
                            sSqlParamFieldNames += ",@TxnDate"
                        End If
                        If qbTran.Amount <> "" Then
                            ' Same culture rule as the update path: the amount text is read with
                            ' the invariant culture's decimal and group separators.
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(qbTran.Amount, Globalization.CultureInfo.InvariantCulture))
                            sSqlDataFields += ",Amount"
                            sSqlParamFieldNames += ",@Amount"
                        End If
                        If qbTran.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", qbTran.CurrencyRef_ListID)
                            sSqlDataFields += ",CurrencyRef_ListID"
                            sSqlParamFieldNames += ",@CurrencyRef_ListID"
                        End If
                        If qbTran.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", qbTran.CurrencyRef_FullName)
                            sSqlDataFields += ",CurrencyRef_FullName"
                            sSqlParamFieldNames += ",@CurrencyRef_FullName"
                        End If
                        If qbTran.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(qbTran.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            sSqlDataFields += ",ExchangeRate"
                            sSqlParamFieldNames += ",@ExchangeRate"
                        End If
                        If qbTran.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(qbTran.AmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            sSqlDataFields += ",AmountInHomeCurrency"
                            sSqlParamFieldNames += ",@AmountInHomeCurrency"
                        End If
                        If qbTran.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", qbTran.RefNumber)
                            sSqlDataFields += ",RefNumber"
                            sSqlParamFieldNames += ",@RefNumber"
                        End If
                        ' The parameter name differs from the column name, but only its position
                        ' matters to the OLE DB binding.
                        If qbTran.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", qbTran.Memo)
                            sSqlDataFields += ",[Memo]"
                            sSqlParamFieldNames += ",@FooMemo"
                        End If
                        ' IsTaxIncluded uses the same Convert.ToBoolean rule as the update. A
                        ' value that throws leaves the charge neither inserted nor counted.
                        If qbTran.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(qbTran.IsTaxIncluded))
                            sSqlDataFields += ",IsTaxIncluded"
                            sSqlParamFieldNames += ",@IsTaxIncluded"
                        End If
                        If qbTran.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", qbTran.SalesTaxCodeRef_ListID)
                            sSqlDataFields += ",SalesTaxCodeRef_ListID"
                            sSqlParamFieldNames += ",@SalesTaxCodeRef_ListID"
                        End If
                        If qbTran.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", qbTran.SalesTaxCodeRef_FullName)
                            sSqlDataFields += ",SalesTaxCodeRef_FullName"
                            sSqlParamFieldNames += ",@SalesTaxCodeRef_FullName"
                        End If
                        If qbTran.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", qbTran.ExternalGUID)
                            sSqlDataFields += ",ExternalGUID"
                            sSqlParamFieldNames += ",@ExternalGUID"
                        End If

                        ' The insert writes the same optional fields as the update, in the same
                        ' order, with UserData last.
                        If qbTran.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", qbTran.UserData)
                            sSqlDataFields += ",UserData"
                            sSqlParamFieldNames += ",@UserData"
                        End If

                        ' The column list and placeholder list are built in the same order as the
                        ' parameters were added. With only TxnID and Amount present, the text is
                        ' "INSERT INTO creditcardcharge ( TxnID,Amount ) VALUES ( @TxnID,@Amount
                        ' )". LSData is not listed here.
                        sSqlCmd += sSqlDataFields & " ) VALUES ( " & sSqlParamFieldNames & " )"

                        ' The count query and this INSERT use the same shared connection, one
                        ' after the other.
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sSqlCmd
                    End With
                    ' ExecuteNonQuery returns the number of rows affected, and that value is not
                    ' read here.
                    commandAccess.ExecuteNonQuery()

                    commandAccess.Dispose()

                    ' Same rule as the update counter: only an insert that completed is counted.
                    GlobalVariable.gRowsAdded += 1
                End If

            Catch ex As Exception
                ' A failure affects only this charge. It is logged with its TxnID, the SQL text
                ' (placeholders only, no values) and the message, recorded through NewError, and
                ' the loop moves on. Each charge is written by a single statement, so a failed one
                ' leaves its row as it was.
                glog.LogEntry(gError, "Error Populating Access db. TxnID:" & qbTran.TxnID & ". " & sSqlCmd & " " & ex.Message, gMyName, False)
                ' TableNameQB labels errors at the charge level, while the child passes use
                ' literal labels. The TxnID is passed as it stands, so it may be Nothing.
                NewError(TableNameQB, "Populating Access", ex.Message, qbTran.TxnID)
                ' commandAccess is declared outside this method and reused by every statement, so
                ' here it refers to the command created most recently. That is the count command
                ' when the existence check failed, and the write command when building or running
                ' the statement failed.
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
            End Try
        Next qbTran

        '--------------------------------------------
        ' ExpenseLineRet table
        If gSupportSubTablesPopulate Then
            ' The child passes start only after every charge has been written. They walk the whole
            ' list again, including charges whose own insert or update failed above, so lines can
            ' be replaced for a charge whose header row was not written.
            For Each qbTran In _creditCardChargeList
                ' A charge with no expense lines gets only the delete, so any expense lines
                ' stored earlier for it are removed from the table.
                If qbTran.expenseLineRetList.Count > 0 Then
                    ' Cancel is checked once per charge that has lines, not between individual
                    ' lines. A long line list therefore runs to the end before a cancel is
                    ' noticed.
                    If gCancel = True Then
                        ' A cancel here keeps the charges already written and the child rows
                        ' already replaced for earlier charges. The item and item-group passes do
                        ' not run.
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If

                    ' This call sits outside the Try, so an exception from it is not caught here.
                    ' It ends the whole method, and the remaining charges and the item and
                    ' item-group passes are not processed.
                    DeleteChildRecordFromDB("expenselineret", qbTran.TxnID)

                    ' The status changes to expense lines only when a charge actually has lines to
                    ' send.
                    RaiseEvent StatusEvent("Sending to database: ExpenseLineRet")
                    ' The child counters restart for every charge, so RecordEvent reports progress
                    ' within one charge's lines, such as 3 of 7, not across the whole run.
                    Dim iChildRecord As Long = 0
                    ' The total is taken before the loop. Because the counter is advanced at the
                    ' top of each Try, the number of RecordEvent calls for this charge matches the
                    ' total even when some lines fail.
                    Dim iTotalChildRecord As Long = qbTran.expenseLineRetList.Count
                    ' keylineitem's type is inferred from the expense line list. Each line is one
                    ' INSERT, so a charge with 7 lines sends 7 statements after its single delete.
                    For Each keylineitem In qbTran.expenseLineRetList
                        Try
                            ' The counter rises before any work is done, so a line that fails
                            ' later is still reported as sent.
                            iChildRecord += 1
                            RaiseEvent RecordEvent(iChildRecord, iTotalChildRecord)

                            ' The lists are reset for each line for the same reason as for each
                            ' charge: they still hold the previous line's columns.
                            sSqlDataFields = ""
                            sSqlParamFieldNames = ""
                            ' Expense lines only ever receive INSERTs in this method. No existence
                            ' check and no UPDATE is made for them.
                            sSqlCmd = "INSERT INTO expenselineret ( "
                            commandAccess = New OleDbCommand
                            With commandAccess
                                .Parameters.Clear()
                                ' TxnLineID is the only fragment without a leading comma. An
                                ' expense line with an empty TxnLineID produces "(
                                ' ,AccountRef_ListID ..." and fails in the Catch below.
                                If keylineitem.TxnLineID <> "" Then
                                    ' TxnLineID is sent as text, as are all reference and custom
                                    ' fields in this table. Only Amount and SeqNum are converted.
                                    .Parameters.AddWithValue("@TxnLineID", keylineitem.TxnLineID)
                                    sSqlDataFields += "TxnLineID"
                                    sSqlParamFieldNames += "@TxnLineID"
                                End If
                                If keylineitem.AccountRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@AccountRef_ListID", keylineitem.AccountRef_ListID)
                                    sSqlDataFields += ",AccountRef_ListID"
                                    sSqlParamFieldNames += ",@AccountRef_ListID"
                                End If
                                If keylineitem.AccountRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@AccountRef_FullName", keylineitem.AccountRef_FullName)
                                    sSqlDataFields += ",AccountRef_FullName"
                                    sSqlParamFieldNames += ",@AccountRef_FullName"
                                End If
                                ' An Amount that Convert.ToDecimal cannot read throws before the
                                ' statement runs, so the line is skipped as a whole and nothing is
                                ' written for it.
                                If keylineitem.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(keylineitem.Amount, Globalization.CultureInfo.InvariantCulture))
                                    sSqlDataFields += ",Amount"
                                    sSqlParamFieldNames += ",@Amount"
                                End If
                                ' The line's memo goes to the bracketed [Memo] column of
                                ' expenselineret and uses the same parameter name as the charge's
                                ' memo.
                                If keylineitem.Memo <> "" Then
                                    .Parameters.AddWithValue("@FooMemo", keylineitem.Memo)
                                    sSqlDataFields += ",[Memo]"
                                    sSqlParamFieldNames += ",@FooMemo"
                                End If
                                ' The customer and class references are separate optional pairs,
                                ' so a line can name a customer without a class, or the reverse.
                                If keylineitem.CustomerRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_ListID", keylineitem.CustomerRef_ListID)
                                    sSqlDataFields += ",CustomerRef_ListID"
                                    sSqlParamFieldNames += ",@CustomerRef_ListID"
                                End If
                                If keylineitem.CustomerRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_FullName", keylineitem.CustomerRef_FullName)
                                    sSqlDataFields += ",CustomerRef_FullName"
                                    sSqlParamFieldNames += ",@CustomerRef_FullName"
                                End If
                                If keylineitem.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", keylineitem.ClassRef_ListID)
                                    sSqlDataFields += ",ClassRef_ListID"
                                    sSqlParamFieldNames += ",@ClassRef_ListID"
                                End If
                                If keylineitem.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", keylineitem.ClassRef_FullName)
                                    sSqlDataFields += ",ClassRef_FullName"
                                    sSqlParamFieldNames += ",@ClassRef_FullName"
                                End If
                                If keylineitem.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", keylineitem.SalesTaxCodeRef_ListID)
                                    sSqlDataFields += ",SalesTaxCodeRef_ListID"
                                    sSqlParamFieldNames += ",@SalesTaxCodeRef_ListID"
                                End If
                                If keylineitem.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", keylineitem.SalesTaxCodeRef_FullName)
                                    sSqlDataFields += ",SalesTaxCodeRef_FullName"
                                    sSqlParamFieldNames += ",@SalesTaxCodeRef_FullName"
                                End If
                                ' BillableStatus is stored as the text received. Nothing here
                                ' checks it against a fixed list of values.
                                If keylineitem.BillableStatus <> "" Then
                                    .Parameters.AddWithValue("@BillableStatus", keylineitem.BillableStatus)
                                    sSqlDataFields += ",BillableStatus"
                                    sSqlParamFieldNames += ",@BillableStatus"
                                End If
                                If keylineitem.SalesRepRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_ListID", keylineitem.SalesRepRef_ListID)
                                    sSqlDataFields += ",SalesRepRef_ListID"
                                    sSqlParamFieldNames += ",@SalesRepRef_ListID"
                                End If
                                If keylineitem.SalesRepRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_FullName", keylineitem.SalesRepRef_FullName)
                                    sSqlDataFields += ",SalesRepRef_FullName"
                                    sSqlParamFieldNames += ",@SalesRepRef_FullName"
                                End If
                                ' The fifteen custom fields are each optional and appended in
                                ' numeric order. A line that fills only CustomField3 and
                                ' CustomField9 gets exactly those two columns, in that order.
                                If keylineitem.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", keylineitem.CustomField1)
                                    sSqlDataFields += ",CustomField1"
                                    sSqlParamFieldNames += ",@CustomField1"
                                End If
                                If keylineitem.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", keylineitem.CustomField2)
                                    sSqlDataFields += ",CustomField2"
                                    sSqlParamFieldNames += ",@CustomField2"
                                End If
                                If keylineitem.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", keylineitem.CustomField3)
                                    sSqlDataFields += ",CustomField3"
                                    sSqlParamFieldNames += ",@CustomField3"
                                End If
                                If keylineitem.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", keylineitem.CustomField4)
                                    sSqlDataFields += ",CustomField4"
                                    sSqlParamFieldNames += ",@CustomField4"
                                End If
                                If keylineitem.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", keylineitem.CustomField5)
                                    sSqlDataFields += ",CustomField5"
                                    sSqlParamFieldNames += ",@CustomField5"
                                End If
                                If keylineitem.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", keylineitem.CustomField6)
                                    sSqlDataFields += ",CustomField6"
                                    sSqlParamFieldNames += ",@CustomField6"
                                End If
                                If keylineitem.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", keylineitem.CustomField7)
                                    sSqlDataFields += ",CustomField7"
                                    sSqlParamFieldNames += ",@CustomField7"
                                End If
                                If keylineitem.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", keylineitem.CustomField8)
                                    sSqlDataFields += ",CustomField8"
                                    sSqlParamFieldNames += ",@CustomField8"
                                End If
                                If keylineitem.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", keylineitem.CustomField9)
                                    sSqlDataFields += ",CustomField9"
                                    sSqlParamFieldNames += ",@CustomField9"
                                End If
                                If keylineitem.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", keylineitem.CustomField10)
                                    sSqlDataFields += ",CustomField10"
                                    sSqlParamFieldNames += ",@CustomField10"
                                End If
                                If keylineitem.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", keylineitem.CustomField11)
                                    sSqlDataFields += ",CustomField11"
                                    sSqlParamFieldNames += ",@CustomField11"
                                End If
                                If keylineitem.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", keylineitem.CustomField12)
                                    sSqlDataFields += ",CustomField12"
                                    sSqlParamFieldNames += ",@CustomField12"
                                End If
                                If keylineitem.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", keylineitem.CustomField13)
                                    sSqlDataFields += ",CustomField13"
                                    sSqlParamFieldNames += ",@CustomField13"
                                End If
                                If keylineitem.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", keylineitem.CustomField14)
                                    sSqlDataFields += ",CustomField14"
                                    sSqlParamFieldNames += ",@CustomField14"
                                End If
                                If keylineitem.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", keylineitem.CustomField15)
                                    sSqlDataFields += ",CustomField15"
                                    sSqlParamFieldNames += ",@CustomField15"
                                End If
                                ' The row gets PARENT_IDKEY only when the line supplies it. The
                                ' charge's TxnID itself is not written to any column of this
                                ' table.
                                If keylineitem.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", keylineitem.PARENT_IDKEY)
                                    sSqlDataFields += ",PARENT_IDKEY"
                                    sSqlParamFieldNames += ",@PARENT_IDKEY"
                                End If
                                ' SeqNum goes through CStr for the emptiness check and must be
                                ' whole-number text for Integer.Parse. A fraction or overflow
                                ' throws, and that line alone is skipped.
                                If CStr(keylineitem.SeqNum) <> "" Then
                                    ' Integer.Parse reads the value as text with the current
                                    ' culture, so " 3 " gives 3.
                                    .Parameters.AddWithValue("@SeqNum", Integer.Parse(keylineitem.SeqNum))
                                    sSqlDataFields += ",SeqNum"
                                    sSqlParamFieldNames += ",@SeqNum"
                                End If
                                ' Example: with TxnLineID, Amount and SeqNum present, the text is
                                ' "INSERT INTO expenselineret ( TxnLineID,Amount,SeqNum ) VALUES (
                                ' @TxnLineID,@Amount,@SeqNum )".
                                sSqlCmd += sSqlDataFields & " ) VALUES ( " & sSqlParamFieldNames & " )"

                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = sSqlCmd
                            End With
                            commandAccess.ExecuteNonQuery()

                            commandAccess.Dispose()
                        Catch ex As Exception
                            ' A failed expense line is logged and recorded by its TxnLineID, and
                            ' the remaining lines of the same charge are still inserted. The
                            ' delete has already run, so a charge can end up with only part of its
                            ' lines.
                            glog.LogEntry(gError, "Error Populating Access db. TxnLineID:" & keylineitem.TxnLineID & ". " & sSqlCmd & " " & ex.Message, gMyName, False)
                            ' The error is labelled "ExpenseLineRet" and keyed by the line's
                            ' TxnLineID, not by the charge's TxnID.
                            NewError("ExpenseLineRet", "Populating Access", ex.Message, keylineitem.TxnLineID)
                            ' This is usually the command for the current line. If a RecordEvent
                            ' handler throws first, it is the command from the previous statement.
                            If commandAccess IsNot Nothing Then commandAccess.Dispose()
                        End Try
                    Next keylineitem
                Else
                    ' A charge with no expense lines reaches this delete with no cancel check, and
                    ' the call is outside any Try.
                    DeleteChildRecordFromDB("expenselineret", qbTran.TxnID)
                End If
            Next qbTran

            '--------------------------------------------
            ' ItemLineRet table
            For Each qbTran In _creditCardChargeList
                ' Item lines get the same treatment as expense lines. Only the delete runs for a
                ' charge with no item lines, the delete is outside the Try, and cancel is checked
                ' once per charge.
                If qbTran.itemLineRetList.Count > 0 Then
                    ' The cancel check comes before the delete, so a cancel noticed here leaves
                    ' this charge's stored item lines untouched.
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If
                    ' Item lines are deleted by the charge's TxnID here. This pass ends before the
                    ' item-group pass starts, so item lines nested under groups are written after
                    ' this delete and are not hit by it.
                    DeleteChildRecordFromDB("itemlineret", qbTran.TxnID)

                    RaiseEvent StatusEvent("Sending to database: ItemLineRet")
                    Dim iChildRecord As Long = 0
                    ' The total counts only this charge's own item lines. Item lines nested in its
                    ' groups are written in the next pass and are not included.
                    Dim iTotalChildRecord As Long = qbTran.itemLineRetList.Count
                    For Each keylineitem In qbTran.itemLineRetList
                        Try
                            iChildRecord += 1
                            RaiseEvent RecordEvent(iChildRecord, iTotalChildRecord)

                            sSqlDataFields = ""
                            sSqlParamFieldNames = ""
                            sSqlCmd = "INSERT INTO itemlineret ( "
                            commandAccess = New OleDbCommand
                            With commandAccess
                                .Parameters.Clear()

                                ' Same rule as the other tables: TxnLineID must be nonempty,
                                ' because every later column fragment starts with a comma.
                                If keylineitem.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", keylineitem.TxnLineID)
                                    sSqlDataFields += "TxnLineID"
                                    sSqlParamFieldNames += "@TxnLineID"
                                End If
                                ' The item reference and the other reference pairs in this table
                                ' follow the separate ListID and FullName rule, so either value
                                ' may be written without the other.
                                If keylineitem.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", keylineitem.ItemRef_ListID)
                                    sSqlDataFields += ",ItemRef_ListID"
                                    sSqlParamFieldNames += ",@ItemRef_ListID"
                                End If
                                If keylineitem.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", keylineitem.ItemRef_FullName)
                                    sSqlDataFields += ",ItemRef_FullName"
                                    sSqlParamFieldNames += ",@ItemRef_FullName"
                                End If
                                If keylineitem.SalesRepRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_ListID", keylineitem.SalesRepRef_ListID)
                                    sSqlDataFields += ",SalesRepRef_ListID"
                                    sSqlParamFieldNames += ",@SalesRepRef_ListID"
                                End If
                                If keylineitem.SalesRepRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_FullName", keylineitem.SalesRepRef_FullName)
                                    sSqlDataFields += ",SalesRepRef_FullName"
                                    sSqlParamFieldNames += ",@SalesRepRef_FullName"
                                End If
                                If keylineitem.InvSiteRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", keylineitem.InvSiteRef_ListID)
                                    sSqlDataFields += ",InvSiteRef_ListID"
                                    sSqlParamFieldNames += ",@InvSiteRef_ListID"
                                End If
                                If keylineitem.InvSiteRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", keylineitem.InvSiteRef_FullName)
                                    sSqlDataFields += ",InvSiteRef_FullName"
                                    sSqlParamFieldNames += ",@InvSiteRef_FullName"
                                End If
                                If keylineitem.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", keylineitem.InvSiteLocRef_ListID)
                                    sSqlDataFields += ",InvSiteLocRef_ListID"
                                    sSqlParamFieldNames += ",@InvSiteLocRef_ListID"
                                End If
                                If keylineitem.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", keylineitem.InvSiteLocRef_FullName)
                                    sSqlDataFields += ",InvSiteLocRef_FullName"
                                    sSqlParamFieldNames += ",@InvSiteLocRef_FullName"
                                End If
                                ' SerialNumber and LotNumber are plain text columns. Both can be
                                ' set on the same line, and nothing here limits a line to one of
                                ' them.
                                If keylineitem.SerialNumber <> "" Then
                                    .Parameters.AddWithValue("@SerialNumber", keylineitem.SerialNumber)
                                    sSqlDataFields += ",SerialNumber"
                                    sSqlParamFieldNames += ",@SerialNumber"
                                End If
                                If keylineitem.LotNumber <> "" Then
                                    .Parameters.AddWithValue("@LotNumber", keylineitem.LotNumber)
                                    sSqlDataFields += ",LotNumber"
                                    sSqlParamFieldNames += ",@LotNumber"
                                End If
                                If keylineitem.Desc <> "" Then
                                    ' Desc is a reserved SQL keyword, so the column must stay
                                    ' bracketed as [Desc]. Without the brackets the INSERT fails
                                    ' to parse.
                                    .Parameters.AddWithValue("@FooDesc", keylineitem.Desc)
                                    sSqlDataFields += ",[Desc]"
                                    sSqlParamFieldNames += ",@FooDesc"
                                End If
                                If keylineitem.Quantity <> "" Then
                                    ' Quantity goes through Convert.ToDecimal with the invariant
                                    ' culture, so text such as 2.5 parses as 2.5 on any machine.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(keylineitem.Quantity, Globalization.CultureInfo.InvariantCulture))
                                    sSqlDataFields += ",Quantity"
                                    sSqlParamFieldNames += ",@Quantity"
                                End If
                                ' UnitOfMeasure and the OverrideUOMSetRef pair are written as
                                ' received. Quantity is not converted to another unit.
                                If keylineitem.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", keylineitem.UnitOfMeasure)
                                    sSqlDataFields += ",UnitOfMeasure"
                                    sSqlParamFieldNames += ",@UnitOfMeasure"
                                End If
                                If keylineitem.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", keylineitem.OverrideUOMSetRef_ListID)
                                    sSqlDataFields += ",OverrideUOMSetRef_ListID"
                                    sSqlParamFieldNames += ",@OverrideUOMSetRef_ListID"
                                End If
                                If keylineitem.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", keylineitem.OverrideUOMSetRef_FullName)
                                    sSqlDataFields += ",OverrideUOMSetRef_FullName"
                                    sSqlParamFieldNames += ",@OverrideUOMSetRef_FullName"
                                End If
                                If keylineitem.Cost <> "" Then
                                    ' Cost follows the same culture rule as Quantity and Amount.
                                    ' Text that cannot be read throws, and only this line is
                                    ' skipped.
                                    .Parameters.AddWithValue("@Cost", Convert.ToDecimal(keylineitem.Cost, Globalization.CultureInfo.InvariantCulture))
                                    sSqlDataFields += ",Cost"
                                    sSqlParamFieldNames += ",@Cost"
                                End If
                                ' Amount is parsed independently of Quantity and Cost. The method
                                ' never multiplies them, so a row can store an Amount that differs
                                ' from Quantity times Cost.
                                If keylineitem.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(keylineitem.Amount, Globalization.CultureInfo.InvariantCulture))
                                    sSqlDataFields += ",Amount"
                                    sSqlParamFieldNames += ",@Amount"
                                End If
                                If keylineitem.CustomerRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_ListID", keylineitem.CustomerRef_ListID)
                                    sSqlDataFields += ",CustomerRef_ListID"
                                    sSqlParamFieldNames += ",@CustomerRef_ListID"
                                End If
                                If keylineitem.CustomerRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_FullName", keylineitem.CustomerRef_FullName)
                                    sSqlDataFields += ",CustomerRef_FullName"
                                    sSqlParamFieldNames += ",@CustomerRef_FullName"
                                End If
                                If keylineitem.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", keylineitem.ClassRef_ListID)
                                    sSqlDataFields += ",ClassRef_ListID"
                                    sSqlParamFieldNames += ",@ClassRef_ListID"
                                End If
                                If keylineitem.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", keylineitem.ClassRef_FullName)
                                    sSqlDataFields += ",ClassRef_FullName"
                                    sSqlParamFieldNames += ",@ClassRef_FullName"
                                End If
                                If keylineitem.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", keylineitem.SalesTaxCodeRef_ListID)
                                    sSqlDataFields += ",SalesTaxCodeRef_ListID"
                                    sSqlParamFieldNames += ",@SalesTaxCodeRef_ListID"
                                End If
                                If keylineitem.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", keylineitem.SalesTaxCodeRef_FullName)
                                    sSqlDataFields += ",SalesTaxCodeRef_FullName"
                                    sSqlParamFieldNames += ",@SalesTaxCodeRef_FullName"
                                End If
                                If keylineitem.BillableStatus <> "" Then
                                    .Parameters.AddWithValue("@BillableStatus", keylineitem.BillableStatus)
                                    sSqlDataFields += ",BillableStatus"
                                    sSqlParamFieldNames += ",@BillableStatus"
                                End If
                                ' LinkedTxnID and LinkedTxnLineID are stored as text. Nothing
                                ' checks that the linked transaction exists locally.
                                If keylineitem.LinkedTxnID <> "" Then
                                    .Parameters.AddWithValue("@LinkedTxnID", keylineitem.LinkedTxnID)
                                    sSqlDataFields += ",LinkedTxnID"
                                    sSqlParamFieldNames += ",@LinkedTxnID"
                                End If
                                If keylineitem.LinkedTxnLineID <> "" Then
                                    .Parameters.AddWithValue("@LinkedTxnLineID", keylineitem.LinkedTxnLineID)
                                    sSqlDataFields += ",LinkedTxnLineID"
                                    sSqlParamFieldNames += ",@LinkedTxnLineID"
                                End If

                                ' These are the same fifteen custom fields as on expense lines, in
                                ' the same order.
                                If keylineitem.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", keylineitem.CustomField1)
                                    sSqlDataFields += ",CustomField1"
                                    sSqlParamFieldNames += ",@CustomField1"
                                End If
                                If keylineitem.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", keylineitem.CustomField2)
                                    sSqlDataFields += ",CustomField2"
                                    sSqlParamFieldNames += ",@CustomField2"
                                End If
                                If keylineitem.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", keylineitem.CustomField3)
                                    sSqlDataFields += ",CustomField3"
                                    sSqlParamFieldNames += ",@CustomField3"
                                End If
                                If keylineitem.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", keylineitem.CustomField4)
                                    sSqlDataFields += ",CustomField4"
                                    sSqlParamFieldNames += ",@CustomField4"
                                End If
                                If keylineitem.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", keylineitem.CustomField5)
                                    sSqlDataFields += ",CustomField5"
                                    sSqlParamFieldNames += ",@CustomField5"
                                End If
                                If keylineitem.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", keylineitem.CustomField6)
                                    sSqlDataFields += ",CustomField6"
                                    sSqlParamFieldNames += ",@CustomField6"
                                End If
                                If keylineitem.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", keylineitem.CustomField7)
                                    sSqlDataFields += ",CustomField7"
                                    sSqlParamFieldNames += ",@CustomField7"
                                End If
                                If keylineitem.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", keylineitem.CustomField8)
                                    sSqlDataFields += ",CustomField8"
                                    sSqlParamFieldNames += ",@CustomField8"
                                End If
                                If keylineitem.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", keylineitem.CustomField9)
                                    sSqlDataFields += ",CustomField9"
                                    sSqlParamFieldNames += ",@CustomField9"
                                End If
                                If keylineitem.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", keylineitem.CustomField10)
                                    sSqlDataFields += ",CustomField10"
                                    sSqlParamFieldNames += ",@CustomField10"
                                End If
                                If keylineitem.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", keylineitem.CustomField11)
                                    sSqlDataFields += ",CustomField11"
                                    sSqlParamFieldNames += ",@CustomField11"
                                End If
                                If keylineitem.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", keylineitem.CustomField12)
                                    sSqlDataFields += ",CustomField12"
                                    sSqlParamFieldNames += ",@CustomField12"
                                End If
                                If keylineitem.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", keylineitem.CustomField13)
                                    sSqlDataFields += ",CustomField13"
                                    sSqlParamFieldNames += ",@CustomField13"
                                End If
                                If keylineitem.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", keylineitem.CustomField14)
                                    sSqlDataFields += ",CustomField14"
                                    sSqlParamFieldNames += ",@CustomField14"
                                End If
                                If keylineitem.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", keylineitem.CustomField15)
                                    sSqlDataFields += ",CustomField15"
                                    sSqlParamFieldNames += ",@CustomField15"
                                End If

                                ' PARENT_IDKEY and GroupPARENT_IDKEY are written independently, so
                                ' a line may carry either, both or neither.
                                If keylineitem.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", keylineitem.PARENT_IDKEY)
                                    sSqlDataFields += ",PARENT_IDKEY"
                                    sSqlParamFieldNames += ",@PARENT_IDKEY"
                                End If
                                ' GroupPARENT_IDKEY is written only when nonempty. Item lines that
                                ' come straight from the charge leave it unset, while item lines
                                ' nested under a group may carry it.
                                If keylineitem.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", keylineitem.GroupPARENT_IDKEY)
                                    sSqlDataFields += ",GroupPARENT_IDKEY"
                                    sSqlParamFieldNames += ",@GroupPARENT_IDKEY"
                                End If
                                ' Same SeqNum rule as for expense lines: a value that
                                ' Integer.Parse rejects skips only this item line.
                                If CStr(keylineitem.SeqNum) <> "" Then
                                    .Parameters.AddWithValue("@SeqNum", Integer.Parse(keylineitem.SeqNum))
                                    sSqlDataFields += ",SeqNum"
                                    sSqlParamFieldNames += ",@SeqNum"
                                End If
                                ' The column order follows the order the parameters were added
                                ' above. Since binding is by position, a new column must be added
                                ' to both lists at the same point.
                                sSqlCmd += sSqlDataFields & " ) VALUES ( " & sSqlParamFieldNames & " )"

                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = sSqlCmd
                            End With
                            commandAccess.ExecuteNonQuery()

                            commandAccess.Dispose()
                        Catch ex As Exception
                            ' The log text names the line's TxnLineID and gives the full SQL with
                            ' placeholders. NewError below receives the label "ItemLineRet".
                            glog.LogEntry(gError, "Error Populating Access db. TxnLineID:" & keylineitem.TxnLineID & ". " & sSqlCmd & " " & ex.Message, gMyName, False)
                            NewError("ItemLineRet", "Populating Access", ex.Message, keylineitem.TxnLineID)
                            If commandAccess IsNot Nothing Then commandAccess.Dispose()
                        End Try
                    Next keylineitem
                Else
                    ' This delete receives the charge's TxnID as it stands, even when it is empty.
                    DeleteChildRecordFromDB("itemlineret", qbTran.TxnID)
                End If
            Next qbTran

            '--------------------------------------------
            ' ItemGroupLineRet table
            For Each qbTran In _creditCardChargeList
                ' This pass runs last, after the item-line pass has already deleted and
                ' re-inserted the charge-level item lines. Reordering the passes would put the
                ' nested item lines written here before that delete.
                If qbTran.itemGroupLineRetList.Count > 0 Then
                    ' This is the same once-per-charge cancel check as in the other passes. Item
                    ' lines already written in the previous pass stay written.
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If
                    ' Group lines are deleted by the charge's TxnID before any group row is
                    ' inserted. A charge with no group lines only has its stored group rows deleted.
                    DeleteChildRecordFromDB("itemgrouplineret", qbTran.TxnID)

                    ' The status text and the NewError label both use "ItemGroupLine", while the
                    ' table written is itemgrouplineret.
                    RaiseEvent StatusEvent("Sending to database: ItemGroupLine")
                    Dim iChildRecord As Long = 0
                    ' The group count drives RecordEvent. With 2 groups of 5 nested lines each,
                    ' listeners see 1 of 2 and then 2 of 2, while 12 rows are written.
                    Dim iTotalChildRecord As Long = qbTran.itemGroupLineRetList.Count
                    ' Each group runs inside one Try: first its own INSERT, then the delete and
                    ' inserts of its nested lines.
                    For Each keylineitem In qbTran.itemGroupLineRetList
                        Try
                            iChildRecord += 1
                            ' Progress is reported per group line only. The nested item lines
                            ' written inside each group raise no RecordEvent.
                            RaiseEvent RecordEvent(iChildRecord, iTotalChildRecord)
                            sSqlDataFields = ""
                            sSqlParamFieldNames = ""
                            sSqlCmd = "INSERT INTO itemgrouplineret ( "
                            commandAccess = New OleDbCommand
                            With commandAccess
                                .Parameters.Clear()
                                ' TxnLineID must be nonempty here too. Otherwise the column list
                                ' starts with a comma, the INSERT fails, and the group's nested
                                ' lines below are never written.
                                If keylineitem.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", keylineitem.TxnLineID)
                                    sSqlDataFields += "TxnLineID"
                                    sSqlParamFieldNames += "@TxnLineID"
                                End If
                                ' The group row stores both the item reference and the item-group
                                ' reference, and each pair is optional.
                                If keylineitem.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", keylineitem.ItemRef_ListID)
                                    sSqlDataFields += ",ItemRef_ListID"
                                    sSqlParamFieldNames += ",@ItemRef_ListID"
                                End If
                                If keylineitem.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", keylineitem.ItemRef_FullName)
                                    sSqlDataFields += ",ItemRef_FullName"
                                    sSqlParamFieldNames += ",@ItemRef_FullName"
                                End If

                                If keylineitem.ItemGroupRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", keylineitem.ItemGroupRef_ListID)
                                    sSqlDataFields += ",ItemGroupRef_ListID"
                                    sSqlParamFieldNames += ",@ItemGroupRef_ListID"
                                End If
                                If keylineitem.ItemGroupRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", keylineitem.ItemGroupRef_FullName)
                                    sSqlDataFields += ",ItemGroupRef_FullName"
                                    sSqlParamFieldNames += ",@ItemGroupRef_FullName"
                                End If
                                ' The group's Desc goes to the bracketed [Desc] column, as on item
                                ' lines.
                                If keylineitem.Desc <> "" Then
                                    .Parameters.AddWithValue("@FooDesc", keylineitem.Desc)
                                    sSqlDataFields += ",[Desc]"
                                    sSqlParamFieldNames += ",@FooDesc"
                                End If
                                ' The group's Quantity is read with the invariant culture, as on
                                ' item lines.
                                If keylineitem.Quantity <> "" Then
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(keylineitem.Quantity, Globalization.CultureInfo.InvariantCulture))
                                    sSqlDataFields += ",Quantity"
                                    sSqlParamFieldNames += ",@Quantity"
                                End If
                                If keylineitem.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", keylineitem.UnitOfMeasure)
                                    sSqlDataFields += ",UnitOfMeasure"
                                    sSqlParamFieldNames += ",@UnitOfMeasure"
                                End If
                                If keylineitem.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", keylineitem.OverrideUOMSetRef_ListID)
                                    sSqlDataFields += ",OverrideUOMSetRef_ListID"
                                    sSqlParamFieldNames += ",@OverrideUOMSetRef_ListID"
                                End If
                                If keylineitem.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", keylineitem.OverrideUOMSetRef_FullName)
                                    sSqlDataFields += ",OverrideUOMSetRef_FullName"
                                    sSqlParamFieldNames += ",@OverrideUOMSetRef_FullName"
                                End If
                                If keylineitem.TotalAmount <> "" Then
                                    ' TotalAmount is parsed with the invariant culture like the
                                    ' other decimals. A failure skips the group row and all of its
                                    ' nested lines.
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(keylineitem.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                                    sSqlDataFields += ",TotalAmount"
                                    sSqlParamFieldNames += ",@TotalAmount"
                                End If
                                If keylineitem.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", keylineitem.CustomField1)
                                    sSqlDataFields += ",CustomField1"
                                    sSqlParamFieldNames += ",@CustomField1"
                                End If
                                If keylineitem.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", keylineitem.CustomField2)
                                    sSqlDataFields += ",CustomField2"
                                    sSqlParamFieldNames += ",@CustomField2"
                                End If
                                If keylineitem.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", keylineitem.CustomField3)
                                    sSqlDataFields += ",CustomField3"
                                    sSqlParamFieldNames += ",@CustomField3"
                                End If
                                If keylineitem.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", keylineitem.CustomField4)
                                    sSqlDataFields += ",CustomField4"
                                    sSqlParamFieldNames += ",@CustomField4"
                                End If
                                If keylineitem.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", keylineitem.CustomField5)
                                    sSqlDataFields += ",CustomField5"
                                    sSqlParamFieldNames += ",@CustomField5"
                                End If
                                If keylineitem.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", keylineitem.CustomField6)
                                    sSqlDataFields += ",CustomField6"
                                    sSqlParamFieldNames += ",@CustomField6"
                                End If
                                If keylineitem.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", keylineitem.CustomField7)
                                    sSqlDataFields += ",CustomField7"
                                    sSqlParamFieldNames += ",@CustomField7"
                                End If
                                If keylineitem.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", keylineitem.CustomField8)
                                    sSqlDataFields += ",CustomField8"
                                    sSqlParamFieldNames += ",@CustomField8"
                                End If
                                If keylineitem.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", keylineitem.CustomField9)
                                    sSqlDataFields += ",CustomField9"
                                    sSqlParamFieldNames += ",@CustomField9"
                                End If
                                If keylineitem.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", keylineitem.CustomField10)
                                    sSqlDataFields += ",CustomField10"
                                    sSqlParamFieldNames += ",@CustomField10"
                                End If
                                If keylineitem.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", keylineitem.CustomField11)
                                    sSqlDataFields += ",CustomField11"
                                    sSqlParamFieldNames += ",@CustomField11"
                                End If
                                If keylineitem.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", keylineitem.CustomField12)
                                    sSqlDataFields += ",CustomField12"
                                    sSqlParamFieldNames += ",@CustomField12"
                                End If
                                If keylineitem.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", keylineitem.CustomField13)
                                    sSqlDataFields += ",CustomField13"
                                    sSqlParamFieldNames += ",@CustomField13"
                                End If
                                If keylineitem.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", keylineitem.CustomField14)
                                    sSqlDataFields += ",CustomField14"
                                    sSqlParamFieldNames += ",@CustomField14"
                                End If
                                If keylineitem.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", keylineitem.CustomField15)
                                    sSqlDataFields += ",CustomField15"
                                    sSqlParamFieldNames += ",@CustomField15"
                                End If

                                If keylineitem.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", keylineitem.PARENT_IDKEY)
                                    sSqlDataFields += ",PARENT_IDKEY"
                                    sSqlParamFieldNames += ",@PARENT_IDKEY"
                                End If
                                ' A SeqNum that Integer.Parse rejects throws before the group
                                ' INSERT. Neither the group row nor any of its nested lines is
                                ' written, and the nested delete does not run either.
                                If CStr(keylineitem.SeqNum) <> "" Then
                                    .Parameters.AddWithValue("@SeqNum", Integer.Parse(keylineitem.SeqNum))
                                    sSqlDataFields += ",SeqNum"
                                    sSqlParamFieldNames += ",@SeqNum"
                                End If
                                ' Example: with TxnLineID, ItemGroupRef_ListID and TotalAmount
                                ' present, the text is "INSERT INTO itemgrouplineret (
                                ' TxnLineID,ItemGroupRef_ListID,TotalAmount ) VALUES (
                                ' @TxnLineID,@ItemGroupRef_ListID,@TotalAmount )".
                                sSqlCmd += sSqlDataFields & " ) VALUES ( " & sSqlParamFieldNames & " )"

                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = sSqlCmd
                            End With
                            ' The group INSERT must succeed before the nested delete and inserts
                            ' run. If it fails, control jumps to the Catch, and no itemlineret
                            ' delete keyed by this group's TxnLineID runs.
                            commandAccess.ExecuteNonQuery()

                            ' The group command is disposed before commandAccess is reused for the
                            ' nested lines, so the Catch below only ever disposes the most recent
                            ' command.
                            commandAccess.Dispose()


                            ' ItemLineRet table
                            DeleteChildRecordFromDB("itemlineret", keylineitem.TxnLineID)

                            ' The nested item lines are keyed by the group line's TxnLineID, not
                            ' the charge's TxnID. Their delete and inserts run inside the group's
                            ' Try, so one failing nested line stops the rest of that group's
                            ' nested lines. The error is then reported under the group's
                            ' TxnLineID.
                            For Each nestlineitem In keylineitem.itemLineRetList

                                ' The lists are reset for each nested line because they still hold
                                ' the group's columns or those of the previous nested line.
                                sSqlDataFields = ""
                                sSqlParamFieldNames = ""
                                ' Nested lines go into the same itemlineret table as the
                                ' charge-level item lines from the previous pass. The two kinds
                                ' differ only in the field values each line carries.
                                sSqlCmd = "INSERT INTO itemlineret ( "
                                commandAccess = New OleDbCommand
                                With commandAccess
                                    .Parameters.Clear()

                                    ' The nested inserts follow the same column rules as the
                                    ' charge-level item lines, and TxnLineID must be nonempty for
                                    ' the column list to parse.
                                    If nestlineitem.TxnLineID <> "" Then
                                        .Parameters.AddWithValue("@TxnLineID", nestlineitem.TxnLineID)
                                        sSqlDataFields += "TxnLineID"
                                        sSqlParamFieldNames += "@TxnLineID"
                                    End If
                                    If nestlineitem.ItemRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_ListID", nestlineitem.ItemRef_ListID)
                                        sSqlDataFields += ",ItemRef_ListID"
                                        sSqlParamFieldNames += ",@ItemRef_ListID"
                                    End If
                                    If nestlineitem.ItemRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", nestlineitem.ItemRef_FullName)
                                        sSqlDataFields += ",ItemRef_FullName"
                                        sSqlParamFieldNames += ",@ItemRef_FullName"
                                    End If
                                    If nestlineitem.SalesRepRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesRepRef_ListID", nestlineitem.SalesRepRef_ListID)
                                        sSqlDataFields += ",SalesRepRef_ListID"
                                        sSqlParamFieldNames += ",@SalesRepRef_ListID"
                                    End If
                                    If nestlineitem.SalesRepRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesRepRef_FullName", nestlineitem.SalesRepRef_FullName)
                                        sSqlDataFields += ",SalesRepRef_FullName"
                                        sSqlParamFieldNames += ",@SalesRepRef_FullName"
                                    End If
                                    If nestlineitem.InvSiteRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_ListID", nestlineitem.InvSiteRef_ListID)
                                        sSqlDataFields += ",InvSiteRef_ListID"
                                        sSqlParamFieldNames += ",@InvSiteRef_ListID"
                                    End If
                                    If nestlineitem.InvSiteRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_FullName", nestlineitem.InvSiteRef_FullName)
                                        sSqlDataFields += ",InvSiteRef_FullName"
                                        sSqlParamFieldNames += ",@InvSiteRef_FullName"
                                    End If
                                    If nestlineitem.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", nestlineitem.InvSiteLocRef_ListID)
                                        sSqlDataFields += ",InvSiteLocRef_ListID"
                                        sSqlParamFieldNames += ",@InvSiteLocRef_ListID"
                                    End If
                                    If nestlineitem.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", nestlineitem.InvSiteLocRef_FullName)
                                        sSqlDataFields += ",InvSiteLocRef_FullName"
                                        sSqlParamFieldNames += ",@InvSiteLocRef_FullName"
                                    End If
                                    If nestlineitem.SerialNumber <> "" Then
                                        .Parameters.AddWithValue("@SerialNumber", nestlineitem.SerialNumber)
                                        sSqlDataFields += ",SerialNumber"
                                        sSqlParamFieldNames += ",@SerialNumber"
                                    End If
                                    If nestlineitem.LotNumber <> "" Then
                                        .Parameters.AddWithValue("@LotNumber", nestlineitem.LotNumber)
                                        sSqlDataFields += ",LotNumber"
                                        sSqlParamFieldNames += ",@LotNumber"
                                    End If
                                    If nestlineitem.Desc <> "" Then
                                        .Parameters.AddWithValue("@FooDesc", nestlineitem.Desc)
                                        sSqlDataFields += ",[Desc]"
                                        sSqlParamFieldNames += ",@FooDesc"
                                    End If
                                    ' Quantity, Cost and Amount of nested lines are parsed with
                                    ' the invariant culture. A failure in any of them ends the
                                    ' nested loop for this group.
                                    If nestlineitem.Quantity <> "" Then
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(nestlineitem.Quantity, Globalization.CultureInfo.InvariantCulture))
                                        sSqlDataFields += ",Quantity"
                                        sSqlParamFieldNames += ",@Quantity"
                                    End If
                                    If nestlineitem.UnitOfMeasure <> "" Then
                                        .Parameters.AddWithValue("@UnitOfMeasure", nestlineitem.UnitOfMeasure)
                                        sSqlDataFields += ",UnitOfMeasure"
                                        sSqlParamFieldNames += ",@UnitOfMeasure"
                                    End If
                                    If nestlineitem.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", nestlineitem.OverrideUOMSetRef_ListID)
                                        sSqlDataFields += ",OverrideUOMSetRef_ListID"
                                        sSqlParamFieldNames += ",@OverrideUOMSetRef_ListID"
                                    End If
                                    If nestlineitem.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", nestlineitem.OverrideUOMSetRef_FullName)
                                        sSqlDataFields += ",OverrideUOMSetRef_FullName"
                                        sSqlParamFieldNames += ",@OverrideUOMSetRef_FullName"
                                    End If
                                    If nestlineitem.Cost <> "" Then
                                        .Parameters.AddWithValue("@Cost", Convert.ToDecimal(nestlineitem.Cost, Globalization.CultureInfo.InvariantCulture))
                                        sSqlDataFields += ",Cost"
                                        sSqlParamFieldNames += ",@Cost"
                                    End If
                                    If nestlineitem.Amount <> "" Then
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(nestlineitem.Amount, Globalization.CultureInfo.InvariantCulture))
                                        sSqlDataFields += ",Amount"
                                        sSqlParamFieldNames += ",@Amount"
                                    End If
                                    If nestlineitem.CustomerRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@CustomerRef_ListID", nestlineitem.CustomerRef_ListID)
                                        sSqlDataFields += ",CustomerRef_ListID"
                                        sSqlParamFieldNames += ",@CustomerRef_ListID"
                                    End If
                                    If nestlineitem.CustomerRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@CustomerRef_FullName", nestlineitem.CustomerRef_FullName)
                                        sSqlDataFields += ",CustomerRef_FullName"
                                        sSqlParamFieldNames += ",@CustomerRef_FullName"
                                    End If
                                    If nestlineitem.ClassRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", nestlineitem.ClassRef_ListID)
                                        sSqlDataFields += ",ClassRef_ListID"
                                        sSqlParamFieldNames += ",@ClassRef_ListID"
                                    End If
                                    If nestlineitem.ClassRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", nestlineitem.ClassRef_FullName)
                                        sSqlDataFields += ",ClassRef_FullName"
                                        sSqlParamFieldNames += ",@ClassRef_FullName"
                                    End If
                                    If nestlineitem.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", nestlineitem.SalesTaxCodeRef_ListID)
                                        sSqlDataFields += ",SalesTaxCodeRef_ListID"
                                        sSqlParamFieldNames += ",@SalesTaxCodeRef_ListID"
                                    End If
                                    If nestlineitem.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", nestlineitem.SalesTaxCodeRef_FullName)
                                        sSqlDataFields += ",SalesTaxCodeRef_FullName"
                                        sSqlParamFieldNames += ",@SalesTaxCodeRef_FullName"
                                    End If
                                    If nestlineitem.BillableStatus <> "" Then
                                        .Parameters.AddWithValue("@BillableStatus", nestlineitem.BillableStatus)
                                        sSqlDataFields += ",BillableStatus"
                                        sSqlParamFieldNames += ",@BillableStatus"
                                    End If
                                    If nestlineitem.LinkedTxnID <> "" Then
                                        .Parameters.AddWithValue("@LinkedTxnID", nestlineitem.LinkedTxnID)
                                        sSqlDataFields += ",LinkedTxnID"
                                        sSqlParamFieldNames += ",@LinkedTxnID"
                                    End If
                                    If nestlineitem.LinkedTxnLineID <> "" Then
                                        .Parameters.AddWithValue("@LinkedTxnLineID", nestlineitem.LinkedTxnLineID)
                                        sSqlDataFields += ",LinkedTxnLineID"
                                        sSqlParamFieldNames += ",@LinkedTxnLineID"
                                    End If

                                    If nestlineitem.CustomField1 <> "" Then
                                        .Parameters.AddWithValue("@CustomField1", nestlineitem.CustomField1)
                                        sSqlDataFields += ",CustomField1"
                                        sSqlParamFieldNames += ",@CustomField1"
                                    End If
                                    If nestlineitem.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@CustomField2", nestlineitem.CustomField2)
                                        sSqlDataFields += ",CustomField2"
                                        sSqlParamFieldNames += ",@CustomField2"
                                    End If
                                    If nestlineitem.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@CustomField3", nestlineitem.CustomField3)
                                        sSqlDataFields += ",CustomField3"
                                        sSqlParamFieldNames += ",@CustomField3"
                                    End If
                                    If nestlineitem.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@CustomField4", nestlineitem.CustomField4)
                                        sSqlDataFields += ",CustomField4"
                                        sSqlParamFieldNames += ",@CustomField4"
                                    End If
                                    If nestlineitem.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@CustomField5", nestlineitem.CustomField5)
                                        sSqlDataFields += ",CustomField5"
                                        sSqlParamFieldNames += ",@CustomField5"
                                    End If
                                    If nestlineitem.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@CustomField6", nestlineitem.CustomField6)
                                        sSqlDataFields += ",CustomField6"
                                        sSqlParamFieldNames += ",@CustomField6"
                                    End If
                                    If nestlineitem.CustomField7 <> "" Then
                                        .Parameters.AddWithValue("@CustomField7", nestlineitem.CustomField7)
                                        sSqlDataFields += ",CustomField7"
                                        sSqlParamFieldNames += ",@CustomField7"
                                    End If
                                    If nestlineitem.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@CustomField8", nestlineitem.CustomField8)
                                        sSqlDataFields += ",CustomField8"
                                        sSqlParamFieldNames += ",@CustomField8"
                                    End If
                                    If nestlineitem.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@CustomField9", nestlineitem.CustomField9)
                                        sSqlDataFields += ",CustomField9"
                                        sSqlParamFieldNames += ",@CustomField9"
                                    End If
                                    If nestlineitem.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@CustomField10", nestlineitem.CustomField10)
                                        sSqlDataFields += ",CustomField10"
                                        sSqlParamFieldNames += ",@CustomField10"
                                    End If
                                    If nestlineitem.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@CustomField11", nestlineitem.CustomField11)
                                        sSqlDataFields += ",CustomField11"
                                        sSqlParamFieldNames += ",@CustomField11"
                                    End If
                                    If nestlineitem.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@CustomField12", nestlineitem.CustomField12)
                                        sSqlDataFields += ",CustomField12"
                                        sSqlParamFieldNames += ",@CustomField12"
                                    End If
                                    If nestlineitem.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@CustomField13", nestlineitem.CustomField13)
                                        sSqlDataFields += ",CustomField13"
                                        sSqlParamFieldNames += ",@CustomField13"
                                    End If
                                    If nestlineitem.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@CustomField14", nestlineitem.CustomField14)
                                        sSqlDataFields += ",CustomField14"
                                        sSqlParamFieldNames += ",@CustomField14"
                                    End If
                                    If nestlineitem.CustomField15 <> "" Then
                                        .Parameters.AddWithValue("@CustomField15", nestlineitem.CustomField15)
                                        sSqlDataFields += ",CustomField15"
                                        sSqlParamFieldNames += ",@CustomField15"
                                    End If

                                    ' PARENT_IDKEY on a nested line comes from the line itself, as
                                    ' on charge-level item lines.
                                    If nestlineitem.PARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", nestlineitem.PARENT_IDKEY)
                                        sSqlDataFields += ",PARENT_IDKEY"
                                        sSqlParamFieldNames += ",@PARENT_IDKEY"
                                    End If
                                    ' GroupPARENT_IDKEY is written from the nested line's own
                                    ' value. The method does not copy the group's TxnLineID into
                                    ' it.
                                    If nestlineitem.GroupPARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", nestlineitem.GroupPARENT_IDKEY)
                                        sSqlDataFields += ",GroupPARENT_IDKEY"
                                        sSqlParamFieldNames += ",@GroupPARENT_IDKEY"
                                    End If

                                    ' Same SeqNum rule as above, but here a parse failure also
                                    ' abandons the group's remaining nested lines, because the
                                    ' Catch is outside this loop.
                                    If CStr(nestlineitem.SeqNum) <> "" Then
                                        .Parameters.AddWithValue("@SeqNum", Integer.Parse(nestlineitem.SeqNum))
                                        sSqlDataFields += ",SeqNum"
                                        sSqlParamFieldNames += ",@SeqNum"
                                    End If
                                    ' Example: with TxnLineID, ItemRef_ListID and
                                    ' GroupPARENT_IDKEY present, the text is "INSERT INTO
                                    ' itemlineret ( TxnLineID,ItemRef_ListID,GroupPARENT_IDKEY )
                                    ' VALUES ( @TxnLineID,@ItemRef_ListID,@GroupPARENT_IDKEY )".
                                    sSqlCmd += sSqlDataFields & " ) VALUES ( " & sSqlParamFieldNames & " )"

                                    .Connection = oConnAccess
                                    .CommandType = CommandType.Text
                                    .CommandText = sSqlCmd
                                End With
                                ' Each nested INSERT runs on its own. A failure at the third of
                                ' five nested lines leaves the group row and the first two nested
                                ' rows written, and the last two are never sent.
                                commandAccess.ExecuteNonQuery()

                                ' Each nested command is disposed inside the loop, so only a
                                ' failing nested command is left for the Catch to dispose.
                                commandAccess.Dispose()
                            Next

                        Catch ex As Exception
                            ' sSqlCmd holds the last statement built, which may be a nested
                            ' item-line INSERT rather than the group INSERT. The logged SQL
                            ' therefore shows the statement that failed, while the ID shown is
                            ' always the group's TxnLineID.
                            glog.LogEntry(gError, "Error Populating Access db. TxnLineID:" & keylineitem.TxnLineID & ". " & sSqlCmd & " " & ex.Message, gMyName, False)
                            ' The label "ItemGroupLine" is used for failures of both the group row
                            ' and its nested lines.
                            NewError("ItemGroupLine", "Populating Access", ex.Message, keylineitem.TxnLineID)
                            If commandAccess IsNot Nothing Then commandAccess.Dispose()
                        End Try
                    Next keylineitem
                Else
                    ' A charge with no group lines gets only this delete. No itemlineret delete
                    ' keyed by a group TxnLineID runs for it.
                    DeleteChildRecordFromDB("itemgrouplineret", qbTran.TxnID)
                End If
            Next qbTran
        End If
    End Sub

#End Region


End Class
