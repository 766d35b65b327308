Option Strict Off
Option Explicit On

Imports DataTable = System.Data.DataTable
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Imports SDKDatabase

Partial Public Class CreditCardCredits

#Region "Populate stable"
    ''' <summary>
    ''' Writes each credit card credit in the list to MySQL in separate passes. The first pass
    ''' updates or inserts every parent row. When gSupportSubTablesPopulate is True, three more
    ''' passes follow over the whole list, one table at a time: expense lines, then item lines, then
    ''' item-group lines with their nested item lines. Every record runs inside its own Try, so a
    ''' failing record is logged and the loop moves on. Cancellation ends the method at once, and
    ''' rows already written stay; only one record's child rows of one pass (their delete and
    ''' inserts) run in a database transaction. All commands use the shared oConnMySQL, which must
    ''' already be open, because MySqlCommand cannot execute on a closed connection.
    ''' </summary>
    Private Sub MySQLServerPopulate(ByVal _CreditCardCreditList As List(Of CreditCardCredit))
        ' sql, subsql1 and subsql2 live for the whole method and are rebuilt for each statement.
        ' Each Catch logs whatever sql last held. For a failing insert or update, that is the
        ' statement text without its parameter values.
        Dim sql As String = ""
        ' Collects the column names of the INSERT being built. Each name after the first carries a
        ' leading comma. It is emptied before every INSERT in every pass, so no column from an
        ' earlier record or line is carried into the next statement.
        Dim subsql1 As String = ""
        ' Collects the @placeholders that match subsql1 entry for entry. The two strings are only
        ' joined around " ) VALUES ( " once every field of the current record or line has been
        ' checked.
        Dim subsql2 As String = ""
        ' Holds the boxed result of ExecuteScalar. MySQL returns COUNT(*) as a 64-bit integer, and
        ' with Option Strict Off the comparison with 0 below is late-bound.
        Dim RecordCount As Object = 0

#Region "parent table"
        ' Each record has its own Try, so one record that fails to convert or to execute does not
        ' stop the rest of the list.
        For Each _CreditCardCredit As CreditCardCredit In _CreditCardCreditList
            ' The Try covers the status events, the cancel check, the existence query and the
            ' write. A failure in any of them is logged against this record's TxnID, and the loop
            ' goes on to the next record.
            Try
                ' Raised once per parent record, before any database work. A listener therefore
                ' sees it even for a record that later fails or is stopped by cancellation.
                RaiseEvent StatusEvent("Sending to database: CreditCardCredit")
                ' Progress is reported before the cancel check. The record at which cancellation
                ' is seen has therefore already been counted in gRecordSent and shown through
                ' RecordEvent.
                gRecordSent += 1
                ' This method never resets gRecordSent, so the count continues from whatever it
                ' held on entry. It rises for records that later fail as well as for those that
                ' are written. gtotalRecord is only read here.
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' Cancelling here leaves every earlier parent row written and skips all child
                ' tables, because the child passes only start after this loop has finished.
                If gCancel = True Then
                    ' CancelEvent is the only signal of the stop. The method returns normally and
                    ' reports nothing else to its caller.
                    RaiseEvent CancelEvent()
                    ' Exit Sub inside the Try skips the Catch. The previous record's command has
                    ' already been disposed, and none exists yet for this record, so nothing built
                    ' by this loop is left undisposed.
                    Exit Sub
                End If

                'Check if record exist 
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    ' Existence is decided by TxnID alone. Any count above 0 leads to an update,
                    ' even if duplicate TxnID rows exist.
                    sql = "SELECT COUNT(*) FROM creditcardcredit WHERE TxnID = @TxnID"
                    ' A new command is created for every record, so the existence check never
                    ' reuses a parameter from the previous record.
                    commandMySQL = New MySqlCommand(sql, oConnMySQL)
                    ' A TxnID of Nothing is sent as an empty string, so the parameter always
                    ' carries a value.
                    commandMySQL.Parameters.AddWithValue("@TxnID", If(_CreditCardCredit.TxnID, ""))
                    ' COUNT(*) always returns exactly one row, so for this query ExecuteScalar
                    ' yields a number, 0 when nothing matches, and never Nothing. If the query
                    ' throws, the Catch skips the record before any update or insert is attempted.
                    RecordCount = commandMySQL.ExecuteScalar
                    ' Disposed at once, so the shared commandMySQL field is free for the UPDATE or
                    ' INSERT command built next.
                    commandMySQL.Dispose()
                End If

                ' For example, a TxnID stored twice gives a count of 2. The UPDATE below then
                ' rewrites both rows, since its WHERE clause matches every row with that TxnID.
                If RecordCount > 0 Then
                    'Do Update 
                    sql = "UPDATE creditcardcredit Set "
                    ' The SET list holds only fields that carry text. A field that is Nothing or
                    ' empty is left out, so its stored value is kept rather than cleared. In VB, a
                    ' string that is Nothing compares equal to "", so both cases fail the <> ""
                    ' test.
                    commandMySQL = New MySqlCommand
                    ' The command starts with no connection and no text. Connection, CommandType
                    ' and CommandText are assigned only after every SET item and the WHERE clause
                    ' are in place.
                    With commandMySQL
                        .Parameters.Clear()
                        ' TimeCreated is the only SET item appended without a leading comma. Every
                        ' later item brings its own comma, so when TimeCreated is empty the text
                        ' has a stray comma that the Replace below removes.
                        If _CreditCardCredit.TimeCreated <> "" Then
                            ' Date text is converted before binding, so AddWithValue types the
                            ' parameter as DateTime. Text that does not parse as a date in the
                            ' current culture throws, and the Catch skips the record.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_CreditCardCredit.TimeCreated))
                            sql += "TimeCreated=@TimeCreated"
                        End If
                        If _CreditCardCredit.TimeModified <> "" Then
                            ' Parsed in the current culture, as TimeCreated is. Text that carries
                            ' a UTC offset is converted to the machine's local time before
                            ' binding, so the stored value can differ from the clock time written
                            ' in the text.
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_CreditCardCredit.TimeModified))
                            sql += ",TimeModified=@TimeModified"
                        End If
                        If _CreditCardCredit.EditSequence <> "" Then
                            ' EditSequence is stored as the text it came in as, with no
                            ' conversion.
                            .Parameters.AddWithValue("@EditSequence", _CreditCardCredit.EditSequence)
                            sql += ",EditSequence=@EditSequence"
                        End If
                        ' Int32.Parse also accepts surrounding spaces and a leading sign. " 42 "
                        ' is stored as 42 and "-1" as -1, while "1,000" throws because the Integer
                        ' number style allows no group separator.
                        If _CreditCardCredit.TxnNumber <> "" Then
                            ' Int32.Parse accepts only whole numbers in Int32 range. Text such as
                            ' "12.0", or a value above 2147483647, throws and the record is
                            ' skipped.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(_CreditCardCredit.TxnNumber))
                            sql += ",TxnNumber=@TxnNumber"
                        End If
                        ' Each ListID and FullName pair is tested separately, so either half can
                        ' be written without the other. For example, a record with a new
                        ' AccountRef_ListID and an empty AccountRef_FullName updates only the
                        ' ListID column and leaves the stored FullName beside it.
                        If _CreditCardCredit.AccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@AccountRef_ListID", _CreditCardCredit.AccountRef_ListID)
                            sql += ",AccountRef_ListID=@AccountRef_ListID"
                        End If
                        If _CreditCardCredit.AccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@AccountRef_FullName", _CreditCardCredit.AccountRef_FullName)
                            sql += ",AccountRef_FullName=@AccountRef_FullName"
                        End If
                        If _CreditCardCredit.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", _CreditCardCredit.PayeeEntityRef_ListID)
                            sql += ",PayeeEntityRef_ListID=@PayeeEntityRef_ListID"
                        End If
                        If _CreditCardCredit.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", _CreditCardCredit.PayeeEntityRef_FullName)
                            sql += ",PayeeEntityRef_FullName=@PayeeEntityRef_FullName"
                        End If
                        If _CreditCardCredit.TxnDate <> "" Then
                            ' TxnDate goes through the same current-culture parse as the
                            ' timestamps. A date with no time part is bound as midnight of that
                            ' day.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_CreditCardCredit.TxnDate))
                            sql += ",TxnDate=@TxnDate"
                        End If
                        ' With InvariantCulture, "." is the decimal point and "," a group
                        ' separator, whatever the machine's locale. "1,234.50" becomes 1234.50, a
                        ' comma-decimal text such as "12,5" becomes 125, and a leading minus sign
                        ' is kept.
                        If _CreditCardCredit.Amount <> "" Then
                            ' Amounts are bound as Decimal, which keeps cents exact. For example,
                            ' "19.99" is sent as 19.99 rather than as the nearest binary double.
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_CreditCardCredit.Amount, System.Globalization.CultureInfo.InvariantCulture))
                            sql += ",Amount=@Amount"
                        End If
                        If _CreditCardCredit.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", _CreditCardCredit.CurrencyRef_ListID)
                            sql += ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If
                        If _CreditCardCredit.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", _CreditCardCredit.CurrencyRef_FullName)
                            sql += ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If
                        If _CreditCardCredit.ExchangeRate <> "" Then
                            ' ExchangeRate is bound as Decimal as well, so a rate such as 1.2345
                            ' keeps every digit it was given.
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(_CreditCardCredit.ExchangeRate, System.Globalization.CultureInfo.InvariantCulture))
                            sql += ",ExchangeRate=@ExchangeRate"
                        End If

                        ' Uses the same invariant Decimal parse as Amount, so the two columns read
                        ' separators identically.
                        If _CreditCardCredit.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(_CreditCardCredit.AmountInHomeCurrency, System.Globalization.CultureInfo.InvariantCulture))
                            sql += ",AmountInHomeCurrency=@AmountInHomeCurrency"
                        End If

                        ' RefNumber is bound as the text itself, so "0042" reaches the server as
                        ' "0042" and not as 42. TxnNumber above, by contrast, is parsed to an
                        ' integer.
                        If _CreditCardCredit.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", _CreditCardCredit.RefNumber)
                            sql += ",RefNumber=@RefNumber"
                        End If
                        ' The memo is sent as a parameter value, so an apostrophe in text such as
                        ' "client's refund" needs no escaping in the statement.
                        If _CreditCardCredit.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", _CreditCardCredit.Memo)
                            sql += ",Memo=@Memo"
                        End If
                        If _CreditCardCredit.IsTaxIncluded <> "" Then
                            ' Convert.ToBoolean on text accepts only "True" or "False", in any
                            ' letter case. Text such as "1" or "Y" throws and the record is
                            ' skipped.
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(_CreditCardCredit.IsTaxIncluded))
                            sql += ",IsTaxIncluded=@IsTaxIncluded"
                        End If
                        If _CreditCardCredit.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", _CreditCardCredit.SalesTaxCodeRef_ListID)
                            sql += ",SalesTaxCodeRef_ListID=@SalesTaxCodeRef_ListID"
                        End If
                        If _CreditCardCredit.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", _CreditCardCredit.SalesTaxCodeRef_FullName)
                            sql += ",SalesTaxCodeRef_FullName=@SalesTaxCodeRef_FullName"
                        End If
                        If _CreditCardCredit.ExternalGUID <> "" Then
                            ' ExternalGUID is stored as text, with no check of its format.
                            .Parameters.AddWithValue("@ExternalGUID", _CreditCardCredit.ExternalGUID)
                            sql += ",ExternalGUID=@ExternalGUID"
                        End If
                        ' Every update writes an empty string to LSData, whatever it held before.
                        ' The insert below never names this column.
                        .Parameters.AddWithValue("@LSData", "")
                        sql += ",LSData=@LSData"
                        ' UserData is set only when it has text, so an update never clears a
                        ' stored value with an empty one.
                        If _CreditCardCredit.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _CreditCardCredit.UserData)
                            sql += ",UserData=@UserData"
                        End If
                        ' The WHERE clause must remain the last piece appended, after every SET
                        ' item, or the statement text will not parse.
                        .Parameters.AddWithValue("@TxnID", If(_CreditCardCredit.TxnID, ""))
                        ' The key is bound through If(TxnID, ""), as in the existence check. A
                        ' TxnID of Nothing therefore targets rows whose TxnID is an empty string,
                        ' which are the rows the count was taken on.
                        sql += " WHERE TxnID=@TxnID"
                        ' For example, with TimeCreated empty and Memo set, the text begins
                        ' "UPDATE creditcardcredit Set ,Memo=@Memo,LSData=@LSData", and this
                        ' Replace removes the stray comma. LSData is always appended, so the SET
                        ' list is never empty. A record whose optional fields are all empty
                        ' becomes "UPDATE creditcardcredit Set LSData=@LSData WHERE TxnID=@TxnID".
                        ' The search text must match the opening literal exactly, including the
                        ' letter case of "Set", for the comma to be removed.
                        sql = sql.Replace("UPDATE creditcardcredit Set ,", "UPDATE creditcardcredit Set ")
                        ' Required because the command in this branch was created with no
                        ' connection. The same open oConnMySQL carries every statement in the
                        ' method.
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        ' MySql.Data matches parameters to placeholders by name, so the
                        ' AddWithValue calls do not have to follow the placeholders' order in the
                        ' text. Each placeholder only needs a parameter of the same name, and
                        ' @TxnID is added last for that reason alone.
                        .CommandText = sql
                    End With
                    commandMySQL.ExecuteNonQuery()
                    ' The command is disposed after it succeeds, or in the Catch when it fails. A
                    ' new one is built for the next record.
                    commandMySQL.Dispose()
                    ' Counts statements run, not rows changed. ExecuteNonQuery's affected-row
                    ' result is ignored, so an update that matches no row still adds 1.
                    gRowsUpdated += 1
                Else
                    'Inser data
                    subsql1 = ""
                    subsql2 = ""
                    sql = "INSERT INTO creditcardcredit ( "

                    ' A new command is built for every record, so parameters bound for the
                    ' previous record never carry over into this statement.
                    commandMySQL = New MySqlCommand
                    ' Unlike the update, an empty field here leaves its column out of the
                    ' statement altogether. A new row gets no value for that column from this
                    ' code.
                    With commandMySQL
                        .Parameters.Clear()
                        ' Column names go into subsql1 and their placeholders into subsql2 in the
                        ' same order. Each column after the first carries its own leading comma. A
                        ' new field must be added to both lists in the same position, or the
                        ' VALUES list will not line up with the column list.
                        If _CreditCardCredit.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", _CreditCardCredit.TxnID)
                            subsql1 += "TxnID"
                            subsql2 += "@TxnID"
                        End If
                        If _CreditCardCredit.TimeCreated <> "" Then
                            ' The insert uses the same conversions as the update: dates to
                            ' DateTime, counts to Int32, money and rates to Decimal, flags to
                            ' Boolean. Every conversion runs before ExecuteNonQuery, so a value
                            ' that fails to convert skips the whole record before any SQL reaches
                            ' the server.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_CreditCardCredit.TimeCreated))
                            subsql1 += ",TimeCreated"
                            subsql2 += ",@TimeCreated"
                        End If
                        If _CreditCardCredit.TimeModified <> "" Then
                            ' A record with no TimeCreated still gets its TimeModified written.
                            ' The column list then reads "TxnID,TimeModified", because each entry
                            ' after TxnID brings its own comma.
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_CreditCardCredit.TimeModified))
                            subsql1 += ",TimeModified"
                            subsql2 += ",@TimeModified"
                        End If
                        If _CreditCardCredit.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _CreditCardCredit.EditSequence)
                            subsql1 += ",EditSequence"
                            subsql2 += ",@EditSequence"
                        End If
                        ' The same Int32.Parse rule as in the update applies, so a TxnNumber
                        ' rejected on one path is rejected on the other.
                        If _CreditCardCredit.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(_CreditCardCredit.TxnNumber))
                            subsql1 += ",TxnNumber"
                            subsql2 += ",@TxnNumber"
                        End If
                        ' The ListID and FullName halves are again tested one by one, so a new row
                        ' can hold a reference ID with no name, or a name with no ID.
                        If _CreditCardCredit.AccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@AccountRef_ListID", _CreditCardCredit.AccountRef_ListID)
                            subsql1 += ",AccountRef_ListID"
                            subsql2 += ",@AccountRef_ListID"
                        End If
                        If _CreditCardCredit.AccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@AccountRef_FullName", _CreditCardCredit.AccountRef_FullName)
                            subsql1 += ",AccountRef_FullName"
                            subsql2 += ",@AccountRef_FullName"
                        End If
                        If _CreditCardCredit.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", _CreditCardCredit.PayeeEntityRef_ListID)
                            subsql1 += ",PayeeEntityRef_ListID"
                            subsql2 += ",@PayeeEntityRef_ListID"
                        End If
                        If _CreditCardCredit.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", _CreditCardCredit.PayeeEntityRef_FullName)
                            subsql1 += ",PayeeEntityRef_FullName"
                            subsql2 += ",@PayeeEntityRef_FullName"
                        End If
                        If _CreditCardCredit.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_CreditCardCredit.TxnDate))
                            subsql1 += ",TxnDate"
                            subsql2 += ",@TxnDate"
                        End If
                        If _CreditCardCredit.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_CreditCardCredit.Amount, System.Globalization.CultureInfo.InvariantCulture))
                            subsql1 += ",Amount"
                            subsql2 += ",@Amount"
                        End If
                        If _CreditCardCredit.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", _CreditCardCredit.CurrencyRef_ListID)
                            subsql1 += ",CurrencyRef_ListID"
                            subsql2 += ",@CurrencyRef_ListID"
                        End If
                        If _CreditCardCredit.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", _CreditCardCredit.CurrencyRef_FullName)
                            subsql1 += ",CurrencyRef_FullName"
                            subsql2 += ",@CurrencyRef_FullName"
                        End If
                        If _CreditCardCredit.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(_CreditCardCredit.ExchangeRate, System.Globalization.CultureInfo.InvariantCulture))
                            subsql1 += ",ExchangeRate"
                            subsql2 += ",@ExchangeRate"
                        End If
                        If _CreditCardCredit.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(_CreditCardCredit.AmountInHomeCurrency, System.Globalization.CultureInfo.InvariantCulture))
                            subsql1 += ",AmountInHomeCurrency"
                            subsql2 += ",@AmountInHomeCurrency"
                        End If

                        ' Bound as text, as in the update, so the reference number keeps its exact
                        ' characters.
                        If _CreditCardCredit.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", _CreditCardCredit.RefNumber)
                            subsql1 += ",RefNumber"
                            subsql2 += ",@RefNumber"
                        End If
                        If _CreditCardCredit.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", _CreditCardCredit.Memo)
                            subsql1 += ",Memo"
                            subsql2 += ",@Memo"
                        End If
                        ' Convert.ToBoolean runs here as well. A flag such as "1" throws before
                        ' the insert is sent, and the whole record is skipped.
                        If _CreditCardCredit.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(_CreditCardCredit.IsTaxIncluded))
                            subsql1 += ",IsTaxIncluded"
                            subsql2 += ",@IsTaxIncluded"
                        End If
                        If _CreditCardCredit.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", _CreditCardCredit.SalesTaxCodeRef_ListID)
                            subsql1 += ",SalesTaxCodeRef_ListID"
                            subsql2 += ",@SalesTaxCodeRef_ListID"
                        End If
                        If _CreditCardCredit.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", _CreditCardCredit.SalesTaxCodeRef_FullName)
                            subsql1 += ",SalesTaxCodeRef_FullName"
                            subsql2 += ",@SalesTaxCodeRef_FullName"
                        End If
                        If _CreditCardCredit.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", _CreditCardCredit.ExternalGUID)
                            subsql1 += ",ExternalGUID"
                            subsql2 += ",@ExternalGUID"
                        End If
                        ' UserData is the last column listed. Text in it is stored as given, with
                        ' no conversion.
                        If _CreditCardCredit.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _CreditCardCredit.UserData)
                            subsql1 += ",UserData"
                            subsql2 += ",@UserData"
                        End If
                        ' For example, with only TxnID, TxnDate and Amount set, this builds INSERT
                        ' INTO creditcardcredit ( TxnID,TxnDate,Amount ) VALUES (
                        ' @TxnID,@TxnDate,@Amount ). Columns left out take the table's default
                        ' values.
                        sql = sql & subsql1 & " ) VALUES ( " & subsql2 & " )"
                        ' As in the update, the connection is attached only now because the
                        ' command was created without one.
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sql
                    End With
                    ' Any error the server returns for this row, such as a value the column cannot
                    ' hold, throws here. The Catch then logs it and gRowsAdded stays unchanged.
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    ' Incremented only after the insert returns, so a record that throws is never
                    ' counted as added.
                    gRowsAdded += 1
                End If
            Catch ex As Exception
                ' commandMySQL is not declared in this method. The test only skips Dispose when
                ' the field has never been given a command.
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                ' The log entry carries the TxnID, the statement text and the exception message.
                ' Nothing is retried; the loop continues with the next record.
                glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & _CreditCardCredit.TxnID & ". " & sql & " " & ex.Message, gMyName, False)
                ' The same error is also passed to NewError under TableNameQB, with no further
                ' details.
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "", Nothing)
            End Try
        Next
#End Region

        ' Child lines are written only when this flag is True, and only after every parent in the
        ' list has been tried. A parent whose own insert or update failed in the loop above still
        ' has its lines processed here, since these passes walk the full list again.
        If gSupportSubTablesPopulate = True Then
#Region "population for child tables"
#Region "expenseLineRetList table"
            ' Each child table gets its own pass over the whole list, so every expense line in the
            ' list is written before any item line.
            For Each _CreditCardCredit As CreditCardCredit In _CreditCardCreditList
                ' The Count test runs outside the Try, so expenseLineRetList must exist. An
                ' exception here leaves the method instead of being logged.
                If _CreditCardCredit.expenseLineRetList.Count > 0 Then
                    ' This Try covers the cancel check, START TRANSACTION, the delete and every
                    ' insert for one transaction, so any of them failing sends control to the
                    ' rollback in the Catch.
                    Try
                        'Delete child record first 
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        ' The old lines for this TxnID are removed before any insert, so the
                        ' inserts below rewrite the set instead of adding to it. The delete sits
                        ' in the same Try, so if it fails, none of this transaction's lines are
                        ' inserted and the pass moves on to the next transaction. The delete and
                        ' the inserts run in one database transaction.
                        ExecMySQLTxnText("START TRANSACTION")
                        DeleteChildRecordFromDB("expenselineret", _CreditCardCredit.TxnID)
                        ' Raised after the delete, once per transaction that has expense lines,
                        ' not once per line.
                        RaiseEvent StatusEvent("Sending to database: ExpenseLineRet")
                        ' RecID and TotalRec restart for each transaction. RecordEvent here
                        ' reports progress within one transaction's lines, for example 3 of 5, not
                        ' across the whole list.
                        Dim RecID As Long = 0
                        Dim TotalRec As Long = _CreditCardCredit.expenseLineRetList.Count
                        ' A line that fails ends this transaction's remaining lines. The delete and
                        ' the lines already inserted are rolled back, and the pass goes on with the
                        ' next transaction.
                        For Each oObject In _CreditCardCredit.expenseLineRetList
                            RecID += 1
                            ' Raised before the line is written, so the count shown includes the
                            ' line in progress.
                            RaiseEvent RecordEvent(RecID, TotalRec)
                            ' Reset for each line because these strings are shared by the whole
                            ' method. Without the reset, the previous line's columns would be
                            ' prefixed to this line's.
                            subsql1 = ""
                            subsql2 = ""
                            sql = "INSERT INTO expenselineret ( "

                            ' A new command for each line keeps every INSERT's parameters separate
                            ' from the line before.
                            commandMySQL = New MySqlCommand
                            With commandMySQL
                                .Parameters.Clear()
                                ' As in the parent insert, TxnLineID is the one column written
                                ' without a leading comma, so it has to stay first in this list.
                                If oObject.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", oObject.TxnLineID)
                                    subsql1 += "TxnLineID"
                                    subsql2 += "@TxnLineID"
                                End If
                                If oObject.AccountRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@AccountRef_ListID", oObject.AccountRef_ListID)
                                    subsql1 += ",AccountRef_ListID"
                                    subsql2 += ",@AccountRef_ListID"
                                End If
                                If oObject.AccountRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@AccountRef_FullName", oObject.AccountRef_FullName)
                                    subsql1 += ",AccountRef_FullName"
                                    subsql2 += ",@AccountRef_FullName"
                                End If
                                ' The expense amount uses the same invariant Decimal parse as the
                                ' parent amount. "-15.00" keeps its sign, and a comma is read as a
                                ' group separator, not as a decimal point.
                                If oObject.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(oObject.Amount, System.Globalization.CultureInfo.InvariantCulture))
                                    subsql1 += ",Amount"
                                    subsql2 += ",@Amount"
                                End If
                                If oObject.Memo <> "" Then
                                    .Parameters.AddWithValue("@Memo", oObject.Memo)
                                    subsql1 += ",Memo"
                                    subsql2 += ",@Memo"
                                End If
                                If oObject.CustomerRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_ListID", oObject.CustomerRef_ListID)
                                    subsql1 += ",CustomerRef_ListID"
                                    subsql2 += ",@CustomerRef_ListID"
                                End If
                                If oObject.CustomerRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_FullName", oObject.CustomerRef_FullName)
                                    subsql1 += ",CustomerRef_FullName"
                                    subsql2 += ",@CustomerRef_FullName"
                                End If
                                If oObject.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", oObject.ClassRef_ListID)
                                    subsql1 += ",ClassRef_ListID"
                                    subsql2 += ",@ClassRef_ListID"
                                End If
                                If oObject.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", oObject.ClassRef_FullName)
                                    subsql1 += ",ClassRef_FullName"
                                    subsql2 += ",@ClassRef_FullName"
                                End If
                                If oObject.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", oObject.SalesTaxCodeRef_ListID)
                                    subsql1 += ",SalesTaxCodeRef_ListID"
                                    subsql2 += ",@SalesTaxCodeRef_ListID"
                                End If
                                If oObject.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", oObject.SalesTaxCodeRef_FullName)
                                    subsql1 += ",SalesTaxCodeRef_FullName"
                                    subsql2 += ",@SalesTaxCodeRef_FullName"
                                End If
                                ' BillableStatus is stored exactly as given, with no check against
                                ' a set of allowed values.
                                If oObject.BillableStatus <> "" Then
                                    .Parameters.AddWithValue("@BillableStatus", oObject.BillableStatus)
                                    subsql1 += ",BillableStatus"
                                    subsql2 += ",@BillableStatus"
                                End If
                                If oObject.SalesRepRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_ListID", oObject.SalesRepRef_ListID)
                                    subsql1 += ",SalesRepRef_ListID"
                                    subsql2 += ",@SalesRepRef_ListID"
                                End If
                                If oObject.SalesRepRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_FullName", oObject.SalesRepRef_FullName)
                                    subsql1 += ",SalesRepRef_FullName"
                                    subsql2 += ",@SalesRepRef_FullName"
                                End If

                                ' CustomField1 through CustomField15 follow one pattern of text
                                ' stored without conversion. Each is a separate block, and the
                                ' item-line and group-line inserts below repeat the same fifteen.
                                If oObject.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", oObject.CustomField1)
                                    subsql1 += ",CustomField1"
                                    subsql2 += ",@CustomField1"
                                End If
                                If oObject.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", oObject.CustomField2)
                                    subsql1 += ",CustomField2"
                                    subsql2 += ",@CustomField2"
                                End If
                                If oObject.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", oObject.CustomField3)
                                    subsql1 += ",CustomField3"
                                    subsql2 += ",@CustomField3"
                                End If
                                If oObject.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", oObject.CustomField4)
                                    subsql1 += ",CustomField4"
                                    subsql2 += ",@CustomField4"
                                End If
                                If oObject.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", oObject.CustomField5)
                                    subsql1 += ",CustomField5"
                                    subsql2 += ",@CustomField5"
                                End If
                                If oObject.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", oObject.CustomField6)
                                    subsql1 += ",CustomField6"
                                    subsql2 += ",@CustomField6"
                                End If
                                If oObject.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", oObject.CustomField7)
                                    subsql1 += ",CustomField7"
                                    subsql2 += ",@CustomField7"
                                End If
                                If oObject.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", oObject.CustomField8)
                                    subsql1 += ",CustomField8"
                                    subsql2 += ",@CustomField8"
                                End If
                                If oObject.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", oObject.CustomField9)
                                    subsql1 += ",CustomField9"
                                    subsql2 += ",@CustomField9"
                                End If
                                If oObject.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", oObject.CustomField10)
                                    subsql1 += ",CustomField10"
                                    subsql2 += ",@CustomField10"
                                End If
                                If oObject.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", oObject.CustomField11)
                                    subsql1 += ",CustomField11"
                                    subsql2 += ",@CustomField11"
                                End If
                                If oObject.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", oObject.CustomField12)
                                    subsql1 += ",CustomField12"
                                    subsql2 += ",@CustomField12"
                                End If
                                If oObject.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", oObject.CustomField13)
                                    subsql1 += ",CustomField13"
                                    subsql2 += ",@CustomField13"
                                End If
                                If oObject.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", oObject.CustomField14)
                                    subsql1 += ",CustomField14"
                                    subsql2 += ",@CustomField14"
                                End If
                                If oObject.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", oObject.CustomField15)
                                    subsql1 += ",CustomField15"
                                    subsql2 += ",@CustomField15"
                                End If

                                ' PARENT_IDKEY is taken from the line object as it stands. This
                                ' method never sets it from the parent TxnID.
                                If oObject.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", oObject.PARENT_IDKEY)
                                    subsql1 += ",PARENT_IDKEY"
                                    subsql2 += ",@PARENT_IDKEY"
                                End If

                                ' SeqNum is compared with Nothing. For VB strings, Nothing also
                                ' matches an empty string, so both cases are left out. Any other
                                ' text must parse as a whole Int32, or this line fails and the
                                ' rest of this transaction's expense lines are skipped.
                                If oObject.SeqNum <> Nothing Then
                                    .Parameters.AddWithValue("@SeqNum", Int32.Parse(oObject.SeqNum))
                                    subsql1 += ",SeqNum"
                                    subsql2 += ",@SeqNum"
                                End If


                                ' For example, a line with TxnLineID, Amount and SeqNum set builds
                                ' INSERT INTO expenselineret ( TxnLineID,Amount,SeqNum ) VALUES (
                                ' @TxnLineID,@Amount,@SeqNum ).
                                sql = sql & subsql1 & " ) VALUES ( " & subsql2 & " )"
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = sql
                            End With
                            ' Each line's insert runs as soon as its text is ready. On an error,
                            ' sql still holds this line's statement when the Catch logs it.
                            commandMySQL.ExecuteNonQuery()
                            commandMySQL.Dispose()
                        Next
                        ' Reached only after every expense line of this transaction has been
                        ' inserted. From here on, a failure in a later transaction of the list
                        ' does not affect these rows.
                        ExecMySQLTxnText("COMMIT")
                    Catch ex As Exception
                        If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                        ' Runs for any failure inside this Try, including one raised by START
                        ' TRANSACTION or by the delete itself.
                        RollbackMySQLTxn()
                        ' If the failure came from START TRANSACTION or the delete, sql still
                        ' holds the last statement built before it, which can belong to an earlier
                        ' record or pass. The logged text is then not the statement that failed.
                        glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & _CreditCardCredit.TxnID & ". " & sql & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating MySQL server db", ex.Message, "", Nothing)
                    End Try
                Else
                    ' Clears stored expense lines for a transaction that now has none. This delete
                    ' runs outside any Try, transaction or cancel check, so an exception from it
                    ' leaves the method without being logged.
                    DeleteChildRecordFromDB("expenselineret", _CreditCardCredit.TxnID)
                End If
            Next
#End Region

#Region "itemLineRetList table"
            ' This pass starts only after the expense pass has finished for the whole list.
            For Each _CreditCardCredit As CreditCardCredit In _CreditCardCreditList
                ' As in the expense pass, the Count test sits outside the Try and needs
                ' itemLineRetList to exist.
                If _CreditCardCredit.itemLineRetList.Count > 0 Then
                    Try
                        'Delete child record first 
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        ' This deletes by the transaction's TxnID. Item lines nested under item
                        ' groups are rewritten in the group pass below, keyed by the group line's
                        ' TxnLineID instead. The delete and the inserts run in one database
                        ' transaction.
                        ExecMySQLTxnText("START TRANSACTION")
                        DeleteChildRecordFromDB("itemlineret", _CreditCardCredit.TxnID)
                        ' Raised once per transaction that has item lines, after its old item
                        ' lines have been deleted.
                        RaiseEvent StatusEvent("Sending to database: ItemLineRet")
                        ' TotalRec counts only this transaction's direct item lines. Group lines
                        ' and the item lines nested in them are handled in the group pass.
                        Dim RecID As Long = 0
                        Dim TotalRec As Long = _CreditCardCredit.itemLineRetList.Count
                        For Each oObject In _CreditCardCredit.itemLineRetList
                            RecID += 1
                            RaiseEvent RecordEvent(RecID, TotalRec)
                            ' Reset per line for the same reason as in the expense pass, because
                            ' the strings are shared across the method.
                            subsql1 = ""
                            subsql2 = ""
                            sql = "INSERT INTO itemlineret ( "

                            commandMySQL = New MySqlCommand
                            With commandMySQL
                                .Parameters.Clear()
                                ' TxnLineID again opens the column list without a comma and must
                                ' stay first.
                                If oObject.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", oObject.TxnLineID)
                                    subsql1 += "TxnLineID"
                                    subsql2 += "@TxnLineID"
                                End If

                                ' The column order here only has to match subsql2, not the table's
                                ' own column order, because the INSERT names its columns.
                                If oObject.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", oObject.ItemRef_ListID)
                                    subsql1 += ",ItemRef_ListID"
                                    subsql2 += ",@ItemRef_ListID"
                                End If
                                If oObject.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", oObject.ItemRef_FullName)
                                    subsql1 += ",ItemRef_FullName"
                                    subsql2 += ",@ItemRef_FullName"
                                End If
                                If oObject.SalesRepRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_ListID", oObject.SalesRepRef_ListID)
                                    subsql1 += ",SalesRepRef_ListID"
                                    subsql2 += ",@SalesRepRef_ListID"
                                End If
                                If oObject.SalesRepRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_FullName", oObject.SalesRepRef_FullName)
                                    subsql1 += ",SalesRepRef_FullName"
                                    subsql2 += ",@SalesRepRef_FullName"
                                End If
                                If oObject.InvSiteRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", oObject.InvSiteRef_ListID)
                                    subsql1 += ",InvSiteRef_ListID"
                                    subsql2 += ",@InvSiteRef_ListID"
                                End If
                                If oObject.InvSiteRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", oObject.InvSiteRef_FullName)
                                    subsql1 += ",InvSiteRef_FullName"
                                    subsql2 += ",@InvSiteRef_FullName"
                                End If
                                If oObject.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", oObject.InvSiteLocRef_ListID)
                                    subsql1 += ",InvSiteLocRef_ListID"
                                    subsql2 += ",@InvSiteLocRef_ListID"
                                End If
                                If oObject.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", oObject.InvSiteLocRef_FullName)
                                    subsql1 += ",InvSiteLocRef_FullName"
                                    subsql2 += ",@InvSiteLocRef_FullName"
                                End If
                                If oObject.SerialNumber <> "" Then
                                    .Parameters.AddWithValue("@SerialNumber", oObject.SerialNumber)
                                    subsql1 += ",SerialNumber"
                                    subsql2 += ",@SerialNumber"
                                End If
                                If oObject.LotNumber <> "" Then
                                    .Parameters.AddWithValue("@LotNumber", oObject.LotNumber)
                                    subsql1 += ",LotNumber"
                                    subsql2 += ",@LotNumber"
                                End If

                                ' The property Desc is written to the column Description, and the
                                ' parameter follows the column name. DESC is a MySQL keyword.
                                If oObject.Desc <> "" Then
                                    .Parameters.AddWithValue("@Description", oObject.Desc)
                                    subsql1 += ",Description"
                                    subsql2 += ",@Description"
                                End If
                                If oObject.Quantity <> "" Then
                                    ' Quantity is bound as Decimal, so fractional quantities such
                                    ' as 2.5 are kept exactly.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(oObject.Quantity, System.Globalization.CultureInfo.InvariantCulture))
                                    subsql1 += ",Quantity"
                                    subsql2 += ",@Quantity"
                                End If
                                ' UnitOfMeasure is stored as given. Quantity above is not scaled
                                ' or converted by it.
                                If oObject.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", oObject.UnitOfMeasure)
                                    subsql1 += ",UnitOfMeasure"
                                    subsql2 += ",@UnitOfMeasure"
                                End If
                                If oObject.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", oObject.OverrideUOMSetRef_ListID)
                                    subsql1 += ",OverrideUOMSetRef_ListID"
                                    subsql2 += ",@OverrideUOMSetRef_ListID"
                                End If
                                If oObject.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", oObject.OverrideUOMSetRef_FullName)
                                    subsql1 += ",OverrideUOMSetRef_FullName"
                                    subsql2 += ",@OverrideUOMSetRef_FullName"
                                End If
                                ' Cost and Amount are both Decimal. Text that is not a number in
                                ' the invariant culture throws and ends this transaction's item
                                ' lines.
                                If oObject.Cost <> "" Then
                                    .Parameters.AddWithValue("@Cost", Convert.ToDecimal(oObject.Cost, System.Globalization.CultureInfo.InvariantCulture))
                                    subsql1 += ",Cost"
                                    subsql2 += ",@Cost"
                                End If
                                ' Amount is parsed on its own. Nothing here checks it against
                                ' Quantity and Cost, so Quantity 2, Cost 5.00 and Amount 12.00 are
                                ' stored exactly as given.
                                If oObject.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(oObject.Amount, System.Globalization.CultureInfo.InvariantCulture))
                                    subsql1 += ",Amount"
                                    subsql2 += ",@Amount"
                                End If
                                If oObject.CustomerRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_ListID", oObject.CustomerRef_ListID)
                                    subsql1 += ",CustomerRef_ListID"
                                    subsql2 += ",@CustomerRef_ListID"
                                End If
                                If oObject.CustomerRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_FullName", oObject.CustomerRef_FullName)
                                    subsql1 += ",CustomerRef_FullName"
                                    subsql2 += ",@CustomerRef_FullName"
                                End If

                                If oObject.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", oObject.ClassRef_ListID)
                                    subsql1 += ",ClassRef_ListID"
                                    subsql2 += ",@ClassRef_ListID"
                                End If
                                If oObject.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", oObject.ClassRef_FullName)
                                    subsql1 += ",ClassRef_FullName"
                                    subsql2 += ",@ClassRef_FullName"
                                End If
                                If oObject.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", oObject.SalesTaxCodeRef_ListID)
                                    subsql1 += ",SalesTaxCodeRef_ListID"
                                    subsql2 += ",@SalesTaxCodeRef_ListID"
                                End If
                                If oObject.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", oObject.SalesTaxCodeRef_FullName)
                                    subsql1 += ",SalesTaxCodeRef_FullName"
                                    subsql2 += ",@SalesTaxCodeRef_FullName"
                                End If
                                If oObject.BillableStatus <> "" Then
                                    .Parameters.AddWithValue("@BillableStatus", oObject.BillableStatus)
                                    subsql1 += ",BillableStatus"
                                    subsql2 += ",@BillableStatus"
                                End If
                                ' The linked transaction and line IDs are stored as text,
                                ' unchecked against any other table.
                                If oObject.LinkedTxnID <> "" Then
                                    .Parameters.AddWithValue("@LinkedTxnID", oObject.LinkedTxnID)
                                    subsql1 += ",LinkedTxnID"
                                    subsql2 += ",@LinkedTxnID"
                                End If
                                If oObject.LinkedTxnLineID <> "" Then
                                    .Parameters.AddWithValue("@LinkedTxnLineID", oObject.LinkedTxnLineID)
                                    subsql1 += ",LinkedTxnLineID"
                                    subsql2 += ",@LinkedTxnLineID"
                                End If

                                ' The fifteen custom fields are stored as text with no conversion.
                                ' An empty one leaves its column out of the statement.
                                If oObject.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", oObject.CustomField1)
                                    subsql1 += ",CustomField1"
                                    subsql2 += ",@CustomField1"
                                End If
                                If oObject.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", oObject.CustomField2)
                                    subsql1 += ",CustomField2"
                                    subsql2 += ",@CustomField2"
                                End If
                                If oObject.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", oObject.CustomField3)
                                    subsql1 += ",CustomField3"
                                    subsql2 += ",@CustomField3"
                                End If
                                If oObject.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", oObject.CustomField4)
                                    subsql1 += ",CustomField4"
                                    subsql2 += ",@CustomField4"
                                End If
                                If oObject.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", oObject.CustomField5)
                                    subsql1 += ",CustomField5"
                                    subsql2 += ",@CustomField5"
                                End If
                                If oObject.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", oObject.CustomField6)
                                    subsql1 += ",CustomField6"
                                    subsql2 += ",@CustomField6"
                                End If
                                If oObject.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", oObject.CustomField7)
                                    subsql1 += ",CustomField7"
                                    subsql2 += ",@CustomField7"
                                End If
                                If oObject.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", oObject.CustomField8)
                                    subsql1 += ",CustomField8"
                                    subsql2 += ",@CustomField8"
                                End If
                                If oObject.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", oObject.CustomField9)
                                    subsql1 += ",CustomField9"
                                    subsql2 += ",@CustomField9"
                                End If
                                If oObject.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", oObject.CustomField10)
                                    subsql1 += ",CustomField10"
                                    subsql2 += ",@CustomField10"
                                End If
                                If oObject.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", oObject.CustomField11)
                                    subsql1 += ",CustomField11"
                                    subsql2 += ",@CustomField11"
                                End If
                                If oObject.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", oObject.CustomField12)
                                    subsql1 += ",CustomField12"
                                    subsql2 += ",@CustomField12"
                                End If
                                If oObject.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", oObject.CustomField13)
                                    subsql1 += ",CustomField13"
                                    subsql2 += ",@CustomField13"
                                End If
                                If oObject.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", oObject.CustomField14)
                                    subsql1 += ",CustomField14"
                                    subsql2 += ",@CustomField14"
                                End If
                                If oObject.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", oObject.CustomField15)
                                    subsql1 += ",CustomField15"
                                    subsql2 += ",@CustomField15"
                                End If

                                ' PARENT_IDKEY is taken from the line object as it stands. This
                                ' pass never fills it from the parent's TxnID.
                                If oObject.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", oObject.PARENT_IDKEY)
                                    subsql1 += ",PARENT_IDKEY"
                                    subsql2 += ",@PARENT_IDKEY"
                                End If

                                ' GroupPARENT_IDKEY is sent only when the line object carries one.
                                ' This pass does not derive it.
                                If oObject.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", oObject.GroupPARENT_IDKEY)
                                    subsql1 += ",GroupPARENT_IDKEY"
                                    subsql2 += ",@GroupPARENT_IDKEY"
                                End If


                                ' Same rule as the expense lines: Nothing and an empty string are
                                ' both skipped, and any other text must parse as an Int32.
                                If oObject.SeqNum <> Nothing Then
                                    .Parameters.AddWithValue("@SeqNum", Int32.Parse(oObject.SeqNum))
                                    subsql1 += ",SeqNum"
                                    subsql2 += ",@SeqNum"
                                End If

                                ' The column list always follows the order in which the checks
                                ' above appear, whichever fields are present.
                                sql = sql & subsql1 & " ) VALUES ( " & subsql2 & " )"
                                ' As in the other inserts, the connection is attached to a command
                                ' that was created without one.
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = sql
                            End With
                            ' A failure here ends the remaining item lines of this transaction.
                            ' The Catch rolls back its delete and the lines already inserted.
                            commandMySQL.ExecuteNonQuery()
                            commandMySQL.Dispose()
                        Next
                        ' Committed only after every direct item line of this transaction has been
                        ' inserted.
                        ExecMySQLTxnText("COMMIT")
                    Catch ex As Exception
                        If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                        ' Also runs when START TRANSACTION or the delete failed, before any line
                        ' was written.
                        RollbackMySQLTxn()
                        ' As in the expense pass, sql holds the failing line's statement only if
                        ' the failure happened at or after an insert was built.
                        glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & _CreditCardCredit.TxnID & ". " & sql & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating MySQL server db", ex.Message, "", Nothing)
                    End Try
                Else
                    ' Removes stored item lines for a transaction that now has none. As in the
                    ' expense pass, this runs outside the Try, so an exception here leaves the
                    ' method.
                    DeleteChildRecordFromDB("itemlineret", _CreditCardCredit.TxnID)
                End If
            Next
#End Region

#Region "itemGroupLineRetList table"
            ' This pass runs last. It writes each group line and then, before moving to the next
            ' group, the item lines nested in that group.
            For Each _CreditCardCredit As CreditCardCredit In _CreditCardCreditList
                ' The Count test again runs outside the Try and needs itemGroupLineRetList to
                ' exist.
                If _CreditCardCredit.itemGroupLineRetList.Count > 0 Then
                    Try
                        ' As in the passes above, cancellation is checked before this
                        ' transaction's itemgrouplineret rows are deleted, so a cancel never falls
                        ' between the delete and the reinsertion.
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        'Delete child record first 
                        ' The group rows' and their nested lines' deletes and inserts run in one
                        ' database transaction.
                        ExecMySQLTxnText("START TRANSACTION")
                        DeleteChildRecordFromDB("itemgrouplineret", _CreditCardCredit.TxnID)
                        ' Raised once per transaction that has group lines. The status text names
                        ' ItemGroupLine.
                        RaiseEvent StatusEvent("Sending to database: ItemGroupLine")

                        ' Counts group lines only. For example, 2 groups holding 6 nested lines
                        ' report 1 of 2 and then 2 of 2.
                        Dim RecID As Long = 0
                        Dim TotalRec As Long = _CreditCardCredit.itemGroupLineRetList.Count
                        For Each oObject In _CreditCardCredit.itemGroupLineRetList
                            RecID += 1
                            RaiseEvent RecordEvent(RecID, TotalRec)
                            ' Reset before each group line, since the last nested item-line
                            ' statement of the previous group may still be in these strings.
                            subsql1 = ""
                            subsql2 = ""
                            sql = "INSERT INTO itemgrouplineret ( "

                            commandMySQL = New MySqlCommand
                            With commandMySQL
                                .Parameters.Clear()
                                ' TxnLineID opens the column list without a comma, as in the other
                                ' child tables. The same value is then passed to the delete of
                                ' this group's nested item lines.
                                If oObject.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", oObject.TxnLineID)
                                    subsql1 += "TxnLineID"
                                    subsql2 += "@TxnLineID"
                                End If
                                If oObject.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", oObject.ItemRef_ListID)
                                    subsql1 += ",ItemRef_ListID"
                                    subsql2 += ",@ItemRef_ListID"
                                End If
                                If oObject.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", oObject.ItemRef_FullName)
                                    subsql1 += ",ItemRef_FullName"
                                    subsql2 += ",@ItemRef_FullName"
                                End If
                                ' A group line can carry both an ItemRef pair and an ItemGroupRef
                                ' pair. Each half of each pair is written only when it has text.
                                If oObject.ItemGroupRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", oObject.ItemGroupRef_ListID)
                                    subsql1 += ",ItemGroupRef_ListID"
                                    subsql2 += ",@ItemGroupRef_ListID"
                                End If
                                If oObject.ItemGroupRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", oObject.ItemGroupRef_FullName)
                                    subsql1 += ",ItemGroupRef_FullName"
                                    subsql2 += ",@ItemGroupRef_FullName"
                                End If
                                ' Desc goes to the Description column here too, matching the
                                ' item-line inserts.
                                If oObject.Desc <> "" Then
                                    .Parameters.AddWithValue("@Description", oObject.Desc)
                                    subsql1 += ",Description"
                                    subsql2 += ",@Description"
                                End If
                                ' Quantity on a group line is bound as Decimal under the invariant
                                ' culture, so "1.5" is kept exactly.
                                If oObject.Quantity <> "" Then
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(oObject.Quantity, System.Globalization.CultureInfo.InvariantCulture))
                                    subsql1 += ",Quantity"
                                    subsql2 += ",@Quantity"
                                End If
                                If oObject.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", oObject.UnitOfMeasure)
                                    subsql1 += ",UnitOfMeasure"
                                    subsql2 += ",@UnitOfMeasure"
                                End If
                                If oObject.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", oObject.OverrideUOMSetRef_ListID)
                                    subsql1 += ",OverrideUOMSetRef_ListID"
                                    subsql2 += ",@OverrideUOMSetRef_ListID"
                                End If
                                If oObject.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", oObject.OverrideUOMSetRef_FullName)
                                    subsql1 += ",OverrideUOMSetRef_FullName"
                                    subsql2 += ",@OverrideUOMSetRef_FullName"
                                End If
                                ' TotalAmount is bound as Decimal. A group line that fails here
                                ' stops the rest of this transaction's groups along with their
                                ' nested lines.
                                If oObject.TotalAmount <> "" Then
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(oObject.TotalAmount, System.Globalization.CultureInfo.InvariantCulture))
                                    subsql1 += ",TotalAmount"
                                    subsql2 += ",@TotalAmount"
                                End If
                                ' Group lines carry the same fifteen custom fields as item lines,
                                ' each stored as text and omitted when empty.
                                If oObject.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", oObject.CustomField1)
                                    subsql1 += ",CustomField1"
                                    subsql2 += ",@CustomField1"
                                End If
                                If oObject.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", oObject.CustomField2)
                                    subsql1 += ",CustomField2"
                                    subsql2 += ",@CustomField2"
                                End If
                                If oObject.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", oObject.CustomField3)
                                    subsql1 += ",CustomField3"
                                    subsql2 += ",@CustomField3"
                                End If
                                If oObject.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", oObject.CustomField4)
                                    subsql1 += ",CustomField4"
                                    subsql2 += ",@CustomField4"
                                End If
                                If oObject.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", oObject.CustomField5)
                                    subsql1 += ",CustomField5"
                                    subsql2 += ",@CustomField5"
                                End If
                                If oObject.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", oObject.CustomField6)
                                    subsql1 += ",CustomField6"
                                    subsql2 += ",@CustomField6"
                                End If
                                If oObject.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", oObject.CustomField7)
                                    subsql1 += ",CustomField7"
                                    subsql2 += ",@CustomField7"
                                End If
                                If oObject.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", oObject.CustomField8)
                                    subsql1 += ",CustomField8"
                                    subsql2 += ",@CustomField8"
                                End If
                                If oObject.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", oObject.CustomField9)
                                    subsql1 += ",CustomField9"
                                    subsql2 += ",@CustomField9"
                                End If
                                If oObject.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", oObject.CustomField10)
                                    subsql1 += ",CustomField10"
                                    subsql2 += ",@CustomField10"
                                End If
                                If oObject.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", oObject.CustomField11)
                                    subsql1 += ",CustomField11"
                                    subsql2 += ",@CustomField11"
                                End If
                                If oObject.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", oObject.CustomField12)
                                    subsql1 += ",CustomField12"
                                    subsql2 += ",@CustomField12"
                                End If
                                If oObject.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", oObject.CustomField13)
                                    subsql1 += ",CustomField13"
                                    subsql2 += ",@CustomField13"
                                End If
                                If oObject.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", oObject.CustomField14)
                                    subsql1 += ",CustomField14"
                                    subsql2 += ",@CustomField14"
                                End If
                                If oObject.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", oObject.CustomField15)
                                    subsql1 += ",CustomField15"
                                    subsql2 += ",@CustomField15"
                                End If

                                ' As on the other lines, PARENT_IDKEY comes from the object and is
                                ' not derived from the parent's TxnID.
                                If oObject.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", oObject.PARENT_IDKEY)
                                    subsql1 += ",PARENT_IDKEY"
                                    subsql2 += ",@PARENT_IDKEY"
                                End If


                                If oObject.SeqNum <> Nothing Then
                                    .Parameters.AddWithValue("@SeqNum", Int32.Parse(oObject.SeqNum))
                                    subsql1 += ",SeqNum"
                                    subsql2 += ",@SeqNum"
                                End If

                                ' For example, a group with TxnLineID, ItemGroupRef_ListID and
                                ' TotalAmount set builds INSERT INTO itemgrouplineret (
                                ' TxnLineID,ItemGroupRef_ListID,TotalAmount ) VALUES (
                                ' @TxnLineID,@ItemGroupRef_ListID,@TotalAmount ).
                                sql = sql & subsql1 & " ) VALUES ( " & subsql2 & " )"
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = sql
                            End With
                            ' The group row is inserted before its nested lines. A nested line
                            ' that fails later still undoes this group row, through the rollback
                            ' in the Catch.
                            commandMySQL.ExecuteNonQuery()
                            ' Disposed before the nested loop reuses the commandMySQL field for
                            ' each nested line.
                            commandMySQL.Dispose()

                            'ItemLineRet child table
                            'Delete child record first 
                            DeleteChildRecordFromDB("itemlineret", oObject.TxnLineID)
                            ' These nested lines go into the same itemlineret table as the
                            ' transaction's own item lines, but the delete just before is keyed by
                            ' this group line's TxnLineID rather than the transaction's TxnID.
                            ' Each group therefore has its nested lines rewritten right after its
                            ' own row is inserted. No RecordEvent is raised for them, so progress
                            ' shows group lines only.
                            For Each itemLineObject In oObject.itemLineRetList
                                ' The target switches here from itemgrouplineret to itemlineret.
                                ' The group's own statement text is still in these strings, so all
                                ' three must be reset.
                                subsql1 = ""
                                subsql2 = ""
                                sql = "INSERT INTO itemlineret ( "

                                commandMySQL = New MySqlCommand
                                With commandMySQL
                                    .Parameters.Clear()
                                    ' Nested lines use the same column checks, in the same order,
                                    ' as the item-line pass above. A column added to one insert
                                    ' should be added to the other as well.
                                    If itemLineObject.TxnLineID <> "" Then
                                        .Parameters.AddWithValue("@TxnLineID", itemLineObject.TxnLineID)
                                        subsql1 += "TxnLineID"
                                        subsql2 += "@TxnLineID"
                                    End If
                                    If itemLineObject.ItemRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_ListID", itemLineObject.ItemRef_ListID)
                                        subsql1 += ",ItemRef_ListID"
                                        subsql2 += ",@ItemRef_ListID"
                                    End If
                                    If itemLineObject.ItemRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", itemLineObject.ItemRef_FullName)
                                        subsql1 += ",ItemRef_FullName"
                                        subsql2 += ",@ItemRef_FullName"
                                    End If
                                    If itemLineObject.SalesRepRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesRepRef_ListID", itemLineObject.SalesRepRef_ListID)
                                        subsql1 += ",SalesRepRef_ListID"
                                        subsql2 += ",@SalesRepRef_ListID"
                                    End If
                                    If itemLineObject.SalesRepRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesRepRef_FullName", itemLineObject.SalesRepRef_FullName)
                                        subsql1 += ",SalesRepRef_FullName"
                                        subsql2 += ",@SalesRepRef_FullName"
                                    End If
                                    If itemLineObject.InvSiteRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_ListID", itemLineObject.InvSiteRef_ListID)
                                        subsql1 += ",InvSiteRef_ListID"
                                        subsql2 += ",@InvSiteRef_ListID"
                                    End If
                                    If itemLineObject.InvSiteRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_FullName", itemLineObject.InvSiteRef_FullName)
                                        subsql1 += ",InvSiteRef_FullName"
                                        subsql2 += ",@InvSiteRef_FullName"
                                    End If
                                    If itemLineObject.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", itemLineObject.InvSiteLocRef_ListID)
                                        subsql1 += ",InvSiteLocRef_ListID"
                                        subsql2 += ",@InvSiteLocRef_ListID"
                                    End If
                                    If itemLineObject.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", itemLineObject.InvSiteLocRef_FullName)
                                        subsql1 += ",InvSiteLocRef_FullName"
                                        subsql2 += ",@InvSiteLocRef_FullName"
                                    End If
                                    If itemLineObject.SerialNumber <> "" Then
                                        .Parameters.AddWithValue("@SerialNumber", itemLineObject.SerialNumber)
                                        subsql1 += ",SerialNumber"
                                        subsql2 += ",@SerialNumber"
                                    End If
                                    If itemLineObject.LotNumber <> "" Then
                                        .Parameters.AddWithValue("@LotNumber", itemLineObject.LotNumber)
                                        subsql1 += ",LotNumber"
                                        subsql2 += ",@LotNumber"
                                    End If

                                    If itemLineObject.Desc <> "" Then
                                        .Parameters.AddWithValue("@Description", itemLineObject.Desc)
                                        subsql1 += ",Description"
                                        subsql2 += ",@Description"
                                    End If
                                    ' The same invariant Decimal parse as for direct item lines. A
                                    ' quantity such as "2.5" is kept exactly.
                                    If itemLineObject.Quantity <> "" Then
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(itemLineObject.Quantity, System.Globalization.CultureInfo.InvariantCulture))
                                        subsql1 += ",Quantity"
                                        subsql2 += ",@Quantity"
                                    End If
                                    If itemLineObject.UnitOfMeasure <> "" Then
                                        .Parameters.AddWithValue("@UnitOfMeasure", itemLineObject.UnitOfMeasure)
                                        subsql1 += ",UnitOfMeasure"
                                        subsql2 += ",@UnitOfMeasure"
                                    End If
                                    If itemLineObject.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", itemLineObject.OverrideUOMSetRef_ListID)
                                        subsql1 += ",OverrideUOMSetRef_ListID"
                                        subsql2 += ",@OverrideUOMSetRef_ListID"
                                    End If
                                    If itemLineObject.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", itemLineObject.OverrideUOMSetRef_FullName)
                                        subsql1 += ",OverrideUOMSetRef_FullName"
                                        subsql2 += ",@OverrideUOMSetRef_FullName"
                                    End If
                                    If itemLineObject.Cost <> "" Then
                                        .Parameters.AddWithValue("@Cost", Convert.ToDecimal(itemLineObject.Cost, System.Globalization.CultureInfo.InvariantCulture))
                                        subsql1 += ",Cost"
                                        subsql2 += ",@Cost"
                                    End If
                                    ' As for direct item lines, Amount is not checked against
                                    ' Quantity and Cost.
                                    If itemLineObject.Amount <> "" Then
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(itemLineObject.Amount, System.Globalization.CultureInfo.InvariantCulture))
                                        subsql1 += ",Amount"
                                        subsql2 += ",@Amount"
                                    End If
                                    If itemLineObject.CustomerRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@CustomerRef_ListID", itemLineObject.CustomerRef_ListID)
                                        subsql1 += ",CustomerRef_ListID"
                                        subsql2 += ",@CustomerRef_ListID"
                                    End If
                                    If itemLineObject.CustomerRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@CustomerRef_FullName", itemLineObject.CustomerRef_FullName)
                                        subsql1 += ",CustomerRef_FullName"
                                        subsql2 += ",@CustomerRef_FullName"
                                    End If

                                    If itemLineObject.ClassRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", itemLineObject.ClassRef_ListID)
                                        subsql1 += ",ClassRef_ListID"
                                        subsql2 += ",@ClassRef_ListID"
                                    End If
                                    If itemLineObject.ClassRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", itemLineObject.ClassRef_FullName)
                                        subsql1 += ",ClassRef_FullName"
                                        subsql2 += ",@ClassRef_FullName"
                                    End If
                                    If itemLineObject.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", itemLineObject.SalesTaxCodeRef_ListID)
                                        subsql1 += ",SalesTaxCodeRef_ListID"
                                        subsql2 += ",@SalesTaxCodeRef_ListID"
                                    End If
                                    If itemLineObject.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", itemLineObject.SalesTaxCodeRef_FullName)
                                        subsql1 += ",SalesTaxCodeRef_FullName"
                                        subsql2 += ",@SalesTaxCodeRef_FullName"
                                    End If
                                    If itemLineObject.BillableStatus <> "" Then
                                        .Parameters.AddWithValue("@BillableStatus", itemLineObject.BillableStatus)
                                        subsql1 += ",BillableStatus"
                                        subsql2 += ",@BillableStatus"
                                    End If
                                    If itemLineObject.LinkedTxnID <> "" Then
                                        .Parameters.AddWithValue("@LinkedTxnID", itemLineObject.LinkedTxnID)
                                        subsql1 += ",LinkedTxnID"
                                        subsql2 += ",@LinkedTxnID"
                                    End If
                                    If itemLineObject.LinkedTxnLineID <> "" Then
                                        .Parameters.AddWithValue("@LinkedTxnLineID", itemLineObject.LinkedTxnLineID)
                                        subsql1 += ",LinkedTxnLineID"
                                        subsql2 += ",@LinkedTxnLineID"
                                    End If

                                    If itemLineObject.CustomField1 <> "" Then
                                        .Parameters.AddWithValue("@CustomField1", itemLineObject.CustomField1)
                                        subsql1 += ",CustomField1"
                                        subsql2 += ",@CustomField1"
                                    End If
                                    If itemLineObject.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@CustomField2", itemLineObject.CustomField2)
                                        subsql1 += ",CustomField2"
                                        subsql2 += ",@CustomField2"
                                    End If
                                    If itemLineObject.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@CustomField3", itemLineObject.CustomField3)
                                        subsql1 += ",CustomField3"
                                        subsql2 += ",@CustomField3"
                                    End If
                                    If itemLineObject.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@CustomField4", itemLineObject.CustomField4)
                                        subsql1 += ",CustomField4"
                                        subsql2 += ",@CustomField4"
                                    End If
                                    If itemLineObject.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@CustomField5", itemLineObject.CustomField5)
                                        subsql1 += ",CustomField5"
                                        subsql2 += ",@CustomField5"
                                    End If
                                    If itemLineObject.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@CustomField6", itemLineObject.CustomField6)
                                        subsql1 += ",CustomField6"
                                        subsql2 += ",@CustomField6"
                                    End If
                                    If itemLineObject.CustomField7 <> "" Then
                                        .Parameters.AddWithValue("@CustomField7", itemLineObject.CustomField7)
                                        subsql1 += ",CustomField7"
                                        subsql2 += ",@CustomField7"
                                    End If
                                    If itemLineObject.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@CustomField8", itemLineObject.CustomField8)
                                        subsql1 += ",CustomField8"
                                        subsql2 += ",@CustomField8"
                                    End If
                                    If itemLineObject.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@CustomField9", itemLineObject.CustomField9)
                                        subsql1 += ",CustomField9"
                                        subsql2 += ",@CustomField9"
                                    End If
                                    If itemLineObject.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@CustomField10", itemLineObject.CustomField10)
                                        subsql1 += ",CustomField10"
                                        subsql2 += ",@CustomField10"
                                    End If
                                    If itemLineObject.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@CustomField11", itemLineObject.CustomField11)
                                        subsql1 += ",CustomField11"
                                        subsql2 += ",@CustomField11"
                                    End If
                                    If itemLineObject.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@CustomField12", itemLineObject.CustomField12)
                                        subsql1 += ",CustomField12"
                                        subsql2 += ",@CustomField12"
                                    End If
                                    If itemLineObject.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@CustomField13", itemLineObject.CustomField13)
                                        subsql1 += ",CustomField13"
                                        subsql2 += ",@CustomField13"
                                    End If
                                    If itemLineObject.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@CustomField14", itemLineObject.CustomField14)
                                        subsql1 += ",CustomField14"
                                        subsql2 += ",@CustomField14"
                                    End If
                                    If itemLineObject.CustomField15 <> "" Then
                                        .Parameters.AddWithValue("@CustomField15", itemLineObject.CustomField15)
                                        subsql1 += ",CustomField15"
                                        subsql2 += ",@CustomField15"
                                    End If

                                    ' PARENT_IDKEY for a nested line is also taken from the line
                                    ' object, not from the transaction or the group.
                                    If itemLineObject.PARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", itemLineObject.PARENT_IDKEY)
                                        subsql1 += ",PARENT_IDKEY"
                                        subsql2 += ",@PARENT_IDKEY"
                                    End If

                                    ' GroupPARENT_IDKEY is written only when the nested line
                                    ' object already carries it. This loop does not fill it from
                                    ' the enclosing group's TxnLineID.
                                    If itemLineObject.GroupPARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", itemLineObject.GroupPARENT_IDKEY)
                                        subsql1 += ",GroupPARENT_IDKEY"
                                        subsql2 += ",@GroupPARENT_IDKEY"
                                    End If

                                    ' Same SeqNum rule as the other lines: Nothing and an empty
                                    ' string are both skipped, and any other text must parse as an
                                    ' Int32.
                                    If itemLineObject.SeqNum <> Nothing Then
                                        .Parameters.AddWithValue("@SeqNum", Int32.Parse(itemLineObject.SeqNum))
                                        subsql1 += ",SeqNum"
                                        subsql2 += ",@SeqNum"
                                    End If


                                    ' For example, a nested line with TxnLineID, ItemRef_ListID
                                    ' and GroupPARENT_IDKEY set builds INSERT INTO itemlineret (
                                    ' TxnLineID,ItemRef_ListID,GroupPARENT_IDKEY ) VALUES (
                                    ' @TxnLineID,@ItemRef_ListID,@GroupPARENT_IDKEY ).
                                    sql = sql & subsql1 & " ) VALUES ( " & subsql2 & " )"
                                    ' The connection is attached here because each nested command
                                    ' is created without one.
                                    .Connection = oConnMySQL
                                    .CommandType = CommandType.Text
                                    .CommandText = sql
                                End With
                                ' Each nested line is inserted at once. A failure here sends
                                ' control to the Catch, with sql holding this nested line's
                                ' statement.
                                commandMySQL.ExecuteNonQuery()
                                commandMySQL.Dispose()
                            Next

                        Next
                        ' Reached only after every group line of this transaction and all of their
                        ' nested lines have been inserted. The group deletes, the nested-line
                        ' deletes and all the inserts are then committed together.
                        ExecMySQLTxnText("COMMIT")
                    Catch ex As Exception
                        If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                        ' The rollback covers the nested-line deletes keyed by group TxnLineID as
                        ' well as the group delete keyed by TxnID.
                        RollbackMySQLTxn()
                        ' A failure in a group line or in any of its nested lines ends the rest of
                        ' this transaction's groups. The deletes and the rows written before the
                        ' failure are rolled back, and the pass moves on to the next transaction.
                        glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & _CreditCardCredit.TxnID & ". " & sql & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating MySQL server db", ex.Message, "", Nothing)
                    End Try
                Else
                    ' Only itemgrouplineret rows for this TxnID are removed on this path. No
                    ' nested-line delete runs, because there is no group line to take a TxnLineID
                    ' from. Like the other Else branches, this runs outside the Try.
                    DeleteChildRecordFromDB("itemgrouplineret", _CreditCardCredit.TxnID)
                End If
            Next
#End Region
#End Region
        End If


    End Sub

#End Region

End Class
