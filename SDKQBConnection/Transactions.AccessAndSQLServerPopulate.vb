' Writes a list of transaction records into a table named transaction, with one path for an Access
' database through OleDb and a matching path for SQL Server through SqlClient. For each record the
' code checks for cancellation and reports progress through events. It then uses a row count on
' TxnID to choose between an update and an insert, and builds a parameterized statement from only
' the fields that are non-empty. Both paths share the class's connection and command fields and
' the global flags and counters, and the connection must already be open before either is called.
' A record that fails is logged and passed to NewError, and the loop continues with the next
' record.
Option Strict Off
Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports System.Linq

Partial Public Class Transactions
    '*********************************************************************************************

    '*********************************************************************************************
    Private Sub AccessPopulate(_transactionList As List(Of Transaction))
        ' strSQL holds the existence query, while strSQL1 holds the update or insert being built;
        ' strSQL1 is the text that ends up in the error log.
        Dim strSQL As String = ""
        Dim strSQL1 As String = ""
        ' For an insert, strHead collects column names and strTail the matching placeholders; both
        ' are reset at the start of every insert.
        Dim strHead As String = ""
        Dim strTail As String = ""
        ' Declared as Object because ExecuteScalar returns Object, and the later "> 0" test is
        ' late-bound, which Option Strict Off permits. It starts at 0 and lives outside the loop,
        ' so its value carries from one record to the next whenever the count query is skipped.
        Dim nRecCount As Object = 0

        ' Each record gets its own Try, so a failure on one record is logged and the loop moves on
        ' to the next record instead of stopping.
        For Each _Transaction In _transactionList
            Try
                ' Cancellation is checked only at the start of a record, so a record already being
                ' written finishes first; Exit Sub then leaves the whole list, not just this
                ' record.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' Incremented before any database work, so a record that later fails still
                ' advances the progress count reported against gtotalRecord.
                gRecordSent += 1
                ' Cleared for each record so the error log never shows the previous record's
                ' statement.
                strSQL1 = ""
                RaiseEvent StatusEvent("Sending to database: Transaction")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' VB's Or does not short-circuit, so all three conditions are evaluated. When none
                ' of them holds, no lookup runs and the branch below relies on the count left from
                ' before: 0 on the first record, otherwise the previous record's count.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    strSQL = "SELECT COUNT(*) " &
                        "FROM [transaction] " &
                        "WHERE TxnID = @TxnID"
                    ' The table name is bracketed because TRANSACTION is a reserved word, and
                    ' TxnID is passed as a parameter rather than joined into the text.
                    commandAccess = New System.Data.OleDb.OleDbCommand(strSQL, oConnAccess)
                    ' If() turns a Nothing TxnID into "", so the lookup then matches rows whose
                    ' TxnID is empty.
                    commandAccess.Parameters.AddWithValue("@TxnID", If(_Transaction.TxnID, ""))
                    nRecCount = commandAccess.ExecuteScalar()
                    ' The count command is released at once; the same field is reused below for
                    ' the write command.
                    commandAccess.Dispose()
                End If

                'Update or insert
                If nRecCount > 0 Then
                    ' Any count of 1 or more takes the update path; when the count is above 1, the
                    ' WHERE below changes every row that shares this TxnID.
                    strSQL1 = "UPDATE [transaction] Set "
                    ' OleDb binds parameters by position, not by name, so each AddWithValue below
                    ' must happen in the same order its placeholder is appended to the text. Keep
                    ' each pair together when adding or moving a column.
                    commandAccess = New System.Data.OleDb.OleDbCommand()
                    With commandAccess
                        .Parameters.Clear()
                        ' Only non-empty fields enter the SET list, so an empty field leaves the
                        ' stored column as it is rather than blanking it. In VB a Nothing string
                        ' compares equal to "", so Nothing is skipped the same way.
                        If _Transaction.TimeCreated <> "" Then
                            ' Convert.ToDateTime reads the text using the current culture. Text it
                            ' cannot read throws into the Catch before anything for this record is
                            ' written.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_Transaction.TimeCreated))
                            ' This is the only SET item with no leading comma, and every later
                            ' item starts with one. Without TimeCreated the leading comma is
                            ' removed once the list is built.
                            strSQL1 += "TimeCreated =@TimeCreated"
                        End If
                        If _Transaction.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_Transaction.TimeModified))
                            strSQL1 += ",TimeModified=@TimeModified"
                        End If
                        If _Transaction.TxnType <> "" Then
                            .Parameters.AddWithValue("@TxnType", _Transaction.TxnType)
                            strSQL1 += ",TxnType=@TxnType"
                        End If
                        If _Transaction.TxnLineID <> "" Then
                            .Parameters.AddWithValue("@TxnLineID", _Transaction.TxnLineID)
                            strSQL1 += ",TxnLineID=@TxnLineID"
                        End If
                        ' The ListID and FullName of each reference are written independently, so
                        ' one can change without the other.
                        If _Transaction.EntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@EntityRef_ListID", _Transaction.EntityRef_ListID)
                            strSQL1 += ",EntityRef_ListID=@EntityRef_ListID"
                        End If
                        If _Transaction.EntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@EntityRef_FullName", _Transaction.EntityRef_FullName)
                            strSQL1 += ",EntityRef_FullName=@EntityRef_FullName"
                        End If
                        If _Transaction.AccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@AccountRef_ListID", _Transaction.AccountRef_ListID)
                            strSQL1 += ",AccountRef_ListID=@AccountRef_ListID"
                        End If
                        If _Transaction.AccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@AccountRef_FullName", _Transaction.AccountRef_FullName)
                            strSQL1 += ",AccountRef_FullName=@AccountRef_FullName"
                        End If
                        If _Transaction.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_Transaction.TxnDate))
                            strSQL1 += ",TxnDate=@TxnDate"
                        End If
                        If _Transaction.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", _Transaction.RefNumber)
                            strSQL1 += ",RefNumber=@RefNumber"
                        End If
                        If _Transaction.Amount <> "" Then
                            ' Convert.ToDecimal uses the invariant culture. For example,
                            ' "1234.50" reads as 1234.5 on any machine.
                            ' Unreadable text throws into the Catch.
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_Transaction.Amount, Globalization.CultureInfo.InvariantCulture))
                            strSQL1 += ",Amount=@Amount"
                        End If
                        If _Transaction.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", _Transaction.CurrencyRef_ListID)
                            strSQL1 += ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If
                        If _Transaction.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", _Transaction.CurrencyRef_FullName)
                            strSQL1 += ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If
                        If _Transaction.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(_Transaction.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            strSQL1 += ",ExchangeRate=@ExchangeRate"
                        End If
                        If _Transaction.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(_Transaction.AmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            strSQL1 += ",AmountInHomeCurrency=@AmountInHomeCurrency"
                        End If
                        If _Transaction.Memo <> "" Then
                            ' MEMO is a reserved word in Access SQL, so the column is bracketed.
                            ' Because binding is positional, the placeholder name only has to be
                            ' unique within the text.
                            .Parameters.AddWithValue("@FooMemo", _Transaction.Memo)
                            strSQL1 += ",[Memo]=@FooMemo"
                        End If
                        ' On update, LSData is always written as "". This also guarantees the SET
                        ' list has at least one item even when every other field is empty.
                        .Parameters.AddWithValue("@LSData", "")
                        strSQL1 += ",LSData=@LSData"
                        ' Worked example: with only Amount set, the text is "UPDATE [transaction]
                        ' Set ,Amount=@Amount,LSData=@LSData" and becomes "UPDATE [transaction]
                        ' Set Amount=@Amount,LSData=@LSData". Running the Replace here is enough,
                        ' because LSData is already in place and later items cannot create the
                        ' "Set ," pattern.
                        strSQL1 = strSQL1.Replace("UPDATE [transaction] Set ,", "UPDATE [transaction] Set ")
                        ' UserData comes after LSData in both the text and the parameter list,
                        ' which keeps the positional pairing aligned.
                        If _Transaction.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _Transaction.UserData)
                            strSQL1 += ",UserData=@UserData"
                        End If
                        ' TxnID is added last because its placeholder sits in the WHERE clause at
                        ' the end of the text; with positional binding, adding it earlier would
                        ' pair it with the wrong column.
                        .Parameters.AddWithValue("@TxnID", If(_Transaction.TxnID, ""))
                        strSQL1 += " WHERE TxnID=@TxnID"

                        ' The connection is attached only after the text is complete; oConnAccess
                        ' must already be open, since nothing here opens or closes it.
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = strSQL1
                    End With
                    ' The number of affected rows that ExecuteNonQuery returns is not used, so
                    ' gRowsUpdated counts executed statements, not rows.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    ' Reached only when the statement succeeds, because an exception jumps
                    ' straight to the Catch.
                    GlobalVariable.gRowsUpdated += 1
                Else
                    'Insert
                    strHead = ""
                    strTail = ""
                    ' The insert path runs whenever the count is 0 or not above zero, including
                    ' when the carried-over count is 0.
                    strSQL1 = "INSERT INTO [transaction] ( "

                    ' The same positional rule applies: each column name, placeholder and
                    ' AddWithValue must be appended in step.
                    commandAccess = New System.Data.OleDb.OleDbCommand()
                    With commandAccess
                        .Parameters.Clear()

                        ' TxnID is the only column added without a leading comma, and every later
                        ' column starts with one. Without TxnID the leading comma is trimmed when
                        ' the statement is put together.
                        If _Transaction.TxnID <> "" Then
                            ' TxnID is included only when non-empty, so a Nothing or empty TxnID
                            ' leaves that column to the table's default.
                            .Parameters.AddWithValue("@TxnID", _Transaction.TxnID)
                            strHead += "TxnID"
                            strTail += "@TxnID"
                        End If

                        If _Transaction.TimeCreated <> "" Then
                            'if date time
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_Transaction.TimeCreated))
                            ' Each column name and its placeholder are appended together, so
                            ' strHead and strTail always have the same length and order.
                            strHead += ",TimeCreated"
                            strTail += ",@TimeCreated"
                        End If

                        If _Transaction.TimeModified <> "" Then
                            'if date time
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_Transaction.TimeModified))
                            strHead += ",TimeModified"
                            strTail += ",@TimeModified"
                        End If

                        If _Transaction.TxnType <> "" Then
                            .Parameters.AddWithValue("@TxnType", _Transaction.TxnType)
                            strHead += ",TxnType"
                            strTail += ",@TxnType"
                        End If

                        If _Transaction.TxnLineID <> "" Then
                            .Parameters.AddWithValue("@TxnLineID", _Transaction.TxnLineID)
                            strHead += ",TxnLineID"
                            strTail += ",@TxnLineID"
                        End If

                        If _Transaction.EntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@EntityRef_ListID", _Transaction.EntityRef_ListID)
                            strHead += ",EntityRef_ListID"
                            strTail += ",@EntityRef_ListID"
                        End If

                        If _Transaction.EntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@EntityRef_FullName", _Transaction.EntityRef_FullName)
                            strHead += ",EntityRef_FullName"
                            strTail += ",@EntityRef_FullName"
                        End If

                        If _Transaction.AccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@AccountRef_ListID", _Transaction.AccountRef_ListID)
                            strHead += ",AccountRef_ListID"
                            strTail += ",@AccountRef_ListID"
                        End If

                        If _Transaction.AccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@AccountRef_FullName", _Transaction.AccountRef_FullName)
                            strHead += ",AccountRef_FullName"
                            strTail += ",@AccountRef_FullName"
                        End If

                        If _Transaction.TxnDate <> "" Then
                            'if date time
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_Transaction.TxnDate))
                            strHead += ",TxnDate"
                            strTail += ",@TxnDate"
                        End If

                        If _Transaction.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", _Transaction.RefNumber)
                            strHead += ",RefNumber"
                            strTail += ",@RefNumber"
                        End If

                        If _Transaction.Amount <> "" Then
                            'if numeric
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_Transaction.Amount, Globalization.CultureInfo.InvariantCulture))
                            strHead += ",Amount"
                            strTail += ",@Amount"
                        End If

                        If _Transaction.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", _Transaction.CurrencyRef_ListID)
                            strHead += ",CurrencyRef_ListID"
                            strTail += ",@CurrencyRef_ListID"
                        End If

                        If _Transaction.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", _Transaction.CurrencyRef_FullName)
                            strHead += ",CurrencyRef_FullName"
                            strTail += ",@CurrencyRef_FullName"
                        End If

                        If _Transaction.ExchangeRate <> "" Then
                            'if numeric
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(_Transaction.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            strHead += ",ExchangeRate"
                            strTail += ",@ExchangeRate"
                        End If

                        If _Transaction.AmountInHomeCurrency <> "" Then
                            'if numeric
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(_Transaction.AmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            strHead += ",AmountInHomeCurrency"
                            strTail += ",@AmountInHomeCurrency"
                        End If

                        If _Transaction.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", _Transaction.Memo)
                            ' The same bracketing as in the update, because MEMO is reserved in
                            ' Access SQL.
                            strHead += ",[Memo]"
                            strTail += ",@FooMemo"
                        End If


                        ' Unlike the update, the insert never sets LSData, so a new row receives
                        ' whatever the table supplies for that column.
                        If _Transaction.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _Transaction.UserData)
                            strHead += ",UserData"
                            strTail += ",@UserData"
                        End If

                        ' Worked example: with TxnID empty and Amount and Memo set, strHead is
                        ' ",Amount,[Memo]" and strTail is ",@Amount,@FooMemo", which trim to
                        ' "INSERT INTO [transaction] ( Amount,[Memo] ) VALUES ( @Amount,@FooMemo
                        ' )". TrimStart removes only leading commas, so nothing inside the lists
                        ' changes.
                        strSQL1 += strHead.TrimStart(","c) + " ) VALUES ( " & strTail.TrimStart(","c) + " )"
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = strSQL1
                    End With
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    ' Counted only after the insert succeeds.
                    GlobalVariable.gRowsAdded += 1
                End If

            Catch ex As Exception
                ' Releases whichever command the field holds when the failure happens, either the
                ' count command or the write command.
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                ' The log line carries the TxnID and the statement text as far as it was built.
                ' Values are bound as parameters, so they do not appear in the text, and strSQL1
                ' is still empty if the failure came during the count query.
                glog.LogEntry(gError, "Error Populating Access db. TxnID:" & _Transaction.TxnID & ". " & strSQL1 & " " & ex.Message, gMyName, False)
                ' The error is also recorded through NewError under the table name; the loop then
                ' goes on to the next record.
                Call NewError(TableNameQB, "Populating Access", ex.Message, "", Nothing)
            End Try
        Next _Transaction
    End Sub
    '*********************************************************************************************
    Private Sub SQLServerPopulate(_transactionList As List(Of Transaction))
        ' These locals follow the same rules as in AccessPopulate, including nRecCount carrying
        ' over between records when the count query is skipped.
        Dim strSQL As String = ""
        Dim strSQL1 As String = ""
        Dim strHead As String = ""
        Dim strTail As String = ""
        Dim nRecCount As Object = 0

        ' Mirrors AccessPopulate step by step, using SqlClient types and oConnSQL; a change to one
        ' path usually needs the same change in the other.
        For Each _Transaction In _transactionList
            Try
                ' As in the Access path, cancellation stops the whole list, and it is checked only
                ' between records.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' Counted before the database work, so failed records still move the progress
                ' count forward.
                gRecordSent += 1
                strSQL1 = ""
                RaiseEvent StatusEvent("Sending to database: Transaction")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The same three-way condition decides whether the existence lookup runs, and Or
                ' evaluates every operand.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    strSQL = "SELECT COUNT(*) " &
                    "FROM [transaction] " &
                    "WHERE TxnID = @TxnID"
                    ' The same bracketed table name and parameterized TxnID as in the Access
                    ' lookup.
                    commandSQL = New SqlClient.SqlCommand(strSQL, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@TxnID", If(_Transaction.TxnID, ""))
                    ' The result comes back boxed in an Object and is compared late-bound in the
                    ' next test.
                    nRecCount = commandSQL.ExecuteScalar()
                    commandSQL.Dispose()
                End If

                ' Any count of 1 or more updates, and the WHERE applies to every row with this
                ' TxnID.
                If nRecCount > 0 Then
                    strSQL1 = "UPDATE [transaction] Set "
                    ' SqlClient matches parameters to placeholders by name, so order does not
                    ' affect binding here, but it follows the Access order so the two paths stay
                    ' easy to compare.
                    commandSQL = New SqlClient.SqlCommand()
                    With commandSQL
                        .Parameters.Clear()
                        ' Only non-empty fields are set, so empty or Nothing fields leave the
                        ' stored values unchanged.
                        If _Transaction.TimeCreated <> "" Then
                            ' Parsed using the current culture; text that cannot be read throws
                            ' into the Catch before the update runs.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_Transaction.TimeCreated))
                            ' This is the only SET item with no leading comma. Without TimeCreated
                            ' the leading comma is removed once the list is built.
                            strSQL1 += "TimeCreated =@TimeCreated"
                        End If
                        If _Transaction.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_Transaction.TimeModified))
                            strSQL1 += ",TimeModified=@TimeModified"
                        End If
                        If _Transaction.TxnType <> "" Then
                            .Parameters.AddWithValue("@TxnType", _Transaction.TxnType)
                            strSQL1 += ",TxnType=@TxnType"
                        End If
                        If _Transaction.TxnLineID <> "" Then
                            .Parameters.AddWithValue("@TxnLineID", _Transaction.TxnLineID)
                            strSQL1 += ",TxnLineID=@TxnLineID"
                        End If
                        If _Transaction.EntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@EntityRef_ListID", _Transaction.EntityRef_ListID)
                            strSQL1 += ",EntityRef_ListID=@EntityRef_ListID"
                        End If
                        If _Transaction.EntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@EntityRef_FullName", _Transaction.EntityRef_FullName)
                            strSQL1 += ",EntityRef_FullName=@EntityRef_FullName"
                        End If
                        If _Transaction.AccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@AccountRef_ListID", _Transaction.AccountRef_ListID)
                            strSQL1 += ",AccountRef_ListID=@AccountRef_ListID"
                        End If
                        If _Transaction.AccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@AccountRef_FullName", _Transaction.AccountRef_FullName)
                            strSQL1 += ",AccountRef_FullName=@AccountRef_FullName"
                        End If
                        If _Transaction.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_Transaction.TxnDate))
                            strSQL1 += ",TxnDate=@TxnDate"
                        End If
                        If _Transaction.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", _Transaction.RefNumber)
                            strSQL1 += ",RefNumber=@RefNumber"
                        End If
                        If _Transaction.Amount <> "" Then
                            ' The invariant culture fixes the decimal separator as a point, the
                            ' same as in the Access path.
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_Transaction.Amount, Globalization.CultureInfo.InvariantCulture))
                            strSQL1 += ",Amount=@Amount"
                        End If
                        If _Transaction.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", _Transaction.CurrencyRef_ListID)
                            strSQL1 += ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If
                        If _Transaction.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", _Transaction.CurrencyRef_FullName)
                            strSQL1 += ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If
                        If _Transaction.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(_Transaction.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            strSQL1 += ",ExchangeRate=@ExchangeRate"
                        End If
                        If _Transaction.AmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(_Transaction.AmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            strSQL1 += ",AmountInHomeCurrency=@AmountInHomeCurrency"
                        End If
                        If _Transaction.Memo <> "" Then
                            ' Unlike the Access path, Memo is written without brackets and uses a
                            ' @Memo placeholder.
                            .Parameters.AddWithValue("@Memo", _Transaction.Memo)
                            strSQL1 += ",Memo=@Memo"
                        End If
                        ' Always writing LSData keeps the SET list non-empty even when every field
                        ' is empty.
                        .Parameters.AddWithValue("@LSData", "")
                        strSQL1 += ",LSData=@LSData"
                        ' Removes the leading comma when TimeCreated was absent; for example, "Set
                        ' ,TxnType=@TxnType,..." becomes "Set TxnType=@TxnType,...".
                        strSQL1 = strSQL1.Replace("UPDATE [transaction] Set ,", "UPDATE [transaction] Set ")
                        If _Transaction.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _Transaction.UserData)
                            strSQL1 += ",UserData=@UserData"
                        End If
                        ' Name binding would accept TxnID in any position, but it stays last to
                        ' match the WHERE clause, as in the Access path.
                        .Parameters.AddWithValue("@TxnID", If(_Transaction.TxnID, ""))
                        strSQL1 += " WHERE TxnID=@TxnID"

                        ' oConnSQL must already be open; this method only uses it.
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = strSQL1
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    ' Counts statements that succeeded, not rows affected.
                    GlobalVariable.gRowsUpdated += 1
                Else
                    strHead = ""
                    strTail = ""
                    ' The insert path for a count of 0, including a count carried over from an
                    ' earlier record.
                    strSQL1 = "INSERT INTO [transaction] ( "

                    commandSQL = New SqlClient.SqlCommand()
                    With commandSQL
                        .Parameters.Clear()

                        ' TxnID is the only column without a leading comma. Without TxnID the
                        ' lists' leading comma is trimmed when the statement is put together.
                        If _Transaction.TxnID <> "" Then
                            ' TxnID goes first when present; otherwise the leading comma of the
                            ' next column is trimmed later.
                            .Parameters.AddWithValue("@TxnID", _Transaction.TxnID)
                            strHead += "TxnID"
                            strTail += "@TxnID"
                        End If

                        If _Transaction.TimeCreated <> "" Then
                            'if date time
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_Transaction.TimeCreated))
                            ' Column name and placeholder are appended together so the two lists
                            ' stay aligned.
                            strHead += ",TimeCreated"
                            strTail += ",@TimeCreated"
                        End If

                        If _Transaction.TimeModified <> "" Then
                            'if date time
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_Transaction.TimeModified))
                            strHead += ",TimeModified"
                            strTail += ",@TimeModified"
                        End If

                        If _Transaction.TxnType <> "" Then
                            .Parameters.AddWithValue("@TxnType", _Transaction.TxnType)
                            strHead += ",TxnType"
                            strTail += ",@TxnType"
                        End If

                        If _Transaction.TxnLineID <> "" Then
                            .Parameters.AddWithValue("@TxnLineID", _Transaction.TxnLineID)
                            strHead += ",TxnLineID"
                            strTail += ",@TxnLineID"
                        End If

                        If _Transaction.EntityRef_ListID <> "" Then
                            .Parameters.AddWithValue("@EntityRef_ListID", _Transaction.EntityRef_ListID)
                            strHead += ",EntityRef_ListID"
                            strTail += ",@EntityRef_ListID"
                        End If

                        If _Transaction.EntityRef_FullName <> "" Then
                            .Parameters.AddWithValue("@EntityRef_FullName", _Transaction.EntityRef_FullName)
                            strHead += ",EntityRef_FullName"
                            strTail += ",@EntityRef_FullName"
                        End If

                        If _Transaction.AccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@AccountRef_ListID", _Transaction.AccountRef_ListID)
                            strHead += ",AccountRef_ListID"
                            strTail += ",@AccountRef_ListID"
                        End If

                        If _Transaction.AccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@AccountRef_FullName", _Transaction.AccountRef_FullName)
                            strHead += ",AccountRef_FullName"
                            strTail += ",@AccountRef_FullName"
                        End If

                        If _Transaction.TxnDate <> "" Then
                            'if date time
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_Transaction.TxnDate))
                            strHead += ",TxnDate"
                            strTail += ",@TxnDate"
                        End If

                        If _Transaction.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", _Transaction.RefNumber)
                            strHead += ",RefNumber"
                            strTail += ",@RefNumber"
                        End If

                        If _Transaction.Amount <> "" Then
                            'if numeric
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_Transaction.Amount, Globalization.CultureInfo.InvariantCulture))
                            strHead += ",Amount"
                            strTail += ",@Amount"
                        End If

                        If _Transaction.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", _Transaction.CurrencyRef_ListID)
                            strHead += ",CurrencyRef_ListID"
                            strTail += ",@CurrencyRef_ListID"
                        End If

                        If _Transaction.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", _Transaction.CurrencyRef_FullName)
                            strHead += ",CurrencyRef_FullName"
                            strTail += ",@CurrencyRef_FullName"
                        End If

                        If _Transaction.ExchangeRate <> "" Then
                            'if numeric
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(_Transaction.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            strHead += ",ExchangeRate"
                            strTail += ",@ExchangeRate"
                        End If

                        If _Transaction.AmountInHomeCurrency <> "" Then
                            'if numeric
                            .Parameters.AddWithValue("@AmountInHomeCurrency", Convert.ToDecimal(_Transaction.AmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            strHead += ",AmountInHomeCurrency"
                            strTail += ",@AmountInHomeCurrency"
                        End If

                        If _Transaction.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", _Transaction.Memo)
                            strHead += ",Memo"
                            strTail += ",@Memo"
                        End If

                        ' As in the Access insert, LSData is not supplied here, so the table
                        ' decides its value for a new row.
                        If _Transaction.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _Transaction.UserData)
                            strHead += ",UserData"
                            strTail += ",@UserData"
                        End If

                        ' Worked example: with TxnID "A1" and Amount "5" set, the statement is
                        ' "INSERT INTO [transaction] ( TxnID,Amount ) VALUES ( @TxnID,@Amount )".
                        strSQL1 += strHead.TrimStart(","c) + " ) VALUES ( " & strTail.TrimStart(","c) + " )"
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = strSQL1
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    ' Counted only after the insert succeeds.
                    GlobalVariable.gRowsAdded += 1
                End If

            Catch ex As Exception
                ' Releases whichever command the field holds at the moment of failure.
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                ' Logs the TxnID and the statement text built so far; the text is empty if the
                ' failure happened during the count query.
                glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & _Transaction.TxnID & ". " & strSQL1 & " " & ex.Message, gMyName, False)
                ' Records the error through NewError, after which the loop goes on to the next
                ' record.
                Call NewError(TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)
            End Try
        Next _Transaction
    End Sub

End Class
