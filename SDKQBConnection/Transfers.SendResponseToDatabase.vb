Option Strict Off
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client

Imports SDKQBConnection.Module_SDKCore

Partial Public Class Transfers
    ''' <summary>
    ''' Routes a parsed batch to the writer for the configured database type. Azure SQL uses the SQL
    ''' Server writer because both go through SqlClient. Any other type writes nothing. An exception
    ''' that escapes a writer is logged and added to the error list here; each writer already
    ''' catches failures per record.
    ''' </summary>
    Private Sub SendResponseToDatabase(_transferList As List(Of Transfer))
        ' The writers catch failures per record, so only exceptions raised outside their
        ' per-record Try arrive here. Examples are For Each over a Nothing list, or an exception
        ' thrown while a writer's own catch block is logging. In both cases the rest of the batch
        ' is not written, and the caller is not told, because this Sub returns normally.
        Try
            ' The database type is read once per batch, so every record of one call goes to the
            ' same writer. Each writer uses its own connection field (oConnAccess, oConnSQL,
            ' oConnMySQL or oConnOracle) as it stands; nothing here opens or checks a connection.
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    ' Access goes through OleDb, which binds by position, so that writer adds its
                    ' parameters strictly in placeholder order.
                    AccessPopulate(_transferList)
                Case Enumerations.DatabaseType.SQLServer
                    ' SQL Server and Azure share one writer and one connection field, so a change
                    ' to SQLServerPopulate reaches both.
                    SQLServerPopulate(_transferList)
                Case Enumerations.DatabaseType.Azure
                    SQLServerPopulate(_transferList)
                Case Enumerations.DatabaseType.MySQL
                    ' The MySQL writer leaves Memo unquoted and names its parameter @Memo, unlike
                    ' the OleDb and SqlClient writers.
                    MySQLServerPopulate(_transferList)
                Case Enumerations.DatabaseType.Oracle
                    ' The Oracle writer uses ":" placeholders and binds by position, like the
                    ' Access writer.
                    OraclePopulate(_transferList)
                ' An unmatched type writes nothing and raises no event. gRecordSent, gRowsAdded
                ' and gRowsUpdated stay unchanged, and a populate caller still goes on to its end
                ' query and returns True.
                Case Else
            End Select
        Catch f As System.Exception
            ' Only the exception message is logged, because which record was being written is not
            ' known at this level.
            glog.LogEntry(gError, "Error Sending Transfer Response to database. " & f.Message, gMyName, False)
            ' NewError gets TableNameQB, the QuickBooks-side name, as the other error calls in
            ' this class do, not TableNameDB.
            NewError(TableNameQB, "SendResponseToDatabase", f.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Upserts each transfer into the Access table through OleDb, one command per record. A failing
    ''' record is logged and passed to NewError, and the loop goes on, so one bad row never stops
    ''' the batch.
    ''' </summary>
    Private Sub AccessPopulate(_transferList As List(Of Transfer))
        ' sql holds only the existence lookup text. The write statement is built separately in
        ' sqlPar, so the lookup never appears in the logged statement.
        Dim sql As String = ""
        ' sqlPar is declared outside the loop so the catch can log whatever statement text the
        ' failing record had reached.
        Dim sqlPar As String = ""
        ' _set collects the insert's column names and _values their placeholders; both are rebuilt
        ' for each inserted record.
        Dim _set As String = ""
        Dim _values As String = ""
        ' Object, so the comparison below works with whatever numeric type the provider returns
        ' for COUNT(*).
        Dim _count As Object = 0
        ' Records are written one at a time, in list order, each with its own lookup and write
        ' command. No transaction is opened here, so rows written before a failure or a cancel
        ' stay in the table.
        For Each _transferTemp As Transfer In _transferList

            ' Per-record Try: an exception skips only the current record, and For Each goes on
            ' with the next one.
            Try
                ' Cancel stops before the current record; rows already written from this batch
                ' stay in the table.
                If gCancel Then
                    ' The populate callers check gCancel after SendResponseToDatabase and then
                    ' skip the end query, so a cancelled load returns False with a partly written
                    ' batch.
                    RaiseEvent CancelEvent()
                    ' Return leaves the whole writer, not just this record, so no later record of
                    ' the batch is looked up or written.
                    Return
                End If

                ' Counted before the write, so the progress figure includes records that fail.
                gRecordSent += 1
                ' Cleared before the lookup, so a failing lookup is logged with an empty statement
                ' rather than with the previous record's text.
                sqlPar = ""
                RaiseEvent StatusEvent("Sending to database: Transfer")
                ' gRecordSent is not reset between pages of a paged load, so progress runs across
                ' batches. Example: with 2500 records in pages of 1000, the first record of the
                ' third page reports 2001 of 2500.
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' The existence check runs only when gSupportUserDataField is set, gAppendData
                ' is empty or a refresh is writing; otherwise _count is not refreshed for this record.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    ' The count matches on TxnID alone. _count starts at 0 and is written only by
                    ' this lookup, so when the lookup is skipped for the whole batch every record
                    ' is inserted. This fits the populate paths, which delete or recreate the
                    ' table before writing when gAppendData is "del".
                    sql = "SELECT COUNT(*) FROM transfer WHERE TxnID = @TxnID"
                    ' The class-level commandAccess is used first for the lookup and then for the
                    ' write, so the catch below disposes whichever command it last held.
                    commandAccess = New OleDbCommand(sql, oConnAccess)
                    ' Nothing becomes "" so the parameter always carries a value.
                    commandAccess.Parameters.AddWithValue("@TxnID", If(_transferTemp.TxnID, ""))
                    ' COUNT(*) always returns one row, so ExecuteScalar yields 0, not Nothing,
                    ' when no row has this TxnID.
                    _count = commandAccess.ExecuteScalar
                    ' Disposed before the write command is created, so each record has at most one
                    ' command alive.
                    commandAccess.Dispose()
                End If

                ' An existing TxnID is updated in place; otherwise the record is inserted. Empty
                ' fields are never written, so an update keeps the stored value and an insert
                ' leaves the column to its default. Nothing equals "" in Visual Basic, so unset
                ' fields are skipped too.
                If _count > 0 Then
                    ' The Replace after LSData matches the exact text "UPDATE transfer Set ".
                    ' Changing the case or spacing here without changing that Replace would leave
                    ' a stray comma after Set.
                    sqlPar = "UPDATE transfer Set "
                    ' A fresh command is built for the write, so no parameter from the lookup
                    ' stays in the positional list.
                    commandAccess = New OleDbCommand
                    With commandAccess
                        ' OleDb ignores parameter names and binds by position, so each
                        ' AddWithValue must come in the same order as its placeholder in sqlPar.
                        ' That is why the TxnID for the WHERE clause is added last.
                        .Parameters.Clear()
                        'TimeCreated
                        If _transferTemp.TimeCreated <> "" Then
                            ' TimeCreated is the only SET item written without a leading comma,
                            ' and every later item starts with one; new fields must follow the
                            ' same pattern.
                            .Parameters.AddWithValue("@TimeCreated", CDate(_transferTemp.TimeCreated))
                            ' CDate throws on text it cannot read as a date, which skips the whole
                            ' record through the catch below.
                            sqlPar = sqlPar & "TimeCreated=@TimeCreated"
                        End If
                        'TimeModified
                        If _transferTemp.TimeModified <> "" Then
                            ' Converted the same way as TimeCreated, so the column receives a date
                            ' value rather than the QuickBooks text.
                            .Parameters.AddWithValue("@TimeModified", CDate(_transferTemp.TimeModified))
                            sqlPar = sqlPar & ",TimeModified=@TimeModified"
                        End If
                        'EditSequence
                        If _transferTemp.EditSequence <> "" Then
                            ' EditSequence is stored as text, without any conversion.
                            .Parameters.AddWithValue("@EditSequence", _transferTemp.EditSequence)
                            sqlPar = sqlPar & ",EditSequence=@EditSequence"
                        End If
                        'TxnNumber
                        If _transferTemp.TxnNumber <> "" Then
                            ' Integer.Parse throws on a non-numeric TxnNumber, and the catch below
                            ' then skips the record. Example: "42" is stored as 42.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(_transferTemp.TxnNumber))
                            sqlPar = sqlPar & ",TxnNumber=@TxnNumber"
                        End If
                        'TxnDate
                        If _transferTemp.TxnDate <> "" Then
                            ' TxnDate also goes through CDate, so it is read with the current
                            ' culture's settings, like the two time stamps.
                            .Parameters.AddWithValue("@TxnDate", CDate(_transferTemp.TxnDate))
                            sqlPar = sqlPar & ",TxnDate=@TxnDate"
                        End If
                        'TransferFromAccountRef_ListID
                        If _transferTemp.TransferFromAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TransferFromAccountRef_ListID", _transferTemp.TransferFromAccountRef_ListID)
                            ' The ListID and FullName of each account reference are tested on
                            ' their own, so either can be written without the other.
                            sqlPar = sqlPar & ",TransferFromAccountRef_ListID=@TransferFromAccountRef_ListID"
                        End If
                        'TransferFromAccountRef_FullName
                        If _transferTemp.TransferFromAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TransferFromAccountRef_FullName", _transferTemp.TransferFromAccountRef_FullName)
                            sqlPar = sqlPar & ",TransferFromAccountRef_FullName=@TransferFromAccountRef_FullName"
                        End If
                        'FromAccountBalance
                        If _transferTemp.FromAccountBalance <> "" Then
                            ' Convert.ToDecimal uses the invariant culture; CDate converts with the
                            ' current culture settings.
                            .Parameters.AddWithValue("@FromAccountBalance", Convert.ToDecimal(_transferTemp.FromAccountBalance, Globalization.CultureInfo.InvariantCulture))
                            sqlPar = sqlPar & ",FromAccountBalance=@FromAccountBalance"
                        End If
                        'TransferToAccountRef_ListID
                        If _transferTemp.TransferToAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TransferToAccountRef_ListID", _transferTemp.TransferToAccountRef_ListID)
                            sqlPar = sqlPar & ",TransferToAccountRef_ListID=@TransferToAccountRef_ListID"
                        End If
                        'TransferToAccountRef_FullName
                        If _transferTemp.TransferToAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TransferToAccountRef_FullName", _transferTemp.TransferToAccountRef_FullName)
                            sqlPar = sqlPar & ",TransferToAccountRef_FullName=@TransferToAccountRef_FullName"
                        End If
                        'ToAccountBalance
                        If _transferTemp.ToAccountBalance <> "" Then
                            .Parameters.AddWithValue("@ToAccountBalance", Convert.ToDecimal(_transferTemp.ToAccountBalance, Globalization.CultureInfo.InvariantCulture))
                            ' Invariant culture means "." is always the decimal point, whatever
                            ' the machine's settings. Example: "1500.75" is stored as 1500.75;
                            ' text that does not parse throws and skips the record.
                            sqlPar = sqlPar & ",ToAccountBalance=@ToAccountBalance"
                        End If
                        'ClassRef_ListID
                        If _transferTemp.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", _transferTemp.ClassRef_ListID)
                            sqlPar = sqlPar & ",ClassRef_ListID=@ClassRef_ListID"
                        End If
                        'ClassRef_FullName
                        If _transferTemp.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", _transferTemp.ClassRef_FullName)
                            sqlPar = sqlPar & ",ClassRef_FullName=@ClassRef_FullName"
                        End If
                        'Amount
                        If _transferTemp.Amount <> "" Then
                            ' With the invariant culture a comma counts as a thousands separator,
                            ' so "1,250.00" is read as 1250.
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_transferTemp.Amount, Globalization.CultureInfo.InvariantCulture))
                            sqlPar = sqlPar & ",Amount=@Amount"
                        End If
                        'Memo
                        If _transferTemp.Memo <> "" Then
                            ' The parameter is named @FooMemo while the column is Memo. OleDb goes
                            ' by position, so only this parameter's place in the list decides
                            ' which placeholder it fills.
                            .Parameters.AddWithValue("@FooMemo", _transferTemp.Memo)
                            ' Brackets make Access read Memo as a column name rather than a
                            ' keyword.
                            sqlPar = sqlPar & ",[Memo]=@FooMemo"
                        End If
                        'new value field
                        .Parameters.AddWithValue("@LSData", "")
                        ' LSData is always written as an empty string, so every update blanks it,
                        ' and the SET list is never empty even when every other field is. Example:
                        ' a record with only TxnID gives "UPDATE transfer Set ,LSData=@LSData",
                        ' which the next line turns into "UPDATE transfer Set LSData=@LSData".
                        sqlPar = sqlPar & ",LSData=@LSData"
                        ' Needed whenever TimeCreated was empty, because the first item added then
                        ' starts with a comma. Example: with only Amount set, "Set
                        ' ,Amount=@Amount,LSData=@LSData" becomes "Set
                        ' Amount=@Amount,LSData=@LSData". It runs before UserData is appended,
                        ' since LSData already follows Set.
                        sqlPar = sqlPar.Replace("UPDATE transfer Set ,", "UPDATE transfer Set ")
                        'UserData
                        If _transferTemp.UserData <> "" Then
                            ' UserData is only written when non-empty, so an update never blanks a
                            ' stored value.
                            .Parameters.AddWithValue("@UserData", _transferTemp.UserData)
                            ' UserData comes after LSData in both the statement and the parameter
                            ' list, so positions stay aligned.
                            sqlPar = sqlPar & ",UserData=@UserData"
                        End If
                        ' Uses the same Nothing-to-"" fallback as the lookup, so the WHERE targets
                        ' exactly the rows the lookup counted.
                        .Parameters.AddWithValue("@TxnID", If(_transferTemp.TxnID, ""))
                        ' Every row with this TxnID is updated, so duplicate TxnIDs in the table
                        ' all receive the same values.
                        sqlPar = sqlPar & " WHERE TxnID=@TxnID"
                        ' ExecuteNonQuery needs oConnAccess to be open already; this writer
                        ' neither opens nor closes it.
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sqlPar
                    End With
                    ' The affected-row count is not checked, so gRowsUpdated counts statements
                    ' run, not rows changed.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    ' Counted only after ExecuteNonQuery returns.
                    gRowsUpdated += 1
                Else
                    ' Reset for each insert, so columns from an earlier record never carry into
                    ' this statement.
                    _set = ""
                    _values = ""
                    ' The column list is completed only after every field has been tested, in the
                    ' line that adds the VALUES part.
                    sqlPar = "INSERT INTO transfer ( "
                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()
                        'TxnID
                        If _transferTemp.TxnID <> "" Then
                            ' TxnID is the only INSERT column without a leading comma. Example:
                            ' with TxnID, TxnDate and Amount set, the statement is "INSERT INTO
                            ' transfer ( TxnID,TxnDate,Amount ) VALUES ( @TxnID,@TxnDate,@Amount
                            ' )".
                            .Parameters.AddWithValue("@TxnID", _transferTemp.TxnID)
                            ' A TxnID of Nothing also fails the test above, because Nothing equals
                            ' "" in Visual Basic, so such a record is inserted without a TxnID
                            ' value.
                            _set = _set & "TxnID"
                            _values = _values & "@TxnID"
                        End If
                        'TimeCreated
                        If _transferTemp.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", CDate(_transferTemp.TimeCreated))
                            ' Each name and its placeholder are appended together, so _set and
                            ' _values always hold the same number of items in the same order.
                            _set = _set & ",TimeCreated"
                            _values = _values & ",@TimeCreated"
                        End If
                        'TimeModified
                        If _transferTemp.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", CDate(_transferTemp.TimeModified))
                            _set = _set & ",TimeModified"
                            _values = _values & ",@TimeModified"
                        End If
                        'EditSequence
                        If _transferTemp.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _transferTemp.EditSequence)
                            _set = _set & ",EditSequence"
                            _values = _values & ",@EditSequence"
                        End If
                        'TxnNumber
                        If _transferTemp.TxnNumber <> "" Then
                            ' Parsed as in the update path, so "0042" is stored as 42 and leading
                            ' zeros are not kept.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(_transferTemp.TxnNumber))
                            _set = _set & ",TxnNumber"
                            _values = _values & ",@TxnNumber"
                        End If
                        'TxnDate
                        If _transferTemp.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", CDate(_transferTemp.TxnDate))
                            _set = _set & ",TxnDate"
                            _values = _values & ",@TxnDate"
                        End If
                        'TransferFromAccountRef_ListID
                        If _transferTemp.TransferFromAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TransferFromAccountRef_ListID", _transferTemp.TransferFromAccountRef_ListID)
                            _set = _set & ",TransferFromAccountRef_ListID"
                            _values = _values & ",@TransferFromAccountRef_ListID"
                        End If
                        'TransferFromAccountRef_FullName
                        If _transferTemp.TransferFromAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TransferFromAccountRef_FullName", _transferTemp.TransferFromAccountRef_FullName)
                            _set = _set & ",TransferFromAccountRef_FullName"
                            _values = _values & ",@TransferFromAccountRef_FullName"
                        End If
                        'FromAccountBalance
                        If _transferTemp.FromAccountBalance <> "" Then
                            .Parameters.AddWithValue("@FromAccountBalance", Convert.ToDecimal(_transferTemp.FromAccountBalance, Globalization.CultureInfo.InvariantCulture))
                            _set = _set & ",FromAccountBalance"
                            _values = _values & ",@FromAccountBalance"
                        End If
                        'TransferToAccountRef_ListID
                        If _transferTemp.TransferToAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TransferToAccountRef_ListID", _transferTemp.TransferToAccountRef_ListID)
                            _set = _set & ",TransferToAccountRef_ListID"
                            _values = _values & ",@TransferToAccountRef_ListID"
                        End If
                        'TransferToAccountRef_FullName
                        If _transferTemp.TransferToAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TransferToAccountRef_FullName", _transferTemp.TransferToAccountRef_FullName)
                            _set = _set & ",TransferToAccountRef_FullName"
                            _values = _values & ",@TransferToAccountRef_FullName"
                        End If
                        'ToAccountBalance
                        If _transferTemp.ToAccountBalance <> "" Then
                            .Parameters.AddWithValue("@ToAccountBalance", Convert.ToDecimal(_transferTemp.ToAccountBalance, Globalization.CultureInfo.InvariantCulture))
                            _set = _set & ",ToAccountBalance"
                            _values = _values & ",@ToAccountBalance"
                        End If
                        'ClassRef_ListID
                        If _transferTemp.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", _transferTemp.ClassRef_ListID)
                            _set = _set & ",ClassRef_ListID"
                            _values = _values & ",@ClassRef_ListID"
                        End If
                        'ClassRef_FullName
                        If _transferTemp.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", _transferTemp.ClassRef_FullName)
                            _set = _set & ",ClassRef_FullName"
                            _values = _values & ",@ClassRef_FullName"
                        End If
                        'Amount
                        If _transferTemp.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_transferTemp.Amount, Globalization.CultureInfo.InvariantCulture))
                            _set = _set & ",Amount"
                            _values = _values & ",@Amount"
                        End If
                        'Memo
                        If _transferTemp.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", _transferTemp.Memo)
                            ' The column list brackets Memo, while the placeholder keeps the name
                            ' @FooMemo, as in the update.
                            _set = _set & ",[Memo]"
                            _values = _values & ",@FooMemo"
                        End If
                        'UserData
                        If _transferTemp.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _transferTemp.UserData)
                            ' UserData goes last in both lists. The insert has no LSData column,
                            ' so a new row leaves LSData to the column default.
                            _set = _set & ",UserData"
                            _values = _values & ",@UserData"
                        End If
                        ' TrimStart drops the leading comma left when TxnID was empty. Example:
                        ' with only TxnDate and Amount set, _set ",TxnDate,Amount" becomes
                        ' "TxnDate,Amount", and _values ",@TxnDate,@Amount" is trimmed the same
                        ' way.
                        sqlPar = sqlPar & _set.TrimStart(","c) & " ) VALUES ( " & _values.TrimStart(","c) & " )"
                        ' As in the update, oConnAccess must already be open.
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sqlPar
                    End With
                    ' Same positional rule as the update: parameters are added in the order of the
                    ' column list.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    ' Counted only after ExecuteNonQuery returns without an exception.
                    gRowsAdded += 1
                End If
            Catch f As Exception
                ' commandAccess may still point at the lookup command disposed earlier, or at the
                ' write command that failed. The Nothing check covers a field that was never
                ' assigned.
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                ' The log shows the statement text with placeholders, not the values; sqlPar is
                ' still empty when the lookup itself failed.
                glog.LogEntry(gError, "Error Populating Access db. TxnID:" & _transferTemp.TxnID & ". " & sqlPar & " " & f.Message, gMyName, False)
                ' NewError gets only the message; the TxnID and the statement text are in the log
                ' line above.
                NewError(TableNameQB, "Populating Access", f.Message, "", Nothing)
            End Try

        Next
    End Sub
    ''' <summary>
    ''' Same upsert as AccessPopulate over SqlClient, used for both SQL Server and Azure SQL.
    ''' SqlClient binds parameters by name. Parameters are still added in the order of their
    ''' placeholders, like the other writers.
    ''' </summary>
    Private Sub SQLServerPopulate(_transferList As List(Of Transfer))
        ' Same locals as the Access writer; sqlPar again holds the statement text that the catch
        ' logs.
        Dim sql As String = ""
        Dim sqlPar As String = ""
        Dim _set As String = ""
        Dim _values As String = ""
        ' Declared as Object so the late-bound > comparison below accepts the Integer that
        ' SqlClient returns for COUNT(*); Option Strict Off allows this.
        Dim _count As Object = 0
        ' One lookup and one write per record, in list order, with no transaction around the
        ' batch.
        For Each _transferTemp As Transfer In _transferList

            ' A failure here skips only the current record.
            Try
                ' Cancel stops before the current record; earlier rows of the batch stay written.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    ' Leaves the writer. SendResponseToDatabase then returns as well, and the
                    ' populate caller sees gCancel and skips the end query.
                    Return
                End If

                ' Counted before the write, so failed records still advance progress.
                gRecordSent += 1
                ' Reset before the lookup, so a lookup failure is logged with an empty statement.
                sqlPar = ""
                RaiseEvent StatusEvent("Sending to database: Transfer")
                ' Raised before any database call, so a handler sees the record number even for a
                ' record that then fails.
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' Lookup only when gSupportUserDataField is set, gAppendData is empty or a refresh is writing; otherwise
                ' _count is not refreshed for this record.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    ' As with Access, if the lookup is skipped for the whole batch, _count stays
                    ' at its starting 0 and every record takes the insert path.
                    sql = "SELECT COUNT(*) FROM transfer WHERE TxnID = @TxnID"
                    ' commandSQL is a field shared by the lookup and the write; the catch disposes
                    ' whichever command it holds.
                    commandSQL = New SqlCommand(sql, oConnSQL)
                    ' Nothing becomes "" so the parameter is never left without a value.
                    commandSQL.Parameters.AddWithValue("@TxnID", If(_transferTemp.TxnID, ""))
                    ' COUNT(*) returns one row, so the scalar is 0, not Nothing, when the TxnID is
                    ' absent.
                    _count = commandSQL.ExecuteScalar
                    commandSQL.Dispose()
                End If

                ' COUNT(*) comes back from SqlClient as an Integer; a match means update,
                ' otherwise insert. Empty or unset fields are left out of both statements.
                If _count > 0 Then
                    ' The Replace after LSData matches this exact text, so the two must change
                    ' together.
                    sqlPar = "UPDATE transfer Set "
                    commandSQL = New SqlCommand
                    With commandSQL
                        .Parameters.Clear()
                        'TimeCreated
                        If _transferTemp.TimeCreated <> "" Then
                            ' The first SET item has no leading comma; every later item adds one.
                            .Parameters.AddWithValue("@TimeCreated", CDate(_transferTemp.TimeCreated))
                            ' A record with no TimeCreated starts the list with a comma, which the
                            ' Replace below removes.
                            sqlPar = sqlPar & "TimeCreated=@TimeCreated"
                        End If
                        'TimeModified
                        If _transferTemp.TimeModified <> "" Then
                            ' CDate reads the text with the current culture; text it cannot read
                            ' throws, and the record is skipped.
                            .Parameters.AddWithValue("@TimeModified", CDate(_transferTemp.TimeModified))
                            sqlPar = sqlPar & ",TimeModified=@TimeModified"
                        End If
                        'EditSequence
                        If _transferTemp.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _transferTemp.EditSequence)
                            sqlPar = sqlPar & ",EditSequence=@EditSequence"
                        End If
                        'TxnNumber
                        If _transferTemp.TxnNumber <> "" Then
                            ' A non-numeric TxnNumber throws here, and that record is logged and
                            ' skipped.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(_transferTemp.TxnNumber))
                            sqlPar = sqlPar & ",TxnNumber=@TxnNumber"
                        End If
                        'TxnDate
                        If _transferTemp.TxnDate <> "" Then
                            ' TxnDate follows the same CDate rule as the time stamps.
                            .Parameters.AddWithValue("@TxnDate", CDate(_transferTemp.TxnDate))
                            sqlPar = sqlPar & ",TxnDate=@TxnDate"
                        End If
                        'TransferFromAccountRef_ListID
                        If _transferTemp.TransferFromAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TransferFromAccountRef_ListID", _transferTemp.TransferFromAccountRef_ListID)
                            sqlPar = sqlPar & ",TransferFromAccountRef_ListID=@TransferFromAccountRef_ListID"
                        End If
                        'TransferFromAccountRef_FullName
                        If _transferTemp.TransferFromAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TransferFromAccountRef_FullName", _transferTemp.TransferFromAccountRef_FullName)
                            sqlPar = sqlPar & ",TransferFromAccountRef_FullName=@TransferFromAccountRef_FullName"
                        End If
                        'FromAccountBalance
                        If _transferTemp.FromAccountBalance <> "" Then
                            ' Invariant culture makes "." the decimal point on any machine.
                            ' Example: "99.5" is stored as 99.5.
                            .Parameters.AddWithValue("@FromAccountBalance", Convert.ToDecimal(_transferTemp.FromAccountBalance, Globalization.CultureInfo.InvariantCulture))
                            sqlPar = sqlPar & ",FromAccountBalance=@FromAccountBalance"
                        End If
                        'TransferToAccountRef_ListID
                        If _transferTemp.TransferToAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TransferToAccountRef_ListID", _transferTemp.TransferToAccountRef_ListID)
                            sqlPar = sqlPar & ",TransferToAccountRef_ListID=@TransferToAccountRef_ListID"
                        End If
                        'TransferToAccountRef_FullName
                        If _transferTemp.TransferToAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TransferToAccountRef_FullName", _transferTemp.TransferToAccountRef_FullName)
                            sqlPar = sqlPar & ",TransferToAccountRef_FullName=@TransferToAccountRef_FullName"
                        End If
                        'ToAccountBalance
                        If _transferTemp.ToAccountBalance <> "" Then
                            .Parameters.AddWithValue("@ToAccountBalance", Convert.ToDecimal(_transferTemp.ToAccountBalance, Globalization.CultureInfo.InvariantCulture))
                            sqlPar = sqlPar & ",ToAccountBalance=@ToAccountBalance"
                        End If
                        'ClassRef_ListID
                        If _transferTemp.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", _transferTemp.ClassRef_ListID)
                            sqlPar = sqlPar & ",ClassRef_ListID=@ClassRef_ListID"
                        End If
                        'ClassRef_FullName
                        If _transferTemp.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", _transferTemp.ClassRef_FullName)
                            sqlPar = sqlPar & ",ClassRef_FullName=@ClassRef_FullName"
                        End If
                        'Amount
                        If _transferTemp.Amount <> "" Then
                            ' An empty Amount is left out, so an update keeps the amount already
                            ' stored.
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_transferTemp.Amount, Globalization.CultureInfo.InvariantCulture))
                            sqlPar = sqlPar & ",Amount=@Amount"
                        End If
                        'Memo
                        If _transferTemp.Memo <> "" Then
                            ' With SqlClient the parameter name must match the placeholder, which
                            ' is why @FooMemo appears in both places.
                            .Parameters.AddWithValue("@FooMemo", _transferTemp.Memo)
                            ' Brackets quote the column name in T-SQL, matching the Access writer.
                            sqlPar = sqlPar & ",[Memo]=@FooMemo"
                        End If
                        'new value field
                        .Parameters.AddWithValue("@LSData", "")
                        ' Always written, so every update blanks LSData and the SET list is never
                        ' empty. Example: with only TxnID set, the final text is "UPDATE transfer
                        ' Set LSData=@LSData WHERE TxnID=@TxnID".
                        sqlPar = sqlPar & ",LSData=@LSData"
                        ' Removes the comma left after Set when TimeCreated was empty. Example:
                        ' "Set ,TxnDate=@TxnDate,LSData=@LSData" becomes "Set
                        ' TxnDate=@TxnDate,LSData=@LSData".
                        sqlPar = sqlPar.Replace("UPDATE transfer Set ,", "UPDATE transfer Set ")
                        'UserData
                        If _transferTemp.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _transferTemp.UserData)
                            ' UserData is only set when it is non-empty, and it is placed after
                            ' LSData.
                            sqlPar = sqlPar & ",UserData=@UserData"
                        End If
                        ' Uses the same fallback as the lookup, so the update targets the rows the
                        ' lookup counted.
                        .Parameters.AddWithValue("@TxnID", If(_transferTemp.TxnID, ""))
                        ' Every row carrying this TxnID is updated, not just the first.
                        sqlPar = sqlPar & " WHERE TxnID=@TxnID"
                        ' oConnSQL must already be open; this writer never opens or closes it.
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlPar
                    End With
                    ' Rows affected are not checked, so gRowsUpdated counts the statement rather
                    ' than the rows.
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsUpdated += 1
                Else
                    ' Reset for each insert, so nothing from the previous record's column list
                    ' carries over.
                    _set = ""
                    _values = ""
                    ' The column list and the VALUES list are joined at the end, once every field
                    ' has been tested.
                    sqlPar = "INSERT INTO transfer ( "
                    commandSQL = New SqlCommand
                    With commandSQL
                        .Parameters.Clear()
                        'TxnID
                        If _transferTemp.TxnID <> "" Then
                            ' The column list and the VALUES list grow in step, so each name lines
                            ' up with its placeholder.
                            .Parameters.AddWithValue("@TxnID", _transferTemp.TxnID)
                            ' A TxnID of Nothing fails the test as well, so that row is inserted
                            ' without a TxnID.
                            _set = _set & "TxnID"
                            _values = _values & "@TxnID"
                        End If
                        'TimeCreated
                        If _transferTemp.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", CDate(_transferTemp.TimeCreated))
                            _set = _set & ",TimeCreated"
                            _values = _values & ",@TimeCreated"
                        End If
                        'TimeModified
                        If _transferTemp.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", CDate(_transferTemp.TimeModified))
                            _set = _set & ",TimeModified"
                            _values = _values & ",@TimeModified"
                        End If
                        'EditSequence
                        If _transferTemp.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _transferTemp.EditSequence)
                            _set = _set & ",EditSequence"
                            _values = _values & ",@EditSequence"
                        End If
                        'TxnNumber
                        If _transferTemp.TxnNumber <> "" Then
                            ' "0042" parses to 42; a non-numeric value throws and skips the
                            ' record.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(_transferTemp.TxnNumber))
                            _set = _set & ",TxnNumber"
                            _values = _values & ",@TxnNumber"
                        End If
                        'TxnDate
                        If _transferTemp.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", CDate(_transferTemp.TxnDate))
                            _set = _set & ",TxnDate"
                            _values = _values & ",@TxnDate"
                        End If
                        'TransferFromAccountRef_ListID
                        If _transferTemp.TransferFromAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TransferFromAccountRef_ListID", _transferTemp.TransferFromAccountRef_ListID)
                            _set = _set & ",TransferFromAccountRef_ListID"
                            _values = _values & ",@TransferFromAccountRef_ListID"
                        End If
                        'TransferFromAccountRef_FullName
                        If _transferTemp.TransferFromAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TransferFromAccountRef_FullName", _transferTemp.TransferFromAccountRef_FullName)
                            _set = _set & ",TransferFromAccountRef_FullName"
                            _values = _values & ",@TransferFromAccountRef_FullName"
                        End If
                        'FromAccountBalance
                        If _transferTemp.FromAccountBalance <> "" Then
                            .Parameters.AddWithValue("@FromAccountBalance", Convert.ToDecimal(_transferTemp.FromAccountBalance, Globalization.CultureInfo.InvariantCulture))
                            _set = _set & ",FromAccountBalance"
                            _values = _values & ",@FromAccountBalance"
                        End If
                        'TransferToAccountRef_ListID
                        If _transferTemp.TransferToAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TransferToAccountRef_ListID", _transferTemp.TransferToAccountRef_ListID)
                            _set = _set & ",TransferToAccountRef_ListID"
                            _values = _values & ",@TransferToAccountRef_ListID"
                        End If
                        'TransferToAccountRef_FullName
                        If _transferTemp.TransferToAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TransferToAccountRef_FullName", _transferTemp.TransferToAccountRef_FullName)
                            _set = _set & ",TransferToAccountRef_FullName"
                            _values = _values & ",@TransferToAccountRef_FullName"
                        End If
                        'ToAccountBalance
                        If _transferTemp.ToAccountBalance <> "" Then
                            .Parameters.AddWithValue("@ToAccountBalance", Convert.ToDecimal(_transferTemp.ToAccountBalance, Globalization.CultureInfo.InvariantCulture))
                            _set = _set & ",ToAccountBalance"
                            _values = _values & ",@ToAccountBalance"
                        End If
                        'ClassRef_ListID
                        If _transferTemp.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", _transferTemp.ClassRef_ListID)
                            _set = _set & ",ClassRef_ListID"
                            _values = _values & ",@ClassRef_ListID"
                        End If
                        'ClassRef_FullName
                        If _transferTemp.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", _transferTemp.ClassRef_FullName)
                            _set = _set & ",ClassRef_FullName"
                            _values = _values & ",@ClassRef_FullName"
                        End If
                        'Amount
                        If _transferTemp.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_transferTemp.Amount, Globalization.CultureInfo.InvariantCulture))
                            _set = _set & ",Amount"
                            _values = _values & ",@Amount"
                        End If
                        'Memo
                        If _transferTemp.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", _transferTemp.Memo)
                            ' Uses the same [Memo] column and @FooMemo placeholder as the update.
                            _set = _set & ",[Memo]"
                            _values = _values & ",@FooMemo"
                        End If
                        'UserData
                        If _transferTemp.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _transferTemp.UserData)
                            ' The insert has no LSData, so a new row leaves it to the column
                            ' default.
                            _set = _set & ",UserData"
                            _values = _values & ",@UserData"
                        End If
                        ' TrimStart removes the single leading comma left when TxnID was empty.
                        ' Example: with only Amount and Memo set, the statement is "INSERT INTO
                        ' transfer ( Amount,[Memo] ) VALUES ( @Amount,@FooMemo )".
                        sqlPar = sqlPar & _set.TrimStart(","c) & " ) VALUES ( " & _values.TrimStart(","c) & " )"
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlPar
                    End With
                    ' Runs on oConnSQL, which must already be open.
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    ' Counted only after the insert succeeds.
                    gRowsAdded += 1
                End If
            Catch f As Exception
                ' commandSQL may hold the lookup command, disposed earlier, or the write command
                ' that failed.
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                ' The statement text in the log helps tell a lookup failure (empty sqlPar) from a
                ' write failure.
                glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & _transferTemp.TxnID & ". " & sqlPar & " " & f.Message, gMyName, False)
                ' NewError gets the message only; the TxnID is in the log line above.
                NewError(TableNameQB, "Populating Sql server db", f.Message, "", Nothing)
            End Try

        Next
    End Sub
    ''' <summary>
    ''' Same upsert over MySql.Data, which binds @-prefixed parameters by name. COUNT(*) comes back
    ''' as a 64-bit integer, which the late-bound comparison handles.
    ''' </summary>
    Private Sub MySQLServerPopulate(_transferList As List(Of Transfer))
        ' Same locals as the other writers; sqlPar is the text the catch logs.
        Dim sql As String = ""
        Dim sqlPar As String = ""
        Dim _set As String = ""
        Dim _values As String = ""
        ' Declared as Object so the late-bound > comparison accepts the 64-bit count that
        ' MySql.Data returns.
        Dim _count As Object = 0
        ' One lookup and one write per record, with no transaction, so earlier rows stay written
        ' if a later one fails.
        For Each _transferTemp As Transfer In _transferList

            ' A failure skips only the current record.
            Try
                ' Cancel returns before the current record; rows already written stay.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    ' Ends the writer; the populate caller then sees gCancel and skips the end
                    ' query.
                    Return
                End If

                ' Counted before the write, so failed records still advance the progress figure.
                gRecordSent += 1
                ' Reset so a failing lookup logs an empty statement, not the previous record's.
                sqlPar = ""
                RaiseEvent StatusEvent("Sending to database: Transfer")
                ' The progress event is raised before any database call for this record.
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' Lookup only when gSupportUserDataField is set, gAppendData is empty or a refresh is writing; otherwise
                ' _count is not refreshed.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    ' When this lookup is skipped for the whole batch, _count stays at 0 and every
                    ' record is inserted.
                    sql = "SELECT COUNT(*) FROM transfer WHERE TxnID = @TxnID"
                    commandMySQL = New MySqlCommand(sql, oConnMySQL)
                    ' Nothing becomes "", the same fallback used in the WHERE clause of the
                    ' update.
                    commandMySQL.Parameters.AddWithValue("@TxnID", If(_transferTemp.TxnID, ""))
                    ' COUNT(*) returns one row, so the result is 0 when the TxnID is absent.
                    _count = commandMySQL.ExecuteScalar
                    commandMySQL.Dispose()
                End If

                ' Any count above 0 sends the record to the update, even when several rows share
                ' the TxnID.
                If _count > 0 Then
                    ' Must stay identical to the text matched by the Replace below.
                    sqlPar = "UPDATE transfer Set "
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        'TimeCreated
                        If _transferTemp.TimeCreated <> "" Then
                            ' The first SET item has no leading comma; later items add one.
                            .Parameters.AddWithValue("@TimeCreated", CDate(_transferTemp.TimeCreated))
                            ' An empty TimeCreated leaves a leading comma, which the Replace after
                            ' LSData removes.
                            sqlPar = sqlPar & "TimeCreated=@TimeCreated"
                        End If
                        'TimeModified
                        If _transferTemp.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", CDate(_transferTemp.TimeModified))
                            sqlPar = sqlPar & ",TimeModified=@TimeModified"
                        End If
                        'EditSequence
                        If _transferTemp.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _transferTemp.EditSequence)
                            ' EditSequence is written as text, unconverted.
                            sqlPar = sqlPar & ",EditSequence=@EditSequence"
                        End If
                        'TxnNumber
                        If _transferTemp.TxnNumber <> "" Then
                            ' A non-numeric TxnNumber throws, and the record is logged and
                            ' skipped.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(_transferTemp.TxnNumber))
                            sqlPar = sqlPar & ",TxnNumber=@TxnNumber"
                        End If
                        'TxnDate
                        If _transferTemp.TxnDate <> "" Then
                            ' TxnDate is read by CDate with the current culture; unreadable text
                            ' skips the record.
                            .Parameters.AddWithValue("@TxnDate", CDate(_transferTemp.TxnDate))
                            sqlPar = sqlPar & ",TxnDate=@TxnDate"
                        End If
                        'TransferFromAccountRef_ListID
                        If _transferTemp.TransferFromAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TransferFromAccountRef_ListID", _transferTemp.TransferFromAccountRef_ListID)
                            sqlPar = sqlPar & ",TransferFromAccountRef_ListID=@TransferFromAccountRef_ListID"
                        End If
                        'TransferFromAccountRef_FullName
                        If _transferTemp.TransferFromAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TransferFromAccountRef_FullName", _transferTemp.TransferFromAccountRef_FullName)
                            sqlPar = sqlPar & ",TransferFromAccountRef_FullName=@TransferFromAccountRef_FullName"
                        End If
                        'FromAccountBalance
                        If _transferTemp.FromAccountBalance <> "" Then
                            .Parameters.AddWithValue("@FromAccountBalance", Convert.ToDecimal(_transferTemp.FromAccountBalance, Globalization.CultureInfo.InvariantCulture))
                            ' Invariant-culture parse. Example: "250.10" is stored as 250.10.
                            sqlPar = sqlPar & ",FromAccountBalance=@FromAccountBalance"
                        End If
                        'TransferToAccountRef_ListID
                        If _transferTemp.TransferToAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TransferToAccountRef_ListID", _transferTemp.TransferToAccountRef_ListID)
                            sqlPar = sqlPar & ",TransferToAccountRef_ListID=@TransferToAccountRef_ListID"
                        End If
                        'TransferToAccountRef_FullName
                        If _transferTemp.TransferToAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TransferToAccountRef_FullName", _transferTemp.TransferToAccountRef_FullName)
                            sqlPar = sqlPar & ",TransferToAccountRef_FullName=@TransferToAccountRef_FullName"
                        End If
                        'ToAccountBalance
                        If _transferTemp.ToAccountBalance <> "" Then
                            .Parameters.AddWithValue("@ToAccountBalance", Convert.ToDecimal(_transferTemp.ToAccountBalance, Globalization.CultureInfo.InvariantCulture))
                            sqlPar = sqlPar & ",ToAccountBalance=@ToAccountBalance"
                        End If
                        'ClassRef_ListID
                        If _transferTemp.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", _transferTemp.ClassRef_ListID)
                            sqlPar = sqlPar & ",ClassRef_ListID=@ClassRef_ListID"
                        End If
                        'ClassRef_FullName
                        If _transferTemp.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", _transferTemp.ClassRef_FullName)
                            sqlPar = sqlPar & ",ClassRef_FullName=@ClassRef_FullName"
                        End If
                        'Amount
                        If _transferTemp.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_transferTemp.Amount, Globalization.CultureInfo.InvariantCulture))
                            ' An empty Amount is left out, so the stored amount is kept on update.
                            sqlPar = sqlPar & ",Amount=@Amount"
                        End If
                        'Memo
                        If _transferTemp.Memo <> "" Then
                            ' Memo is written unquoted here, because square brackets are not
                            ' identifier quotes in MySQL.
                            .Parameters.AddWithValue("@Memo", _transferTemp.Memo)
                            sqlPar = sqlPar & ",Memo=@Memo"
                        End If
                        'new value field
                        .Parameters.AddWithValue("@LSData", "")
                        ' Always written, so every MySQL update blanks LSData and the SET list is
                        ' never empty.
                        sqlPar = sqlPar & ",LSData=@LSData"
                        ' Example: with only ClassRef_FullName set, "Set
                        ' ,ClassRef_FullName=@ClassRef_FullName,LSData=@LSData" becomes "Set
                        ' ClassRef_FullName=@ClassRef_FullName,LSData=@LSData".
                        sqlPar = sqlPar.Replace("UPDATE transfer Set ,", "UPDATE transfer Set ")
                        'UserData
                        If _transferTemp.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _transferTemp.UserData)
                            ' UserData is appended after LSData, and only when non-empty.
                            sqlPar = sqlPar & ",UserData=@UserData"
                        End If
                        ' Uses the same fallback as the lookup, so the same rows are targeted.
                        .Parameters.AddWithValue("@TxnID", If(_transferTemp.TxnID, ""))
                        sqlPar = sqlPar & " WHERE TxnID=@TxnID"
                        ' oConnMySQL must already be open; this writer does not open it.
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlPar
                    End With
                    ' Rows affected are not checked before gRowsUpdated is raised.
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsUpdated += 1
                Else
                    ' Reset per insert, so no column carries over from the previous record.
                    _set = ""
                    _values = ""
                    sqlPar = "INSERT INTO transfer ( "
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        'TxnID
                        If _transferTemp.TxnID <> "" Then
                            ' The column list and the VALUES list grow in step, with no leading
                            ' comma on TxnID.
                            .Parameters.AddWithValue("@TxnID", _transferTemp.TxnID)
                            ' A Nothing TxnID fails the test above, so the row is inserted without
                            ' a TxnID.
                            _set = _set & "TxnID"
                            _values = _values & "@TxnID"
                        End If
                        'TimeCreated
                        If _transferTemp.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", CDate(_transferTemp.TimeCreated))
                            _set = _set & ",TimeCreated"
                            _values = _values & ",@TimeCreated"
                        End If
                        'TimeModified
                        If _transferTemp.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", CDate(_transferTemp.TimeModified))
                            _set = _set & ",TimeModified"
                            _values = _values & ",@TimeModified"
                        End If
                        'EditSequence
                        If _transferTemp.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _transferTemp.EditSequence)
                            _set = _set & ",EditSequence"
                            _values = _values & ",@EditSequence"
                        End If
                        'TxnNumber
                        If _transferTemp.TxnNumber <> "" Then
                            ' "0042" parses to 42; non-numeric text throws and skips the record.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(_transferTemp.TxnNumber))
                            _set = _set & ",TxnNumber"
                            _values = _values & ",@TxnNumber"
                        End If
                        'TxnDate
                        If _transferTemp.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", CDate(_transferTemp.TxnDate))
                            _set = _set & ",TxnDate"
                            _values = _values & ",@TxnDate"
                        End If
                        'TransferFromAccountRef_ListID
                        If _transferTemp.TransferFromAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TransferFromAccountRef_ListID", _transferTemp.TransferFromAccountRef_ListID)
                            _set = _set & ",TransferFromAccountRef_ListID"
                            _values = _values & ",@TransferFromAccountRef_ListID"
                        End If
                        'TransferFromAccountRef_FullName
                        If _transferTemp.TransferFromAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TransferFromAccountRef_FullName", _transferTemp.TransferFromAccountRef_FullName)
                            _set = _set & ",TransferFromAccountRef_FullName"
                            _values = _values & ",@TransferFromAccountRef_FullName"
                        End If
                        'FromAccountBalance
                        If _transferTemp.FromAccountBalance <> "" Then
                            .Parameters.AddWithValue("@FromAccountBalance", Convert.ToDecimal(_transferTemp.FromAccountBalance, Globalization.CultureInfo.InvariantCulture))
                            _set = _set & ",FromAccountBalance"
                            _values = _values & ",@FromAccountBalance"
                        End If
                        'TransferToAccountRef_ListID
                        If _transferTemp.TransferToAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TransferToAccountRef_ListID", _transferTemp.TransferToAccountRef_ListID)
                            _set = _set & ",TransferToAccountRef_ListID"
                            _values = _values & ",@TransferToAccountRef_ListID"
                        End If
                        'TransferToAccountRef_FullName
                        If _transferTemp.TransferToAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TransferToAccountRef_FullName", _transferTemp.TransferToAccountRef_FullName)
                            _set = _set & ",TransferToAccountRef_FullName"
                            _values = _values & ",@TransferToAccountRef_FullName"
                        End If
                        'ToAccountBalance
                        If _transferTemp.ToAccountBalance <> "" Then
                            .Parameters.AddWithValue("@ToAccountBalance", Convert.ToDecimal(_transferTemp.ToAccountBalance, Globalization.CultureInfo.InvariantCulture))
                            _set = _set & ",ToAccountBalance"
                            _values = _values & ",@ToAccountBalance"
                        End If
                        'ClassRef_ListID
                        If _transferTemp.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", _transferTemp.ClassRef_ListID)
                            _set = _set & ",ClassRef_ListID"
                            _values = _values & ",@ClassRef_ListID"
                        End If
                        'ClassRef_FullName
                        If _transferTemp.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", _transferTemp.ClassRef_FullName)
                            _set = _set & ",ClassRef_FullName"
                            _values = _values & ",@ClassRef_FullName"
                        End If
                        'Amount
                        If _transferTemp.Amount <> "" Then
                            .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_transferTemp.Amount, Globalization.CultureInfo.InvariantCulture))
                            _set = _set & ",Amount"
                            _values = _values & ",@Amount"
                        End If
                        'Memo
                        If _transferTemp.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", _transferTemp.Memo)
                            ' Memo is unquoted in the column list too, and its placeholder @Memo
                            ' matches the parameter name.
                            _set = _set & ",Memo"
                            _values = _values & ",@Memo"
                        End If
                        'UserData
                        If _transferTemp.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _transferTemp.UserData)
                            _set = _set & ",UserData"
                            ' There is no LSData in the insert, so new rows leave it to the column
                            ' default.
                            _values = _values & ",@UserData"
                        End If
                        ' Example: with only TxnID and Memo set, the statement is "INSERT INTO
                        ' transfer ( TxnID,Memo ) VALUES ( @TxnID,@Memo )".
                        sqlPar = sqlPar & _set.TrimStart(","c) & " ) VALUES ( " & _values.TrimStart(","c) & " )"
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlPar
                    End With
                    commandMySQL.ExecuteNonQuery()
                    ' Disposed only after a successful insert; the catch handles the failing case.
                    commandMySQL.Dispose()
                    ' Counted only after the insert succeeds.
                    gRowsAdded += 1
                End If
            Catch f As Exception
                ' commandMySQL may hold the lookup command, disposed earlier, or the failed write
                ' command.
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                ' The log holds the statement with placeholders only; parameter values are not
                ' written to it.
                glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & _transferTemp.TxnID & ". " & sqlPar & " " & f.Message, gMyName, False)
                ' NewError gets the message only; the TxnID appears in the log line above.
                NewError(TableNameQB, "Populating MySQL server db", f.Message, "", Nothing)
            End Try

        Next
    End Sub
    ''' <summary>
    ''' Same upsert over Oracle.ManagedDataAccess. Placeholders use ":" and OracleParameter names
    ''' are given without it. COUNT(*) comes back as a Decimal, which the late-bound comparison
    ''' handles.
    ''' </summary>
    Private Sub OraclePopulate(_transferList As List(Of Transfer))
        ' Same locals as the other writers.
        Dim sql As String = ""
        Dim sqlPar As String = ""
        Dim _set As String = ""
        Dim _values As String = ""
        ' Declared as Object so the late-bound > comparison accepts the Decimal count from Oracle.
        Dim _count As Object = 0
        ' One lookup and one write per record, with no transaction around the batch.
        For Each _transferTemp As Transfer In _transferList

            ' A failure skips only the current record.
            Try
                ' Cancel returns before the current record; rows already written stay.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    ' Ends the writer; the populate caller sees gCancel and skips the end query.
                    Return
                End If

                ' Counted before the write, so failed records still advance progress.
                gRecordSent += 1
                ' Reset so a failing lookup logs an empty statement.
                sqlPar = ""
                RaiseEvent StatusEvent("Sending to database: Transfer")
                ' Raised before any database call for the record.
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' Lookup only when gSupportUserDataField is set, gAppendData is empty or a refresh is writing; otherwise
                ' _count is not refreshed.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    ' When this lookup is skipped for the whole batch, _count stays at 0 and every
                    ' record is inserted.
                    sql = "SELECT COUNT(*) FROM transfer WHERE TxnID = :TxnID"
                    ' OracleCommand binds by position unless BindByName is set, which it is not
                    ' here. The order of Parameters must therefore match the order of the
                    ' placeholders.
                    commandOracle = New OracleCommand(sql, oConnOracle)
                    ' Oracle treats an empty string as NULL, so an empty or Nothing TxnID compares
                    ' with NULL, matches no row, and sends the record to the insert path.
                    commandOracle.Parameters.Add(New OracleParameter("TxnID", If(_transferTemp.TxnID, "")))
                    ' COUNT(*) returns one row, so the result is 0 when no row matches.
                    _count = commandOracle.ExecuteScalar
                    commandOracle.Dispose()
                End If

                ' Any count above 0 means update; Option Strict Off lets the Decimal be compared
                ' with 0.
                If _count > 0 Then
                    ' Must stay identical to the text matched by the Replace below.
                    sqlPar = "UPDATE transfer Set "
                    commandOracle = New OracleCommand
                    With commandOracle
                        ' Parameters are added in exactly the order their placeholders appear,
                        ' ending with TxnID for the WHERE clause.
                        .Parameters.Clear()
                        'TimeCreated
                        If _transferTemp.TimeCreated <> "" Then
                            ' CDate converts first, so the parameter carries a Date rather than
                            ' the QuickBooks text.
                            .Parameters.Add(New OracleParameter("TimeCreated", CDate(_transferTemp.TimeCreated)))
                            ' The first SET item has no leading comma; later items add one.
                            sqlPar = sqlPar & "TimeCreated=:TimeCreated"
                        End If
                        'TimeModified
                        If _transferTemp.TimeModified <> "" Then
                            ' TimeModified is converted the same way; unreadable text skips the
                            ' record.
                            .Parameters.Add(New OracleParameter("TimeModified", CDate(_transferTemp.TimeModified)))
                            sqlPar = sqlPar & ",TimeModified=:TimeModified"
                        End If
                        'EditSequence
                        If _transferTemp.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", _transferTemp.EditSequence))
                            ' EditSequence is passed as text.
                            sqlPar = sqlPar & ",EditSequence=:EditSequence"
                        End If
                        'TxnNumber
                        If _transferTemp.TxnNumber <> "" Then
                            ' TxnNumber is passed as a string and Oracle converts it; the other
                            ' writers parse it to Integer first.
                            .Parameters.Add(New OracleParameter("TxnNumber", _transferTemp.TxnNumber))
                            sqlPar = sqlPar & ",TxnNumber=:TxnNumber"
                        End If
                        'TxnDate
                        If _transferTemp.TxnDate <> "" Then
                            .Parameters.Add(New OracleParameter("TxnDate", CDate(_transferTemp.TxnDate)))
                            ' TxnDate uses CDate with the current culture, like the time stamps.
                            sqlPar = sqlPar & ",TxnDate=:TxnDate"
                        End If
                        'TransferFromAccountRef_ListID
                        If _transferTemp.TransferFromAccountRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("TransferFromAccountRef_ListID", _transferTemp.TransferFromAccountRef_ListID))
                            sqlPar = sqlPar & ",TransferFromAccountRef_ListID=:TransferFromAccountRef_ListID"
                        End If
                        'TransferFromAccountRef_FullName
                        If _transferTemp.TransferFromAccountRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("TransferFromAccountRef_FullName", _transferTemp.TransferFromAccountRef_FullName))
                            sqlPar = sqlPar & ",TransferFromAccountRef_FullName=:TransferFromAccountRef_FullName"
                        End If
                        'FromAccountBalance
                        If _transferTemp.FromAccountBalance <> "" Then
                            .Parameters.Add(New OracleParameter("FromAccountBalance", Convert.ToDecimal(_transferTemp.FromAccountBalance, Globalization.CultureInfo.InvariantCulture)))
                            ' Invariant-culture decimal parse, as in the other writers.
                            sqlPar = sqlPar & ",FromAccountBalance=:FromAccountBalance"
                        End If
                        'TransferToAccountRef_ListID
                        If _transferTemp.TransferToAccountRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("TransferToAccountRef_ListID", _transferTemp.TransferToAccountRef_ListID))
                            sqlPar = sqlPar & ",TransferToAccountRef_ListID=:TransferToAccountRef_ListID"
                        End If
                        'TransferToAccountRef_FullName
                        If _transferTemp.TransferToAccountRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("TransferToAccountRef_FullName", _transferTemp.TransferToAccountRef_FullName))
                            sqlPar = sqlPar & ",TransferToAccountRef_FullName=:TransferToAccountRef_FullName"
                        End If
                        'ToAccountBalance
                        If _transferTemp.ToAccountBalance <> "" Then
                            .Parameters.Add(New OracleParameter("ToAccountBalance", Convert.ToDecimal(_transferTemp.ToAccountBalance, Globalization.CultureInfo.InvariantCulture)))
                            sqlPar = sqlPar & ",ToAccountBalance=:ToAccountBalance"
                        End If
                        'ClassRef_ListID
                        If _transferTemp.ClassRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_ListID", _transferTemp.ClassRef_ListID))
                            sqlPar = sqlPar & ",ClassRef_ListID=:ClassRef_ListID"
                        End If
                        'ClassRef_FullName
                        If _transferTemp.ClassRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_FullName", _transferTemp.ClassRef_FullName))
                            sqlPar = sqlPar & ",ClassRef_FullName=:ClassRef_FullName"
                        End If
                        'Amount
                        If _transferTemp.Amount <> "" Then
                            .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(_transferTemp.Amount, Globalization.CultureInfo.InvariantCulture)))
                            ' An empty Amount is left out, so the stored amount is kept on update.
                            sqlPar = sqlPar & ",Amount=:Amount"
                        End If
                        'Memo
                        If _transferTemp.Memo <> "" Then
                            .Parameters.Add(New OracleParameter("Memo", _transferTemp.Memo))
                            ' No quoting is applied to Memo for Oracle.
                            sqlPar = sqlPar & ",Memo=:Memo"
                        End If
                        'new value field
                        .Parameters.Add(New OracleParameter("LSData", ""))
                        ' Oracle stores an empty string as NULL, so every update sets LSData to
                        ' NULL here. The SET list still always has at least this item.
                        sqlPar = sqlPar & ",LSData=:LSData"
                        ' Example: with only TxnNumber set, "Set
                        ' ,TxnNumber=:TxnNumber,LSData=:LSData" becomes "Set
                        ' TxnNumber=:TxnNumber,LSData=:LSData".
                        sqlPar = sqlPar.Replace("UPDATE transfer Set ,", "UPDATE transfer Set ")
                        'UserData
                        If _transferTemp.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", _transferTemp.UserData))
                            ' UserData follows LSData in both the text and the parameter list,
                            ' keeping positional binding aligned.
                            sqlPar = sqlPar & ",UserData=:UserData"
                        End If
                        ' Added last, so its position matches the WHERE placeholder at the end
                        ' of the statement.
                        .Parameters.Add(New OracleParameter("TxnID", If(_transferTemp.TxnID, "")))
                        ' The WHERE uses the same value as the lookup. An empty TxnID would match
                        ' no row here, but such records already went down the insert path.
                        sqlPar = sqlPar & " WHERE TxnID=:TxnID"
                        ' oConnOracle must already be open; this writer never opens it.
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sqlPar
                    End With
                    ' Rows affected are not checked before gRowsUpdated is raised.
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsUpdated += 1
                Else
                    ' Reset per insert, so the column list starts empty.
                    _set = ""
                    _values = ""
                    sqlPar = "INSERT INTO transfer ( "
                    commandOracle = New OracleCommand
                    With commandOracle
                        .Parameters.Clear()
                        'TxnID
                        If _transferTemp.TxnID <> "" Then
                            ' TxnID has no leading comma. The column list and the VALUES list grow
                            ' in step with the Parameters order.
                            .Parameters.Add(New OracleParameter("TxnID", _transferTemp.TxnID))
                            ' A Nothing TxnID fails the test above, so the row is inserted without
                            ' a TxnID.
                            _set = _set & "TxnID"
                            _values = _values & ":TxnID"
                        End If
                        'TimeCreated
                        If _transferTemp.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", CDate(_transferTemp.TimeCreated)))
                            _set = _set & ",TimeCreated"
                            _values = _values & ",:TimeCreated"
                        End If
                        'TimeModified
                        If _transferTemp.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", CDate(_transferTemp.TimeModified)))
                            _set = _set & ",TimeModified"
                            _values = _values & ",:TimeModified"
                        End If
                        'EditSequence
                        If _transferTemp.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", _transferTemp.EditSequence))
                            _set = _set & ",EditSequence"
                            _values = _values & ",:EditSequence"
                        End If
                        'TxnNumber
                        If _transferTemp.TxnNumber <> "" Then
                            ' The original text is passed, so "0042" reaches Oracle as text and is
                            ' converted there.
                            .Parameters.Add(New OracleParameter("TxnNumber", _transferTemp.TxnNumber))
                            _set = _set & ",TxnNumber"
                            _values = _values & ",:TxnNumber"
                        End If
                        'TxnDate
                        If _transferTemp.TxnDate <> "" Then
                            .Parameters.Add(New OracleParameter("TxnDate", CDate(_transferTemp.TxnDate)))
                            _set = _set & ",TxnDate"
                            _values = _values & ",:TxnDate"
                        End If
                        'TransferFromAccountRef_ListID
                        If _transferTemp.TransferFromAccountRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("TransferFromAccountRef_ListID", _transferTemp.TransferFromAccountRef_ListID))
                            _set = _set & ",TransferFromAccountRef_ListID"
                            _values = _values & ",:TransferFromAccountRef_ListID"
                        End If
                        'TransferFromAccountRef_FullName
                        If _transferTemp.TransferFromAccountRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("TransferFromAccountRef_FullName", _transferTemp.TransferFromAccountRef_FullName))
                            _set = _set & ",TransferFromAccountRef_FullName"
                            _values = _values & ",:TransferFromAccountRef_FullName"
                        End If
                        'FromAccountBalance
                        If _transferTemp.FromAccountBalance <> "" Then
                            .Parameters.Add(New OracleParameter("FromAccountBalance", Convert.ToDecimal(_transferTemp.FromAccountBalance, Globalization.CultureInfo.InvariantCulture)))
                            _set = _set & ",FromAccountBalance"
                            _values = _values & ",:FromAccountBalance"
                        End If
                        'TransferToAccountRef_ListID
                        If _transferTemp.TransferToAccountRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("TransferToAccountRef_ListID", _transferTemp.TransferToAccountRef_ListID))
                            _set = _set & ",TransferToAccountRef_ListID"
                            _values = _values & ",:TransferToAccountRef_ListID"
                        End If
                        'TransferToAccountRef_FullName
                        If _transferTemp.TransferToAccountRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("TransferToAccountRef_FullName", _transferTemp.TransferToAccountRef_FullName))
                            _set = _set & ",TransferToAccountRef_FullName"
                            _values = _values & ",:TransferToAccountRef_FullName"
                        End If
                        'ToAccountBalance
                        If _transferTemp.ToAccountBalance <> "" Then
                            .Parameters.Add(New OracleParameter("ToAccountBalance", Convert.ToDecimal(_transferTemp.ToAccountBalance, Globalization.CultureInfo.InvariantCulture)))
                            _set = _set & ",ToAccountBalance"
                            _values = _values & ",:ToAccountBalance"
                        End If
                        'ClassRef_ListID
                        If _transferTemp.ClassRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_ListID", _transferTemp.ClassRef_ListID))
                            _set = _set & ",ClassRef_ListID"
                            _values = _values & ",:ClassRef_ListID"
                        End If
                        'ClassRef_FullName
                        If _transferTemp.ClassRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_FullName", _transferTemp.ClassRef_FullName))
                            _set = _set & ",ClassRef_FullName"
                            _values = _values & ",:ClassRef_FullName"
                        End If
                        'Amount
                        If _transferTemp.Amount <> "" Then
                            .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(_transferTemp.Amount, Globalization.CultureInfo.InvariantCulture)))
                            _set = _set & ",Amount"
                            _values = _values & ",:Amount"
                        End If
                        'Memo
                        If _transferTemp.Memo <> "" Then
                            .Parameters.Add(New OracleParameter("Memo", _transferTemp.Memo))
                            ' Memo is unquoted, with the :Memo placeholder, matching the update.
                            _set = _set & ",Memo"
                            _values = _values & ",:Memo"
                        End If
                        'UserData
                        If _transferTemp.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", _transferTemp.UserData))
                            _set = _set & ",UserData"
                            ' There is no LSData in the insert, so new rows leave it to the column
                            ' default.
                            _values = _values & ",:UserData"
                        End If
                        ' Example: with only TxnID and Amount set, the statement is "INSERT INTO
                        ' transfer ( TxnID,Amount ) VALUES ( :TxnID,:Amount )", and the parameters
                        ' were added in that same order.
                        sqlPar = sqlPar & _set.TrimStart(","c) & " ) VALUES ( " & _values.TrimStart(","c) & " )"
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sqlPar
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    ' Counted only after the insert succeeds.
                    gRowsAdded += 1
                End If
            Catch f As Exception
                ' commandOracle may hold the lookup command, disposed earlier, or the failed write
                ' command.
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
                ' The log holds the statement with placeholders, not the values, along with the
                ' TxnID.
                glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" & _transferTemp.TxnID & ". " & sqlPar & " " & f.Message, gMyName, False)
                ' NewError gets only the message, under the QuickBooks table name.
                NewError(TableNameQB, "Populating Oracle  db", f.Message, "", Nothing)
            End Try

        Next
    End Sub

End Class
