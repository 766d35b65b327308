Option Strict Off
Option Explicit On

Imports System.Data.SqlClient

Partial Public Class CreditCardCharges

    ''' <summary>
    ''' Writes each charge in _creditCardChargeList to creditcardcharge. It updates when a row with
    ''' the same TxnID is found and inserts otherwise. When gSupportSubTablesPopulate is set, it
    ''' then writes the charges' expense, item and item group lines. oConnSQL must already be open,
    ''' because this method never opens or closes it. A failing statement is logged against its
    ''' record and the run continues. An empty list writes nothing and raises no events.
    ''' </summary>
    Private Sub SQLServerPopulate(ByVal _creditCardChargeList As List(Of CreditCardCharge))
        ' query holds only the COUNT lookup text. sqlquery holds whichever update or insert
        ' statement was built last, for the header or for any line pass, and it is the text each
        ' Catch writes to the log.
        Dim query As String = ""
        Dim sqlquery As String = ""
        ' fields collects the comma-joined column names of an insert and values collects the
        ' matching @-prefixed placeholders. For example, "TxnID,Amount" pairs with
        ' "@TxnID,@Amount", and the two are spliced into the statement in that order.
        Dim fields As String = ""
        Dim values As String = ""
        ' Declared once for the whole method and never reset per record, so a value is carried
        ' from one record to the next. It is typed as Object, and Option Strict Off makes the
        ' later "> 0" test a late-bound comparison against the boxed Integer that ExecuteScalar
        ' returns.
        Dim gRecordCount As Object = 0
        ' The Try sits inside the loop body, so one charge that throws does not stop the charges
        ' after it. If the list itself is Nothing, For Each throws here, outside any Try, and the
        ' exception reaches the caller.
        For Each qbCreditCardCharge As CreditCardCharge In _creditCardChargeList
            Try
                ' StatusEvent carries the same text for every charge. It is raised before the
                ' progress and cancel handling, so a listener hears it even for the charge at
                ' which the run stops.
                RaiseEvent StatusEvent("Sending to database: CreditCardCharge")

                ' The record is counted and reported before the cancellation check. After a
                ' cancel, gRecordSent therefore includes one record that was never written. This
                ' method does not reset the counter.
                gRecordSent += 1
                ' gtotalRecord is read as given and is never set in this method. If gRecordSent
                ' started at 0, the first charge reports 1 of gtotalRecord and the tenth reports
                ' 10.
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' Cancellation is checked once per charge, before any statement for it runs. Exit
                ' Sub abandons the remaining charges and all three line passes, and rows already
                ' written stay in place.
                If gCancel Then
                    ' CancelEvent is the last event this method raises on a cancel. No StatusEvent
                    ' or RecordEvent follows, and no line pass runs.
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' The existence lookup runs only when gSupportUserDataField is set, gAppendData
                ' is empty or a refresh is writing. When it is skipped, gRecordCount keeps whatever
                ' it already held. On the first record that is 0, so the record is inserted. On a
                ' later record it is the count from an earlier record's lookup, and that old count
                ' decides between update and insert for this one.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    ' The lookup keeps its text in query rather than sqlquery, so the Catch
                    ' message never shows this statement.
                    query = "SELECT COUNT(*) FROM creditcardcharge WHERE TxnID = @TxnID"
                    ' The command is bound to oConnSQL when it is created. If that connection is
                    ' not open, ExecuteScalar throws InvalidOperationException. The record then
                    ' lands in the Catch, and so does every later record that reaches this lookup.
                    commandSQL = New SqlCommand(query, oConnSQL)
                    ' A Nothing TxnID is sent as an empty string rather than DBNull, so the lookup
                    ' still runs and counts rows whose TxnID is the empty string.
                    commandSQL.Parameters.AddWithValue("@TxnID", If(qbCreditCardCharge.TxnID, ""))
                    ' COUNT(*) never yields NULL, so ExecuteScalar returns an Integer here, 0 when
                    ' no row has this TxnID. The command goes through the shared commandSQL field,
                    ' which the update or insert branch then replaces with a new SqlCommand.
                    gRecordCount = commandSQL.ExecuteScalar
                    ' The command is disposed as soon as the scalar has been read. commandSQL
                    ' still refers to the disposed object until the update or insert branch
                    ' assigns a new SqlCommand.
                    commandSQL.Dispose()
                End If
                ' Any count above zero takes the update path. If two rows share the TxnID, both
                ' are updated, because the statement matches on TxnID alone.
                If gRecordCount > 0 Then ' Exists - Update
                    ' Columns whose source value is empty are left out of the statement, so an
                    ' empty field in the source never clears a value already stored. Example, for
                    ' a record with only TimeCreated, Amount and TxnID set: "UPDATE
                    ' creditcardcharge Set TimeCreated=@TimeCreated,Amount=@Amount,LSData=@LSData
                    ' WHERE TxnID=@TxnID".
                    sqlquery = "UPDATE creditcardcharge Set "
                    ' The new command has no connection or text yet. Both are set at the end of
                    ' the With block, once every fragment has been appended.
                    commandSQL = New SqlCommand
                    With commandSQL
                        .Parameters.Clear()
                        ' TimeCreated is the only SET fragment with no leading comma. Every later
                        ' fragment starts with "," and relies on a column already being written
                        ' ahead of it. If the columns are reordered, TimeCreated has to stay
                        ' first.
                        If qbCreditCardCharge.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture. Text it cannot
                            ' read throws FormatException, which sends the whole record to the
                            ' Catch with nothing written for it.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(qbCreditCardCharge.TimeCreated))
                            sqlquery = sqlquery & "TimeCreated=@TimeCreated"
                        End If
                        ' Under VB string comparison a Nothing string equals "", so a Nothing
                        ' property is skipped exactly like an empty one. This holds for every "<>
                        ' """ test in the method.
                        If qbCreditCardCharge.TimeModified <> "" Then
                            ' TimeModified is parsed with the current culture, like TimeCreated. A
                            ' date-only text gives a DateTime at midnight.
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(qbCreditCardCharge.TimeModified))
                            sqlquery = sqlquery & ",TimeModified=@TimeModified"
                        End If
                        If qbCreditCardCharge.EditSequence <> "" Then
                            ' Text values are passed to AddWithValue unchanged, so the parameter
                            ' type is inferred from the string and the text is not parsed or
                            ' trimmed here.
                            .Parameters.AddWithValue("@EditSequence", qbCreditCardCharge.EditSequence)
                            sqlquery = sqlquery & ",EditSequence=@EditSequence"
                        End If
                        If qbCreditCardCharge.TxnNumber <> "" Then
                            ' Int32.Parse accepts only whole-number text within Int32 range.
                            ' "12.5" throws FormatException and "2147483648" throws
                            ' OverflowException, and either one skips the record through the
                            ' Catch.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(qbCreditCardCharge.TxnNumber))
                            sqlquery = sqlquery & ",TxnNumber=@TxnNumber"
                        End If
                        If qbCreditCardCharge.AccountRef_ListID <> "" Then
                            ' The ListID and FullName of each reference are tested separately. A
                            ' row can therefore receive one of the pair without the other, and an
                            ' update then leaves the unsent column as it was.
                            .Parameters.AddWithValue("@AccountRef_ListID", qbCreditCardCharge.AccountRef_ListID)
                            sqlquery = sqlquery & ",AccountRef_ListID=@AccountRef_ListID"
                        End If
                        If qbCreditCardCharge.AccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@AccountRef_FullName", qbCreditCardCharge.AccountRef_FullName)
                            sqlquery = sqlquery & ",AccountRef_FullName=@AccountRef_FullName"
                        End If
                        If qbCreditCardCharge.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", qbCreditCardCharge.PayeeEntityRef_ListID)
                            sqlquery = sqlquery & ",PayeeEntityRef_ListID=@PayeeEntityRef_ListID"
                        End If
                        If qbCreditCardCharge.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", qbCreditCardCharge.PayeeEntityRef_FullName)
                            sqlquery = sqlquery & ",PayeeEntityRef_FullName=@PayeeEntityRef_FullName"
                        End If
                        If qbCreditCardCharge.TxnDate <> "" Then
                            ' TxnDate is parsed with the current culture, so the same text can
                            ' read as a different day on machines with different date settings.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(qbCreditCardCharge.TxnDate))
                            sqlquery = sqlquery & ",TxnDate=@TxnDate"
                        End If
                        If qbCreditCardCharge.Amount <> "" Then
                            ' Convert.ToDecimal uses the invariant culture's separators, so
                            ' "1234.50" is read as 1234.50 on any machine. Text that does not
                            ' parse skips the record through the Catch.
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(qbCreditCardCharge.Amount, Globalization.CultureInfo.InvariantCulture))
                            sqlquery = sqlquery & ",Amount=@Amount"
                        End If
                        If qbCreditCardCharge.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", qbCreditCardCharge.CurrencyRef_ListID)
                            sqlquery = sqlquery & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If
                        If qbCreditCardCharge.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", qbCreditCardCharge.CurrencyRef_FullName)
                            sqlquery = sqlquery & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If
                        If qbCreditCardCharge.ExchangeRate <> "" Then
                            ' Convert.ToDecimal with a format provider accepts the invariant
                            ' thousands separator and a leading sign. "1,234.50" is read as
                            ' 1234.50 and "-5" as -5.
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(qbCreditCardCharge.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            sqlquery = sqlquery & ",ExchangeRate=@ExchangeRate"
                        End If
                        If qbCreditCardCharge.AmountInHomeCurrency <> "" Then
                            ' AmountInHomeCurrency is converted on its own. Nothing here checks it
                            ' against Amount times ExchangeRate, so each column stores exactly the
                            ' value supplied.
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(qbCreditCardCharge.AmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            sqlquery = sqlquery & ",AmountInHomeCurrency=@AmountInHomeCurrency"
                        End If
                        If qbCreditCardCharge.RefNumber <> "" Then
                            ' RefNumber stays text, so leading zeros such as "007" reach the
                            ' column unchanged.
                            .Parameters.AddWithValue("@RefNumber", qbCreditCardCharge.RefNumber)
                            sqlquery = sqlquery & ",RefNumber=@RefNumber"
                        End If
                        If qbCreditCardCharge.Memo <> "" Then
                            ' The parameter is @FooMemo while the column is [Memo]. The only
                            ' requirement is that the parameter name matches the placeholder
                            ' appended on the next line. The same pairing is used in the insert
                            ' path and in the expense lines.
                            .Parameters.AddWithValue("@FooMemo", qbCreditCardCharge.Memo)
                            sqlquery = sqlquery & ",[Memo]=@FooMemo"
                        End If
                        If qbCreditCardCharge.IsTaxIncluded <> "" Then
                            ' Convert.ToBoolean on a string accepts only "True" or "False",
                            ' ignoring case and surrounding white space. "1" or "Y" throws
                            ' FormatException and the record is skipped.
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(qbCreditCardCharge.IsTaxIncluded))
                            sqlquery = sqlquery & ",IsTaxIncluded=@IsTaxIncluded"
                        End If
                        If qbCreditCardCharge.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", qbCreditCardCharge.SalesTaxCodeRef_ListID)
                            sqlquery = sqlquery & ",SalesTaxCodeRef_ListID=@SalesTaxCodeRef_ListID"
                        End If
                        If qbCreditCardCharge.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", qbCreditCardCharge.SalesTaxCodeRef_FullName)
                            sqlquery = sqlquery & ",SalesTaxCodeRef_FullName=@SalesTaxCodeRef_FullName"
                        End If
                        If qbCreditCardCharge.ExternalGUID <> "" Then
                            ' ExternalGUID is sent as a string and is not parsed into a Guid. If
                            ' the column cannot accept the text, ExecuteNonQuery throws and the
                            ' record goes to the Catch.
                            .Parameters.AddWithValue("@ExternalGUID", qbCreditCardCharge.ExternalGUID)
                            sqlquery = sqlquery & ",ExternalGUID=@ExternalGUID"
                        End If
                        ' LSData is written as an empty string on every update, whatever the
                        ' record holds. It is the only column here that is not guarded by a
                        ' source-value check. The insert path never names LSData, so a new row
                        ' gets whatever the table supplies for an omitted column. UserData, below
                        ' it, is written only when non-empty, like the other columns.
                        .Parameters.AddWithValue("@LSData", "")
                        ' LSData is appended before the Replace on the next line, so the SET list
                        ' is never empty. When every guarded column is empty, the text at this
                        ' point is "UPDATE creditcardcharge Set ,LSData=@LSData".
                        sqlquery = sqlquery & ",LSData=@LSData"
                        ' The Replace strips the comma that is left when TimeCreated was empty.
                        ' For example, "...Set ,Amount=@Amount,LSData=@LSData" becomes "...Set
                        ' Amount=@Amount,LSData=@LSData". It matches only directly after "Set ",
                        ' so when TimeCreated is present it finds nothing to change.
                        sqlquery = sqlquery.Replace("UPDATE creditcardcharge Set ,", "UPDATE creditcardcharge Set ")
                        ' UserData is appended after the Replace. Because LSData is already in the
                        ' list, the leading comma of this fragment always follows an existing
                        ' column.
                        If qbCreditCardCharge.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", qbCreditCardCharge.UserData)
                            sqlquery = sqlquery & ",UserData=@UserData"
                        End If
                        ' The row is matched on the same TxnID value the existence check counted.
                        .Parameters.AddWithValue("@TxnID", If(qbCreditCardCharge.TxnID, ""))
                        ' The WHERE clause is appended after every SET fragment, including
                        ' UserData. A full statement therefore ends
                        ' "...,LSData=@LSData,UserData=@UserData WHERE TxnID=@TxnID".
                        sqlquery = sqlquery & " WHERE TxnID=@TxnID"
                        ' The command reuses the shared connection, and its open state is taken as
                        ' given, as in the lookup.
                        .Connection = oConnSQL
                        ' CommandType.Text marks CommandText as a SQL statement rather than a
                        ' stored procedure name.
                        .CommandType = CommandType.Text
                        .CommandText = sqlquery
                    End With
                    ' No transaction wraps these statements, so each one commits on its own. A
                    ' later failure or a cancellation does not undo rows already written for
                    ' earlier records.
                    commandSQL.ExecuteNonQuery()
                    ' Disposing the command leaves oConnSQL open for the next statement.
                    commandSQL.Dispose()
                    ' The counter is incremented only after ExecuteNonQuery returns, so a
                    ' statement that throws adds to neither gRowsUpdated nor gRowsAdded. An update
                    ' that matches no row is still counted, because the affected-row count is not
                    ' read.
                    gRowsUpdated += 1
                Else ' Insert
                    ' fields, values and sqlquery are shared by every statement in the method, so
                    ' each insert clears them before building its own text.
                    fields = ""
                    values = ""
                    ' The opening "( " here and the " )" appended later produce the spacing shown
                    ' in the example, "( TxnID,... )".
                    sqlquery = "INSERT INTO creditcardcharge ( "
                    commandSQL = New SqlCommand
                    With commandSQL
                        .Parameters.Clear()
                        ' TxnID is the only insert column with no leading comma; every later
                        ' column starts with "," and relies on it being first. Example, for a
                        ' record with TxnID, TimeCreated and Amount set: "INSERT INTO
                        ' creditcardcharge ( TxnID,TimeCreated,Amount ) VALUES (
                        ' @TxnID,@TimeCreated,@Amount )".
                        If qbCreditCardCharge.TxnID <> "" Then
                            ' The update path sends If(TxnID, "") as its parameter. Here TxnID is
                            ' used directly, because this branch runs only once the value is known
                            ' to be non-empty.
                            .Parameters.AddWithValue("@TxnID", qbCreditCardCharge.TxnID)
                            fields = fields & "TxnID"
                            values = values & "@TxnID"
                        End If
                        If qbCreditCardCharge.TimeCreated <> "" Then
                            ' TimeCreated is parsed with the current culture, exactly as in the
                            ' update path. The insert carries the same risk of a FormatException
                            ' that skips the record.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(qbCreditCardCharge.TimeCreated))
                            fields = fields & ",TimeCreated"
                            values = values & ",@TimeCreated"
                        End If
                        If qbCreditCardCharge.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(qbCreditCardCharge.TimeModified))
                            fields = fields & ",TimeModified"
                            values = values & ",@TimeModified"
                        End If
                        If qbCreditCardCharge.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", qbCreditCardCharge.EditSequence)
                            fields = fields & ",EditSequence"
                            values = values & ",@EditSequence"
                        End If
                        If qbCreditCardCharge.TxnNumber <> "" Then
                            ' TxnNumber goes through Int32.Parse, as in the update path. A value
                            ' out of Int32 range skips the record before any insert runs.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(qbCreditCardCharge.TxnNumber))
                            fields = fields & ",TxnNumber"
                            values = values & ",@TxnNumber"
                        End If
                        If qbCreditCardCharge.AccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@AccountRef_ListID", qbCreditCardCharge.AccountRef_ListID)
                            fields = fields & ",AccountRef_ListID"
                            values = values & ",@AccountRef_ListID"
                        End If
                        If qbCreditCardCharge.AccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@AccountRef_FullName", qbCreditCardCharge.AccountRef_FullName)
                            fields = fields & ",AccountRef_FullName"
                            values = values & ",@AccountRef_FullName"
                        End If
                        If qbCreditCardCharge.PayeeEntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_ListID", qbCreditCardCharge.PayeeEntityRef_ListID)
                            fields = fields & ",PayeeEntityRef_ListID"
                            values = values & ",@PayeeEntityRef_ListID"
                        End If
                        If qbCreditCardCharge.PayeeEntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PayeeEntityRef_FullName", qbCreditCardCharge.PayeeEntityRef_FullName)
                            fields = fields & ",PayeeEntityRef_FullName"
                            values = values & ",@PayeeEntityRef_FullName"
                        End If
                        If qbCreditCardCharge.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(qbCreditCardCharge.TxnDate))
                            fields = fields & ",TxnDate"
                            values = values & ",@TxnDate"
                        End If
                        If qbCreditCardCharge.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(qbCreditCardCharge.Amount, Globalization.CultureInfo.InvariantCulture))
                            fields = fields & ",Amount"
                            values = values & ",@Amount"
                        End If
                        If qbCreditCardCharge.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", qbCreditCardCharge.CurrencyRef_ListID)
                            fields = fields & ",CurrencyRef_ListID"
                            values = values & ",@CurrencyRef_ListID"
                        End If
                        If qbCreditCardCharge.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", qbCreditCardCharge.CurrencyRef_FullName)
                            fields = fields & ",CurrencyRef_FullName"
                            values = values & ",@CurrencyRef_FullName"
                        End If
                        If qbCreditCardCharge.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(qbCreditCardCharge.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            fields = fields & ",ExchangeRate"
                            values = values & ",@ExchangeRate"
                        End If
                        If qbCreditCardCharge.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(qbCreditCardCharge.AmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            fields = fields & ",AmountInHomeCurrency"
                            values = values & ",@AmountInHomeCurrency"
                        End If
                        If qbCreditCardCharge.RefNumber <> "" Then
                            ' RefNumber is inserted as text, with no parsing, as in the update
                            ' path.
                            .Parameters.AddWithValue("@RefNumber", qbCreditCardCharge.RefNumber)
                            fields = fields & ",RefNumber"
                            values = values & ",@RefNumber"
                        End If
                        If qbCreditCardCharge.Memo <> "" Then
                            ' The insert uses the same @FooMemo placeholder for the [Memo] column
                            ' as the update, and it is appended to values in step with fields.
                            .Parameters.AddWithValue("@FooMemo", qbCreditCardCharge.Memo)
                            fields = fields & ",[Memo]"
                            values = values & ",@FooMemo"
                        End If
                        If qbCreditCardCharge.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(qbCreditCardCharge.IsTaxIncluded))
                            fields = fields & ",IsTaxIncluded"
                            values = values & ",@IsTaxIncluded"
                        End If
                        If qbCreditCardCharge.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", qbCreditCardCharge.SalesTaxCodeRef_ListID)
                            fields = fields & ",SalesTaxCodeRef_ListID"
                            values = values & ",@SalesTaxCodeRef_ListID"
                        End If
                        If qbCreditCardCharge.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", qbCreditCardCharge.SalesTaxCodeRef_FullName)
                            fields = fields & ",SalesTaxCodeRef_FullName"
                            values = values & ",@SalesTaxCodeRef_FullName"
                        End If
                        If qbCreditCardCharge.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", qbCreditCardCharge.ExternalGUID)
                            fields = fields & ",ExternalGUID"
                            values = values & ",@ExternalGUID"
                        End If
                        If qbCreditCardCharge.UserData <> "" Then
                            ' UserData is the last insert column. Unlike the update, the insert
                            ' adds no LSData column after it.
                            .Parameters.AddWithValue("@UserData", qbCreditCardCharge.UserData)
                            fields = fields & ",UserData"
                            values = values & ",@UserData"
                        End If
                        ' fields and values are built under the same conditions and in the same
                        ' order, so the nth column always pairs with the nth placeholder. A new
                        ' column has to be appended to both inside the same If.
                        sqlquery = sqlquery & fields & " ) VALUES ( " & values & " )"
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlquery
                    End With
                    ' Runs on the shared oConnSQL. An insert rejected by the database throws here,
                    ' is caught below, and leaves gRowsAdded unchanged.
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsAdded += 1
                End If

            Catch ex As Exception
                ' The IsNot Nothing check covers an exception raised while commandSQL has not yet
                ' been assigned. Otherwise it is the command whose statement or parameter building
                ' failed.
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                ' sqlquery is reassigned only once the update or insert branch starts. A failure
                ' during the existence check therefore logs the statement left over from the
                ' previous record, or an empty string on the first record. One failed record is
                ' logged and recorded through NewError, and the loop carries on with the next
                ' record.
                glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & qbCreditCardCharge.TxnID & ". " & sqlquery & " " & ex.Message, gMyName, False)
                ' Header failures are filed under TableNameQB, while the line passes pass literal
                ' names. The key is the charge's TxnID, which may be Nothing, in which case the
                ' concatenation in the log line uses an empty string.
                NewError(TableNameQB, "Populating Sql server db", ex.Message, qbCreditCardCharge.TxnID)
            End Try
        Next

        ' Lines are written only after every charge header has been processed. This happens in
        ' three separate passes over the same list: expense lines for all charges, then item
        ' lines, then item group lines. The passes do not look at whether a charge's own header
        ' write failed, so that charge's lines are still inserted.
        If gSupportSubTablesPopulate Then

            ' This pass walks the same list in the same order as the header loop, so expense lines
            ' are written charge by charge in list order.
            For Each qbCreditCardCharge As CreditCardCharge In _creditCardChargeList

                ' Count on a Nothing list throws, and this check sits outside any Try, so each
                ' charge's list must be an empty list rather than Nothing. A charge with no
                ' expense lines reaches only the DeleteChildRecordFromDB call in the Else below,
                ' which removes whatever expenselineret already holds for it.
                If qbCreditCardCharge.expenseLineRetList.Count > 0 Then
                    ' Cancellation is polled once per charge that has expense lines, not between
                    ' individual lines. A charge with no lines gets only the Else delete, without
                    ' a check.
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If
                    ' Runs once per charge, before any of its lines are inserted. It sits outside
                    ' the per-line Try, so anything thrown here ends the whole method instead of
                    ' being logged against a line.
                    DeleteChildRecordFromDB("expenselineret", qbCreditCardCharge.TxnID)
                    ' The status text names the line table. It is raised once per charge that has
                    ' expense lines, not once per line.
                    RaiseEvent StatusEvent("Sending to database: ExpenseLineRet")
                    ' iLoop and iCount restart for every charge. RecordEvent in this pass
                    ' therefore reports progress within one charge's lines, such as 3 of 7, and
                    ' not across the whole list.
                    Dim iLoop As Long = 0
                    Dim iCount As Long = qbCreditCardCharge.expenseLineRetList.Count
                    ' Lines are inserted in list order. The SeqNum column receives only the value
                    ' each line object already holds, and this method does not number the lines.
                    For Each iExpenseLineRet As ExpenseLineRet In qbCreditCardCharge.expenseLineRetList
                        ' A failing line is logged under its own TxnLineID and skipped, and the
                        ' charge's other lines are still inserted.
                        Try
                            ' iLoop is incremented before any step that can throw, so a line that
                            ' fails still advances the reported progress.
                            iLoop += 1
                            RaiseEvent RecordEvent(iLoop, iCount)
                            fields = ""
                            values = ""
                            ' The statement is rebuilt from scratch for each line. Together with
                            ' the reset of fields and values above, this keeps the previous line's
                            ' columns out of this one.
                            sqlquery = "INSERT INTO expenselineret ( "
                            commandSQL = New SqlCommand
                            With commandSQL
                                .Parameters.Clear()
                                ' TxnLineID is the only expense column with no leading comma, the
                                ' same first-column rule that TxnID follows in the header insert.
                                If iExpenseLineRet.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", iExpenseLineRet.TxnLineID)
                                    fields = fields & "TxnLineID"
                                    values = values & "@TxnLineID"
                                End If
                                If iExpenseLineRet.AccountRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@AccountRef_ListID", iExpenseLineRet.AccountRef_ListID)
                                    fields = fields & ",AccountRef_ListID"
                                    values = values & ",@AccountRef_ListID"
                                End If
                                If iExpenseLineRet.AccountRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@AccountRef_FullName", iExpenseLineRet.AccountRef_FullName)
                                    fields = fields & ",AccountRef_FullName"
                                    values = values & ",@AccountRef_FullName"
                                End If
                                If iExpenseLineRet.Amount <> "" Then
                                    ' Line amounts use the invariant culture, like the header
                                    ' amounts, so "12.50" reads the same on every machine.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(iExpenseLineRet.Amount, Globalization.CultureInfo.InvariantCulture))
                                    fields = fields & ",Amount"
                                    values = values & ",@Amount"
                                End If
                                If iExpenseLineRet.Memo <> "" Then
                                    .Parameters.AddWithValue("@FooMemo", iExpenseLineRet.Memo)
                                    fields = fields & ",[Memo]"
                                    values = values & ",@FooMemo"
                                End If
                                If iExpenseLineRet.CustomerRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_ListID", iExpenseLineRet.CustomerRef_ListID)
                                    fields = fields & ",CustomerRef_ListID"
                                    values = values & ",@CustomerRef_ListID"
                                End If
                                If iExpenseLineRet.CustomerRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_FullName", iExpenseLineRet.CustomerRef_FullName)
                                    fields = fields & ",CustomerRef_FullName"
                                    values = values & ",@CustomerRef_FullName"
                                End If
                                If iExpenseLineRet.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", iExpenseLineRet.ClassRef_ListID)
                                    fields = fields & ",ClassRef_ListID"
                                    values = values & ",@ClassRef_ListID"
                                End If
                                If iExpenseLineRet.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", iExpenseLineRet.ClassRef_FullName)
                                    fields = fields & ",ClassRef_FullName"
                                    values = values & ",@ClassRef_FullName"
                                End If
                                If iExpenseLineRet.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", iExpenseLineRet.SalesTaxCodeRef_ListID)
                                    fields = fields & ",SalesTaxCodeRef_ListID"
                                    values = values & ",@SalesTaxCodeRef_ListID"
                                End If
                                If iExpenseLineRet.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", iExpenseLineRet.SalesTaxCodeRef_FullName)
                                    fields = fields & ",SalesTaxCodeRef_FullName"
                                    values = values & ",@SalesTaxCodeRef_FullName"
                                End If
                                If iExpenseLineRet.BillableStatus <> "" Then
                                    ' BillableStatus is stored as text, as supplied, and is not
                                    ' checked against any list of values.
                                    .Parameters.AddWithValue("@BillableStatus", iExpenseLineRet.BillableStatus)
                                    fields = fields & ",BillableStatus"
                                    values = values & ",@BillableStatus"
                                End If
                                If iExpenseLineRet.SalesRepRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_ListID", iExpenseLineRet.SalesRepRef_ListID)
                                    fields = fields & ",SalesRepRef_ListID"
                                    values = values & ",@SalesRepRef_ListID"
                                End If
                                If iExpenseLineRet.SalesRepRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_FullName", iExpenseLineRet.SalesRepRef_FullName)
                                    fields = fields & ",SalesRepRef_FullName"
                                    values = values & ",@SalesRepRef_FullName"
                                End If
                                If iExpenseLineRet.CustomField1 <> "" Then
                                    ' CustomField1 through CustomField15 all follow one pattern. A
                                    ' further field needs its own If that appends the column and
                                    ' the placeholder together.
                                    .Parameters.AddWithValue("@CustomField1", iExpenseLineRet.CustomField1)
                                    fields = fields & ",CustomField1"
                                    values = values & ",@CustomField1"
                                End If
                                If iExpenseLineRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", iExpenseLineRet.CustomField2)
                                    fields = fields & ",CustomField2"
                                    values = values & ",@CustomField2"
                                End If
                                If iExpenseLineRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", iExpenseLineRet.CustomField3)
                                    fields = fields & ",CustomField3"
                                    values = values & ",@CustomField3"
                                End If
                                If iExpenseLineRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", iExpenseLineRet.CustomField4)
                                    fields = fields & ",CustomField4"
                                    values = values & ",@CustomField4"
                                End If
                                If iExpenseLineRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", iExpenseLineRet.CustomField5)
                                    fields = fields & ",CustomField5"
                                    values = values & ",@CustomField5"
                                End If
                                If iExpenseLineRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", iExpenseLineRet.CustomField6)
                                    fields = fields & ",CustomField6"
                                    values = values & ",@CustomField6"
                                End If
                                If iExpenseLineRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", iExpenseLineRet.CustomField7)
                                    fields = fields & ",CustomField7"
                                    values = values & ",@CustomField7"
                                End If
                                If iExpenseLineRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", iExpenseLineRet.CustomField8)
                                    fields = fields & ",CustomField8"
                                    values = values & ",@CustomField8"
                                End If
                                If iExpenseLineRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", iExpenseLineRet.CustomField9)
                                    fields = fields & ",CustomField9"
                                    values = values & ",@CustomField9"
                                End If
                                If iExpenseLineRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", iExpenseLineRet.CustomField10)
                                    fields = fields & ",CustomField10"
                                    values = values & ",@CustomField10"
                                End If
                                If iExpenseLineRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", iExpenseLineRet.CustomField11)
                                    fields = fields & ",CustomField11"
                                    values = values & ",@CustomField11"
                                End If
                                If iExpenseLineRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", iExpenseLineRet.CustomField12)
                                    fields = fields & ",CustomField12"
                                    values = values & ",@CustomField12"
                                End If
                                If iExpenseLineRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", iExpenseLineRet.CustomField13)
                                    fields = fields & ",CustomField13"
                                    values = values & ",@CustomField13"
                                End If
                                If iExpenseLineRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", iExpenseLineRet.CustomField14)
                                    fields = fields & ",CustomField14"
                                    values = values & ",@CustomField14"
                                End If
                                If iExpenseLineRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", iExpenseLineRet.CustomField15)
                                    fields = fields & ",CustomField15"
                                    values = values & ",@CustomField15"
                                End If
                                ' PARENT_IDKEY is taken from the line object as given; this method
                                ' never sets it from the charge's TxnID. A line with an empty
                                ' PARENT_IDKEY is inserted without that column.
                                If iExpenseLineRet.PARENT_IDKEY <> "" Then
                                    ' Writing PARENT_IDKEY only when it is non-empty means a line
                                    ' without it still inserts, and the row then has whatever the
                                    ' table supplies for an omitted column.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", iExpenseLineRet.PARENT_IDKEY)
                                    fields = fields & ",PARENT_IDKEY"
                                    values = values & ",@PARENT_IDKEY"
                                End If
                                ' CStr is applied before the empty check. Int32.Parse then needs
                                ' whole-number text within Int32 range, or this line is skipped
                                ' through the Catch.
                                If CStr(iExpenseLineRet.SeqNum) <> "" Then
                                    .Parameters.AddWithValue("@SeqNum", Int32.Parse(iExpenseLineRet.SeqNum))
                                    fields = fields & ",SeqNum"
                                    values = values & ",@SeqNum"
                                End If
                                ' Example, for a line with TxnLineID, Amount, PARENT_IDKEY and
                                ' SeqNum set: "INSERT INTO expenselineret (
                                ' TxnLineID,Amount,PARENT_IDKEY,SeqNum ) VALUES (
                                ' @TxnLineID,@Amount,@PARENT_IDKEY,@SeqNum )".
                                sqlquery = sqlquery & fields & " ) VALUES ( " & values & " )"
                                ' Line inserts share oConnSQL with the header statements. No
                                ' transaction is begun in this pass, so each line commits on its
                                ' own.
                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = sqlquery
                            End With
                            ' A line rejected by the database throws here. The charge's other
                            ' lines still follow, because the Try wraps only this one line.
                            commandSQL.ExecuteNonQuery()
                            commandSQL.Dispose()
                        Catch ex As Exception
                            ' Same disposal guard as the header Catch, applied to the command of
                            ' the failing line.
                            If commandSQL IsNot Nothing Then commandSQL.Dispose()
                            ' The log holds the line's TxnLineID and the statement text with
                            ' placeholders only. Parameter values are not written, so the log does
                            ' not show the data that failed.
                            glog.LogEntry(gError, "Error Populating Sql server db. TxnLineID:" & iExpenseLineRet.TxnLineID & ". " & sqlquery & " " & ex.Message, gMyName, False)
                            ' Expense line failures are filed under "ExpenseLineRet" with the
                            ' line's TxnLineID as the key, not the charge's TxnID.
                            NewError("ExpenseLineRet", "Populating Sql server db", ex.Message, iExpenseLineRet.TxnLineID)
                        End Try
                    Next

                Else
                    ' This delete also sits outside any Try, so a throw from it ends the whole
                    ' method, just as the call in the If branch would.
                    DeleteChildRecordFromDB("expenselineret", qbCreditCardCharge.TxnID)
                End If
            Next

            ' The item line pass walks the same list again, in the same order, after the expense
            ' pass has finished or been skipped.
            For Each qbCreditCardCharge As CreditCardCharge In _creditCardChargeList

                ' This pass starts only after every charge's expense lines have been handled.
                ' Cancellation is again polled once per charge that has item lines.
                If qbCreditCardCharge.itemLineRetList.Count > 0 Then
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If
                    ' This pass runs before the item group pass, which also inserts into
                    ' itemlineret. Keeping that order keeps this call ahead of those inserts. The
                    ' lists must not be Nothing, and a charge with no item lines only has its
                    ' existing itemlineret rows deleted, as in the expense pass.
                    DeleteChildRecordFromDB("itemlineret", qbCreditCardCharge.TxnID)
                    ' The status text is raised once per charge that has item lines.
                    RaiseEvent StatusEvent("Sending to database: ItemLineRet")
                    Dim iLoop As Long = 0
                    Dim iCount As Long = qbCreditCardCharge.itemLineRetList.Count
                    ' Item lines are inserted in list order, each through its own Try, so a
                    ' failure affects only that line.
                    For Each jItemLineRet As ItemLineRet In qbCreditCardCharge.itemLineRetList
                        Try
                            iLoop += 1
                            ' Progress restarts at 1 for each charge's item lines.
                            RaiseEvent RecordEvent(iLoop, iCount)
                            fields = ""
                            values = ""
                            ' Each item line gets a fresh statement. fields and values have just
                            ' been emptied for the same reason as in the expense pass.
                            sqlquery = "INSERT INTO itemlineret ( "
                            commandSQL = New SqlCommand
                            With commandSQL
                                .Parameters.Clear()
                                ' TxnLineID is again the only column with no leading comma.
                                If jItemLineRet.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", jItemLineRet.TxnLineID)
                                    fields = fields & "TxnLineID"
                                    values = values & "@TxnLineID"
                                End If
                                ' The ItemRef ListID and FullName are tested separately, so either
                                ' one may be stored without the other.
                                If jItemLineRet.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", jItemLineRet.ItemRef_ListID)
                                    fields = fields & ",ItemRef_ListID"
                                    values = values & ",@ItemRef_ListID"
                                End If
                                If jItemLineRet.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", jItemLineRet.ItemRef_FullName)
                                    fields = fields & ",ItemRef_FullName"
                                    values = values & ",@ItemRef_FullName"
                                End If
                                If jItemLineRet.SalesRepRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_ListID", jItemLineRet.SalesRepRef_ListID)
                                    fields = fields & ",SalesRepRef_ListID"
                                    values = values & ",@SalesRepRef_ListID"
                                End If
                                If jItemLineRet.SalesRepRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesRepRef_FullName", jItemLineRet.SalesRepRef_FullName)
                                    fields = fields & ",SalesRepRef_FullName"
                                    values = values & ",@SalesRepRef_FullName"
                                End If
                                ' The InvSite and InvSiteLoc pairs follow the same independent
                                ' ListID and FullName rule.
                                If jItemLineRet.InvSiteRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", jItemLineRet.InvSiteRef_ListID)
                                    fields = fields & ",InvSiteRef_ListID"
                                    values = values & ",@InvSiteRef_ListID"
                                End If
                                If jItemLineRet.InvSiteRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", jItemLineRet.InvSiteRef_FullName)
                                    fields = fields & ",InvSiteRef_FullName"
                                    values = values & ",@InvSiteRef_FullName"
                                End If
                                If jItemLineRet.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", jItemLineRet.InvSiteLocRef_ListID)
                                    fields = fields & ",InvSiteLocRef_ListID"
                                    values = values & ",@InvSiteLocRef_ListID"
                                End If
                                If jItemLineRet.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", jItemLineRet.InvSiteLocRef_FullName)
                                    fields = fields & ",InvSiteLocRef_FullName"
                                    values = values & ",@InvSiteLocRef_FullName"
                                End If
                                If jItemLineRet.SerialNumber <> "" Then
                                    ' SerialNumber and LotNumber are stored as text, unparsed.
                                    .Parameters.AddWithValue("@SerialNumber", jItemLineRet.SerialNumber)
                                    fields = fields & ",SerialNumber"
                                    values = values & ",@SerialNumber"
                                End If
                                If jItemLineRet.LotNumber <> "" Then
                                    .Parameters.AddWithValue("@LotNumber", jItemLineRet.LotNumber)
                                    fields = fields & ",LotNumber"
                                    values = values & ",@LotNumber"
                                End If
                                If jItemLineRet.Desc <> "" Then
                                    ' [Desc] is bracketed because DESC is a reserved word in
                                    ' T-SQL; without the brackets the statement does not parse.
                                    .Parameters.AddWithValue("@FooDesc", jItemLineRet.Desc)
                                    fields = fields & ",[Desc]"
                                    values = values & ",@FooDesc"
                                End If
                                If jItemLineRet.Quantity <> "" Then
                                    ' Quantity, Cost and Amount are parsed with Convert.ToDecimal
                                    ' under the invariant culture. One unreadable value skips the
                                    ' whole line.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(jItemLineRet.Quantity, Globalization.CultureInfo.InvariantCulture))
                                    fields = fields & ",Quantity"
                                    values = values & ",@Quantity"
                                End If
                                If jItemLineRet.UnitOfMeasure <> "" Then
                                    ' UnitOfMeasure is stored as text, as supplied.
                                    .Parameters.AddWithValue("@UnitOfMeasure", jItemLineRet.UnitOfMeasure)
                                    fields = fields & ",UnitOfMeasure"
                                    values = values & ",@UnitOfMeasure"
                                End If
                                If jItemLineRet.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", jItemLineRet.OverrideUOMSetRef_ListID)
                                    fields = fields & ",OverrideUOMSetRef_ListID"
                                    values = values & ",@OverrideUOMSetRef_ListID"
                                End If
                                If jItemLineRet.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", jItemLineRet.OverrideUOMSetRef_FullName)
                                    fields = fields & ",OverrideUOMSetRef_FullName"
                                    values = values & ",@OverrideUOMSetRef_FullName"
                                End If
                                If jItemLineRet.Cost <> "" Then
                                    ' Cost is parsed like Quantity. Nothing checks Quantity times
                                    ' Cost against Amount, so each column keeps the value
                                    ' supplied.
                                    .Parameters.AddWithValue("@Cost", Convert.ToDecimal(jItemLineRet.Cost, Globalization.CultureInfo.InvariantCulture))
                                    fields = fields & ",Cost"
                                    values = values & ",@Cost"
                                End If
                                If jItemLineRet.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(jItemLineRet.Amount, Globalization.CultureInfo.InvariantCulture))
                                    fields = fields & ",Amount"
                                    values = values & ",@Amount"
                                End If
                                If jItemLineRet.CustomerRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_ListID", jItemLineRet.CustomerRef_ListID)
                                    fields = fields & ",CustomerRef_ListID"
                                    values = values & ",@CustomerRef_ListID"
                                End If
                                If jItemLineRet.CustomerRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@CustomerRef_FullName", jItemLineRet.CustomerRef_FullName)
                                    fields = fields & ",CustomerRef_FullName"
                                    values = values & ",@CustomerRef_FullName"
                                End If
                                If jItemLineRet.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", jItemLineRet.ClassRef_ListID)
                                    fields = fields & ",ClassRef_ListID"
                                    values = values & ",@ClassRef_ListID"
                                End If
                                If jItemLineRet.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", jItemLineRet.ClassRef_FullName)
                                    fields = fields & ",ClassRef_FullName"
                                    values = values & ",@ClassRef_FullName"
                                End If
                                If jItemLineRet.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", jItemLineRet.SalesTaxCodeRef_ListID)
                                    fields = fields & ",SalesTaxCodeRef_ListID"
                                    values = values & ",@SalesTaxCodeRef_ListID"
                                End If
                                If jItemLineRet.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", jItemLineRet.SalesTaxCodeRef_FullName)
                                    fields = fields & ",SalesTaxCodeRef_FullName"
                                    values = values & ",@SalesTaxCodeRef_FullName"
                                End If
                                If jItemLineRet.BillableStatus <> "" Then
                                    .Parameters.AddWithValue("@BillableStatus", jItemLineRet.BillableStatus)
                                    fields = fields & ",BillableStatus"
                                    values = values & ",@BillableStatus"
                                End If
                                If jItemLineRet.LinkedTxnID <> "" Then
                                    ' LinkedTxnID and LinkedTxnLineID are written as given. This
                                    ' method does not look up the linked transaction.
                                    .Parameters.AddWithValue("@LinkedTxnID", jItemLineRet.LinkedTxnID)
                                    fields = fields & ",LinkedTxnID"
                                    values = values & ",@LinkedTxnID"
                                End If
                                If jItemLineRet.LinkedTxnLineID <> "" Then
                                    .Parameters.AddWithValue("@LinkedTxnLineID", jItemLineRet.LinkedTxnLineID)
                                    fields = fields & ",LinkedTxnLineID"
                                    values = values & ",@LinkedTxnLineID"
                                End If
                                If jItemLineRet.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", jItemLineRet.CustomField1)
                                    fields = fields & ",CustomField1"
                                    values = values & ",@CustomField1"
                                End If
                                If jItemLineRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", jItemLineRet.CustomField2)
                                    fields = fields & ",CustomField2"
                                    values = values & ",@CustomField2"
                                End If
                                If jItemLineRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", jItemLineRet.CustomField3)
                                    fields = fields & ",CustomField3"
                                    values = values & ",@CustomField3"
                                End If
                                If jItemLineRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", jItemLineRet.CustomField4)
                                    fields = fields & ",CustomField4"
                                    values = values & ",@CustomField4"
                                End If
                                If jItemLineRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", jItemLineRet.CustomField5)
                                    fields = fields & ",CustomField5"
                                    values = values & ",@CustomField5"
                                End If
                                If jItemLineRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", jItemLineRet.CustomField6)
                                    fields = fields & ",CustomField6"
                                    values = values & ",@CustomField6"
                                End If
                                If jItemLineRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", jItemLineRet.CustomField7)
                                    fields = fields & ",CustomField7"
                                    values = values & ",@CustomField7"
                                End If
                                If jItemLineRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", jItemLineRet.CustomField8)
                                    fields = fields & ",CustomField8"
                                    values = values & ",@CustomField8"
                                End If
                                If jItemLineRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", jItemLineRet.CustomField9)
                                    fields = fields & ",CustomField9"
                                    values = values & ",@CustomField9"
                                End If
                                If jItemLineRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", jItemLineRet.CustomField10)
                                    fields = fields & ",CustomField10"
                                    values = values & ",@CustomField10"
                                End If
                                If jItemLineRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", jItemLineRet.CustomField11)
                                    fields = fields & ",CustomField11"
                                    values = values & ",@CustomField11"
                                End If
                                If jItemLineRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", jItemLineRet.CustomField12)
                                    fields = fields & ",CustomField12"
                                    values = values & ",@CustomField12"
                                End If
                                If jItemLineRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", jItemLineRet.CustomField13)
                                    fields = fields & ",CustomField13"
                                    values = values & ",@CustomField13"
                                End If
                                If jItemLineRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", jItemLineRet.CustomField14)
                                    fields = fields & ",CustomField14"
                                    values = values & ",@CustomField14"
                                End If
                                If jItemLineRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", jItemLineRet.CustomField15)
                                    fields = fields & ",CustomField15"
                                    values = values & ",@CustomField15"
                                End If
                                If jItemLineRet.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY comes from the line object, as in the expense
                                    ' pass. It is not filled from the charge's TxnID.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", jItemLineRet.PARENT_IDKEY)
                                    fields = fields & ",PARENT_IDKEY"
                                    values = values & ",@PARENT_IDKEY"
                                End If
                                If jItemLineRet.GroupPARENT_IDKEY <> "" Then
                                    ' GroupPARENT_IDKEY is written only when the object holds a
                                    ' value. In this pass it is taken as given, like PARENT_IDKEY.
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", jItemLineRet.GroupPARENT_IDKEY)
                                    fields = fields & ",GroupPARENT_IDKEY"
                                    values = values & ",@GroupPARENT_IDKEY"
                                End If
                                If CStr(jItemLineRet.SeqNum) <> "" Then
                                    ' A SeqNum that Int32.Parse rejects skips only this item line,
                                    ' through its own Catch.
                                    .Parameters.AddWithValue("@SeqNum", Int32.Parse(jItemLineRet.SeqNum))
                                    fields = fields & ",SeqNum"
                                    values = values & ",@SeqNum"
                                End If
                                ' Example, for a line with TxnLineID, ItemRef_ListID, Quantity and
                                ' SeqNum set: "INSERT INTO itemlineret (
                                ' TxnLineID,ItemRef_ListID,Quantity,SeqNum ) VALUES (
                                ' @TxnLineID,@ItemRef_ListID,@Quantity,@SeqNum )".
                                sqlquery = sqlquery & fields & " ) VALUES ( " & values & " )"
                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = sqlquery
                            End With
                            ' Each item line commits on its own, because no transaction is open in
                            ' this pass.
                            commandSQL.ExecuteNonQuery()
                            commandSQL.Dispose()
                        Catch ex As Exception
                            If commandSQL IsNot Nothing Then commandSQL.Dispose()
                            ' The log carries the item line's TxnLineID and its statement text
                            ' with placeholders only.
                            glog.LogEntry(gError, "Error Populating Sql server db. TxnLineID:" & jItemLineRet.TxnLineID & ". " & sqlquery & " " & ex.Message, gMyName, False)
                            ' Item line failures are filed under "ItemLineRet", keyed by the
                            ' line's TxnLineID.
                            NewError("ItemLineRet", "Populating Sql server db", ex.Message, jItemLineRet.TxnLineID)
                        End Try
                    Next

                Else
                    ' For a charge with no item lines, its itemlineret rows keyed by its TxnID are
                    ' deleted, outside any Try.
                    DeleteChildRecordFromDB("itemlineret", qbCreditCardCharge.TxnID)
                End If
            Next

            ' The group pass runs last, after both the expense pass and the item line pass.
            For Each qbCreditCardCharge As CreditCardCharge In _creditCardChargeList

                ' The third pass. For each group, the group row is inserted first and then the
                ' item lines it contains, so the group row goes in before its lines.
                If qbCreditCardCharge.itemGroupLineRetList.Count > 0 Then
                    ' Cancellation is polled once per charge that has group lines, before its
                    ' delete and inserts.
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If
                    ' Called with the charge's TxnID before any group row for it is inserted. Like
                    ' the other two calls, it sits outside the per-line Try.
                    DeleteChildRecordFromDB("itemgrouplineret", qbCreditCardCharge.TxnID)
                    ' The status text "ItemGroupLine" differs from the table name
                    ' itemgrouplineret. Listeners see this text, not the table name.
                    RaiseEvent StatusEvent("Sending to database: ItemGroupLine")
                    Dim iLoop As Long = 0
                    Dim iCount As Long = qbCreditCardCharge.itemGroupLineRetList.Count
                    ' iLoop and iCount count group lines only. The item lines nested in each group
                    ' raise no RecordEvent and are not checked for cancellation.
                    For Each jItemGroupLineRet As ItemGroupLineRet In qbCreditCardCharge.itemGroupLineRetList
                        Try
                            iLoop += 1
                            RaiseEvent RecordEvent(iLoop, iCount)
                            fields = ""
                            values = ""
                            ' Each group row gets a fresh insert statement, built the same way as
                            ' the line inserts.
                            sqlquery = "INSERT INTO itemgrouplineret ( "
                            commandSQL = New SqlCommand
                            With commandSQL
                                .Parameters.Clear()
                                ' TxnLineID is the first group column and the only one with no
                                ' leading comma.
                                If jItemGroupLineRet.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", jItemGroupLineRet.TxnLineID)
                                    fields = fields & "TxnLineID"
                                    values = values & "@TxnLineID"
                                End If
                                If jItemGroupLineRet.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", jItemGroupLineRet.ItemRef_ListID)
                                    fields = fields & ",ItemRef_ListID"
                                    values = values & ",@ItemRef_ListID"
                                End If
                                If jItemGroupLineRet.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", jItemGroupLineRet.ItemRef_FullName)
                                    fields = fields & ",ItemRef_FullName"
                                    values = values & ",@ItemRef_FullName"
                                End If
                                ' A group row can store both the ItemRef pair and the ItemGroupRef
                                ' pair, each column only when its value is non-empty.
                                If jItemGroupLineRet.ItemGroupRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", jItemGroupLineRet.ItemGroupRef_ListID)
                                    fields = fields & ",ItemGroupRef_ListID"
                                    values = values & ",@ItemGroupRef_ListID"
                                End If
                                If jItemGroupLineRet.ItemGroupRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", jItemGroupLineRet.ItemGroupRef_FullName)
                                    fields = fields & ",ItemGroupRef_FullName"
                                    values = values & ",@ItemGroupRef_FullName"
                                End If
                                If jItemGroupLineRet.Desc <> "" Then
                                    .Parameters.AddWithValue("@FooDesc", jItemGroupLineRet.Desc)
                                    fields = fields & ",[Desc]"
                                    values = values & ",@FooDesc"
                                End If
                                If jItemGroupLineRet.Quantity <> "" Then
                                    ' Group Quantity is parsed with the invariant culture. An
                                    ' unreadable value skips the group row and all of its nested
                                    ' lines.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(jItemGroupLineRet.Quantity, Globalization.CultureInfo.InvariantCulture))
                                    fields = fields & ",Quantity"
                                    values = values & ",@Quantity"
                                End If
                                If jItemGroupLineRet.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", jItemGroupLineRet.UnitOfMeasure)
                                    fields = fields & ",UnitOfMeasure"
                                    values = values & ",@UnitOfMeasure"
                                End If
                                If jItemGroupLineRet.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", jItemGroupLineRet.OverrideUOMSetRef_ListID)
                                    fields = fields & ",OverrideUOMSetRef_ListID"
                                    values = values & ",@OverrideUOMSetRef_ListID"
                                End If
                                If jItemGroupLineRet.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", jItemGroupLineRet.OverrideUOMSetRef_FullName)
                                    fields = fields & ",OverrideUOMSetRef_FullName"
                                    values = values & ",@OverrideUOMSetRef_FullName"
                                End If
                                If jItemGroupLineRet.TotalAmount <> "" Then
                                    ' TotalAmount is taken from the group object. It is not
                                    ' computed from the amounts of the nested lines.
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(jItemGroupLineRet.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                                    fields = fields & ",TotalAmount"
                                    values = values & ",@TotalAmount"
                                End If
                                If jItemGroupLineRet.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", jItemGroupLineRet.CustomField1)
                                    fields = fields & ",CustomField1"
                                    values = values & ",@CustomField1"
                                End If
                                If jItemGroupLineRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", jItemGroupLineRet.CustomField2)
                                    fields = fields & ",CustomField2"
                                    values = values & ",@CustomField2"
                                End If
                                If jItemGroupLineRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", jItemGroupLineRet.CustomField3)
                                    fields = fields & ",CustomField3"
                                    values = values & ",@CustomField3"
                                End If
                                If jItemGroupLineRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", jItemGroupLineRet.CustomField4)
                                    fields = fields & ",CustomField4"
                                    values = values & ",@CustomField4"
                                End If
                                If jItemGroupLineRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", jItemGroupLineRet.CustomField5)
                                    fields = fields & ",CustomField5"
                                    values = values & ",@CustomField5"
                                End If
                                If jItemGroupLineRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", jItemGroupLineRet.CustomField6)
                                    fields = fields & ",CustomField6"
                                    values = values & ",@CustomField6"
                                End If
                                If jItemGroupLineRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", jItemGroupLineRet.CustomField7)
                                    fields = fields & ",CustomField7"
                                    values = values & ",@CustomField7"
                                End If
                                If jItemGroupLineRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", jItemGroupLineRet.CustomField8)
                                    fields = fields & ",CustomField8"
                                    values = values & ",@CustomField8"
                                End If
                                If jItemGroupLineRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", jItemGroupLineRet.CustomField9)
                                    fields = fields & ",CustomField9"
                                    values = values & ",@CustomField9"
                                End If
                                If jItemGroupLineRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", jItemGroupLineRet.CustomField10)
                                    fields = fields & ",CustomField10"
                                    values = values & ",@CustomField10"
                                End If
                                If jItemGroupLineRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", jItemGroupLineRet.CustomField11)
                                    fields = fields & ",CustomField11"
                                    values = values & ",@CustomField11"
                                End If
                                If jItemGroupLineRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", jItemGroupLineRet.CustomField12)
                                    fields = fields & ",CustomField12"
                                    values = values & ",@CustomField12"
                                End If
                                If jItemGroupLineRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", jItemGroupLineRet.CustomField13)
                                    fields = fields & ",CustomField13"
                                    values = values & ",@CustomField13"
                                End If
                                If jItemGroupLineRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", jItemGroupLineRet.CustomField14)
                                    fields = fields & ",CustomField14"
                                    values = values & ",@CustomField14"
                                End If
                                If jItemGroupLineRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", jItemGroupLineRet.CustomField15)
                                    fields = fields & ",CustomField15"
                                    values = values & ",@CustomField15"
                                End If
                                If jItemGroupLineRet.PARENT_IDKEY <> "" Then
                                    ' The group's PARENT_IDKEY is written as given, and only when
                                    ' non-empty.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", jItemGroupLineRet.PARENT_IDKEY)
                                    fields = fields & ",PARENT_IDKEY"
                                    values = values & ",@PARENT_IDKEY"
                                End If
                                If CStr(jItemGroupLineRet.SeqNum) <> "" Then
                                    ' A SeqNum that Int32.Parse rejects throws before the group
                                    ' insert runs. The Catch is reached with no transaction begun
                                    ' and no nested line written.
                                    .Parameters.AddWithValue("@SeqNum", Int32.Parse(jItemGroupLineRet.SeqNum))
                                    fields = fields & ",SeqNum"
                                    values = values & ",@SeqNum"
                                End If
                                ' Example, for a group with TxnLineID, ItemGroupRef_ListID and
                                ' TotalAmount set: "INSERT INTO itemgrouplineret (
                                ' TxnLineID,ItemGroupRef_ListID,TotalAmount ) VALUES (
                                ' @TxnLineID,@ItemGroupRef_ListID,@TotalAmount )".
                                sqlquery = sqlquery & fields & " ) VALUES ( " & values & " )"
                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = sqlquery
                            End With
                            ' The group insert runs before BEGIN TRANSACTION, so it commits on its
                            ' own. A later failure in a nested line does not undo the group row.
                            commandSQL.ExecuteNonQuery()
                            commandSQL.Dispose()
                            ' This call is keyed on the group line's TxnLineID, whereas the item
                            ' line pass keys its call on the charge's TxnID. It runs only after
                            ' the group row's insert has returned without error, and it runs
                            ' before any of that group's nested item lines are inserted. The
                            ' delete and the nested inserts run in one transaction.
                            ExecSQLServerTxnText("BEGIN TRANSACTION")
                            DeleteChildRecordFromDB("itemlineret", jItemGroupLineRet.TxnLineID)
                            ' This loop shares the group line's Try block. The first nested item
                            ' line that throws stops the rest of that group's lines, and the
                            ' delete and the lines inserted before it are rolled back. The Catch
                            ' then logs the failure under the group's TxnLineID and files it as
                            ' "ItemGroupLine", although sqlquery holds the failing itemlineret
                            ' statement. If the group insert itself throws, none of its nested
                            ' item lines are written.
                            For Each kItemLine As ItemLineRet In jItemGroupLineRet.itemLineRetList
                                ' Each nested line resets fields and values, because the same
                                ' variables were just used for the group row.
                                fields = ""
                                values = ""
                                ' Nested lines go into the same itemlineret table as the item line
                                ' pass. Their GroupPARENT_IDKEY and PARENT_IDKEY come from the
                                ' line objects as given.
                                sqlquery = "INSERT INTO itemlineret ( "
                                commandSQL = New SqlCommand
                                With commandSQL
                                    .Parameters.Clear()
                                    ' TxnLineID is again the only nested column with no leading
                                    ' comma.
                                    If kItemLine.TxnLineID <> "" Then
                                        .Parameters.AddWithValue("@TxnLineID", kItemLine.TxnLineID)
                                        fields = fields & "TxnLineID"
                                        values = values & "@TxnLineID"
                                    End If
                                    If kItemLine.ItemRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_ListID", kItemLine.ItemRef_ListID)
                                        fields = fields & ",ItemRef_ListID"
                                        values = values & ",@ItemRef_ListID"
                                    End If
                                    If kItemLine.ItemRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", kItemLine.ItemRef_FullName)
                                        fields = fields & ",ItemRef_FullName"
                                        values = values & ",@ItemRef_FullName"
                                    End If
                                    If kItemLine.SalesRepRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesRepRef_ListID", kItemLine.SalesRepRef_ListID)
                                        fields = fields & ",SalesRepRef_ListID"
                                        values = values & ",@SalesRepRef_ListID"
                                    End If
                                    If kItemLine.SalesRepRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesRepRef_FullName", kItemLine.SalesRepRef_FullName)
                                        fields = fields & ",SalesRepRef_FullName"
                                        values = values & ",@SalesRepRef_FullName"
                                    End If
                                    If kItemLine.InvSiteRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_ListID", kItemLine.InvSiteRef_ListID)
                                        fields = fields & ",InvSiteRef_ListID"
                                        values = values & ",@InvSiteRef_ListID"
                                    End If
                                    If kItemLine.InvSiteRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_FullName", kItemLine.InvSiteRef_FullName)
                                        fields = fields & ",InvSiteRef_FullName"
                                        values = values & ",@InvSiteRef_FullName"
                                    End If
                                    If kItemLine.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", kItemLine.InvSiteLocRef_ListID)
                                        fields = fields & ",InvSiteLocRef_ListID"
                                        values = values & ",@InvSiteLocRef_ListID"
                                    End If
                                    If kItemLine.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", kItemLine.InvSiteLocRef_FullName)
                                        fields = fields & ",InvSiteLocRef_FullName"
                                        values = values & ",@InvSiteLocRef_FullName"
                                    End If
                                    If kItemLine.SerialNumber <> "" Then
                                        .Parameters.AddWithValue("@SerialNumber", kItemLine.SerialNumber)
                                        fields = fields & ",SerialNumber"
                                        values = values & ",@SerialNumber"
                                    End If
                                    If kItemLine.LotNumber <> "" Then
                                        .Parameters.AddWithValue("@LotNumber", kItemLine.LotNumber)
                                        fields = fields & ",LotNumber"
                                        values = values & ",@LotNumber"
                                    End If
                                    If kItemLine.Desc <> "" Then
                                        ' Nested lines use the same @FooDesc placeholder for the
                                        ' [Desc] column as the item line pass.
                                        .Parameters.AddWithValue("@FooDesc", kItemLine.Desc)
                                        fields = fields & ",[Desc]"
                                        values = values & ",@FooDesc"
                                    End If
                                    If kItemLine.Quantity <> "" Then
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(kItemLine.Quantity, Globalization.CultureInfo.InvariantCulture))
                                        fields = fields & ",Quantity"
                                        values = values & ",@Quantity"
                                    End If
                                    If kItemLine.UnitOfMeasure <> "" Then
                                        .Parameters.AddWithValue("@UnitOfMeasure", kItemLine.UnitOfMeasure)
                                        fields = fields & ",UnitOfMeasure"
                                        values = values & ",@UnitOfMeasure"
                                    End If
                                    If kItemLine.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", kItemLine.OverrideUOMSetRef_ListID)
                                        fields = fields & ",OverrideUOMSetRef_ListID"
                                        values = values & ",@OverrideUOMSetRef_ListID"
                                    End If
                                    If kItemLine.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", kItemLine.OverrideUOMSetRef_FullName)
                                        fields = fields & ",OverrideUOMSetRef_FullName"
                                        values = values & ",@OverrideUOMSetRef_FullName"
                                    End If
                                    If kItemLine.Cost <> "" Then
                                        .Parameters.AddWithValue("@Cost", Convert.ToDecimal(kItemLine.Cost, Globalization.CultureInfo.InvariantCulture))
                                        fields = fields & ",Cost"
                                        values = values & ",@Cost"
                                    End If
                                    If kItemLine.Amount <> "" Then
                                        ' Nested amounts are parsed with the invariant culture. An
                                        ' unreadable value throws and ends the group's nested loop
                                        ' through the shared Catch.
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(kItemLine.Amount, Globalization.CultureInfo.InvariantCulture))
                                        fields = fields & ",Amount"
                                        values = values & ",@Amount"
                                    End If
                                    If kItemLine.CustomerRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@CustomerRef_ListID", kItemLine.CustomerRef_ListID)
                                        fields = fields & ",CustomerRef_ListID"
                                        values = values & ",@CustomerRef_ListID"
                                    End If
                                    If kItemLine.CustomerRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@CustomerRef_FullName", kItemLine.CustomerRef_FullName)
                                        fields = fields & ",CustomerRef_FullName"
                                        values = values & ",@CustomerRef_FullName"
                                    End If
                                    If kItemLine.ClassRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", kItemLine.ClassRef_ListID)
                                        fields = fields & ",ClassRef_ListID"
                                        values = values & ",@ClassRef_ListID"
                                    End If
                                    If kItemLine.ClassRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", kItemLine.ClassRef_FullName)
                                        fields = fields & ",ClassRef_FullName"
                                        values = values & ",@ClassRef_FullName"
                                    End If
                                    If kItemLine.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", kItemLine.SalesTaxCodeRef_ListID)
                                        fields = fields & ",SalesTaxCodeRef_ListID"
                                        values = values & ",@SalesTaxCodeRef_ListID"
                                    End If
                                    If kItemLine.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", kItemLine.SalesTaxCodeRef_FullName)
                                        fields = fields & ",SalesTaxCodeRef_FullName"
                                        values = values & ",@SalesTaxCodeRef_FullName"
                                    End If
                                    If kItemLine.BillableStatus <> "" Then
                                        .Parameters.AddWithValue("@BillableStatus", kItemLine.BillableStatus)
                                        fields = fields & ",BillableStatus"
                                        values = values & ",@BillableStatus"
                                    End If
                                    If kItemLine.LinkedTxnID <> "" Then
                                        .Parameters.AddWithValue("@LinkedTxnID", kItemLine.LinkedTxnID)
                                        fields = fields & ",LinkedTxnID"
                                        values = values & ",@LinkedTxnID"
                                    End If
                                    If kItemLine.LinkedTxnLineID <> "" Then
                                        .Parameters.AddWithValue("@LinkedTxnLineID", kItemLine.LinkedTxnLineID)
                                        fields = fields & ",LinkedTxnLineID"
                                        values = values & ",@LinkedTxnLineID"
                                    End If
                                    If kItemLine.CustomField1 <> "" Then
                                        .Parameters.AddWithValue("@CustomField1", kItemLine.CustomField1)
                                        fields = fields & ",CustomField1"
                                        values = values & ",@CustomField1"
                                    End If
                                    If kItemLine.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@CustomField2", kItemLine.CustomField2)
                                        fields = fields & ",CustomField2"
                                        values = values & ",@CustomField2"
                                    End If
                                    If kItemLine.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@CustomField3", kItemLine.CustomField3)
                                        fields = fields & ",CustomField3"
                                        values = values & ",@CustomField3"
                                    End If
                                    If kItemLine.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@CustomField4", kItemLine.CustomField4)
                                        fields = fields & ",CustomField4"
                                        values = values & ",@CustomField4"
                                    End If
                                    If kItemLine.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@CustomField5", kItemLine.CustomField5)
                                        fields = fields & ",CustomField5"
                                        values = values & ",@CustomField5"
                                    End If
                                    If kItemLine.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@CustomField6", kItemLine.CustomField6)
                                        fields = fields & ",CustomField6"
                                        values = values & ",@CustomField6"
                                    End If
                                    If kItemLine.CustomField7 <> "" Then
                                        .Parameters.AddWithValue("@CustomField7", kItemLine.CustomField7)
                                        fields = fields & ",CustomField7"
                                        values = values & ",@CustomField7"
                                    End If
                                    If kItemLine.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@CustomField8", kItemLine.CustomField8)
                                        fields = fields & ",CustomField8"
                                        values = values & ",@CustomField8"
                                    End If
                                    If kItemLine.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@CustomField9", kItemLine.CustomField9)
                                        fields = fields & ",CustomField9"
                                        values = values & ",@CustomField9"
                                    End If
                                    If kItemLine.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@CustomField10", kItemLine.CustomField10)
                                        fields = fields & ",CustomField10"
                                        values = values & ",@CustomField10"
                                    End If
                                    If kItemLine.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@CustomField11", kItemLine.CustomField11)
                                        fields = fields & ",CustomField11"
                                        values = values & ",@CustomField11"
                                    End If
                                    If kItemLine.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@CustomField12", kItemLine.CustomField12)
                                        fields = fields & ",CustomField12"
                                        values = values & ",@CustomField12"
                                    End If
                                    If kItemLine.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@CustomField13", kItemLine.CustomField13)
                                        fields = fields & ",CustomField13"
                                        values = values & ",@CustomField13"
                                    End If
                                    If kItemLine.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@CustomField14", kItemLine.CustomField14)
                                        fields = fields & ",CustomField14"
                                        values = values & ",@CustomField14"
                                    End If
                                    If kItemLine.CustomField15 <> "" Then
                                        .Parameters.AddWithValue("@CustomField15", kItemLine.CustomField15)
                                        fields = fields & ",CustomField15"
                                        values = values & ",@CustomField15"
                                    End If
                                    If kItemLine.PARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", kItemLine.PARENT_IDKEY)
                                        fields = fields & ",PARENT_IDKEY"
                                        values = values & ",@PARENT_IDKEY"
                                    End If
                                    If kItemLine.GroupPARENT_IDKEY <> "" Then
                                        ' A nested line's GroupPARENT_IDKEY is written only if the
                                        ' object holds it. This loop does not fill it from the
                                        ' group's TxnLineID.
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", kItemLine.GroupPARENT_IDKEY)
                                        fields = fields & ",GroupPARENT_IDKEY"
                                        values = values & ",@GroupPARENT_IDKEY"
                                    End If
                                    ' Same rule as the other SeqNum columns. Text that Int32.Parse
                                    ' rejects ends the nested loop for this group, through the
                                    ' group's Catch.
                                    If CStr(kItemLine.SeqNum) <> "" Then
                                        .Parameters.AddWithValue("@SeqNum", Int32.Parse(kItemLine.SeqNum))
                                        fields = fields & ",SeqNum"
                                        values = values & ",@SeqNum"
                                    End If
                                    ' For example, a nested line with TxnLineID, ItemRef_ListID
                                    ' and GroupPARENT_IDKEY set gives "INSERT INTO itemlineret (
                                    ' TxnLineID,ItemRef_ListID,GroupPARENT_IDKEY ) VALUES (
                                    ' @TxnLineID,@ItemRef_ListID,@GroupPARENT_IDKEY )".
                                    sqlquery = sqlquery & fields & " ) VALUES ( " & values & " )"
                                    .Connection = oConnSQL
                                    .CommandType = CommandType.Text
                                    .CommandText = sqlquery
                                End With
                                ' Each nested insert runs on oConnSQL while the transaction begun
                                ' for this group is still open.
                                commandSQL.ExecuteNonQuery()
                                commandSQL.Dispose()
                            Next
                            ' COMMIT is reached only after every nested line has been inserted. A
                            ' group with an empty itemLineRetList commits just the delete keyed by
                            ' the group's TxnLineID.
                            ExecSQLServerTxnText("COMMIT TRANSACTION")
                        Catch ex As Exception
                            ' The disposal guard runs first, whether the throw came from the group
                            ' row or from a nested line.
                            If commandSQL IsNot Nothing Then commandSQL.Dispose()
                            ' RollbackSQLServerTxn is called on every failure in this block,
                            ' including a failure that happens before BEGIN TRANSACTION has run.
                            RollbackSQLServerTxn()
                            ' Because the Try is shared, a failure in the group row or in any of
                            ' its nested lines lands here. The identifier logged is always the
                            ' group's TxnLineID.
                            glog.LogEntry(gError, "Error Populating Sql server db. TxnLineID:" & jItemGroupLineRet.TxnLineID & ". " & sqlquery & " " & ex.Message, gMyName, False)
                            ' Group failures are filed under "ItemGroupLine", keyed by the group's
                            ' TxnLineID.
                            NewError("ItemGroupLine", "Populating Sql server db", ex.Message, jItemGroupLineRet.TxnLineID)
                        End Try
                    Next

                Else
                    ' This deletes the charge's itemgrouplineret rows keyed by its TxnID. No
                    ' itemlineret delete keyed by a group TxnLineID runs on this path.
                    DeleteChildRecordFromDB("itemgrouplineret", qbCreditCardCharge.TxnID)
                End If
            Next

        End If

    End Sub

End Class
