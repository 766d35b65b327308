''' <summary>
''' Copies QuickBooks non-wage payroll items into a relational table. Populate and RefreshFromQB
''' each send a query through shared global request helpers, parse gResponse into
''' payrollItemNonWageList with WalkPayrollItemNonWageQueryRs, and then call SendResponseToDatabase.
''' That method picks the Access, SQL Server/Azure, MySQL or Oracle writer from
''' gDatabaseSchema.DbType. Each writer updates a row whose ListID already exists and inserts one
''' otherwise, building parameterised SQL from the fields that hold text. State moves through
''' globals such as gResponse, gStatusCode, gCancel and the row counters, so the request, the
''' attribute read, the walk and the write must run in that order.
''' </summary>
Public Class PayrollItemNonWages

    'values should not be Updated
    Public Const TableNameQB As String = "PayrollItemNonWage"
    ' Set while RefreshFromQB writes rows, so the ListID lookup runs even in delete append mode.
    Private mRefreshing As Boolean = False
    ''' <summary>
    ''' Lower-case table name passed to the database helpers (AppendStartQuery, CreateTable,
    ''' DeleteRecordFromDB, DeleteListRecordFromDB). The SQL text in the four writers spells the
    ''' table name out literally instead of using this constant, so renaming the table means
    ''' changing both this constant and every query string, including the prefix matched by each
    ''' writer's Replace call.
    ''' </summary>
    Public Const TableNameDB As String = "payrollitemnonwage"
    ''' <summary>
    ''' Enum counterpart of TableNameQB. It is passed alongside TableNameQB to every request helper
    ''' here: the record-count request, the full query, the refresh query and the list-deleted
    ''' query.
    ''' </summary>
    Public Const EnumTableName As Enumerations.qbTableName = Enumerations.qbTableName.PayrollItemNonWage
    ''' <summary>
    ''' Per-table capability flags: inserts, updates and deletes are marked as not allowed, and the
    ''' table is marked for full population. Nothing in this class branches on them.
    ''' </summary>
    Public Const InsertAllows As Boolean = False
    Public Const UpdateAllows As Boolean = False
    Public Const DeleteAllows As Boolean = False
    Public Const FullPopulate As Boolean = True

    'Delegate Object
    Public Delegate Sub StatusEventEventHandler(ByVal _Status As String)
    ''' <summary>
    ''' Progress callback raised once per record by each writer, with the running gRecordSent and
    ''' the gtotalRecord fixed just before the write starts. For example, the third of forty items
    ''' arrives as (3, 40).
    ''' </summary>
    Public Delegate Sub RecordEventEventHandler(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    ''' <summary>
    ''' Raised with no argument when a gCancel check stops a run, either between stages of Populate
    ''' or RefreshFromQB or inside a writer loop. The public method still returns False, so callers
    ''' can rely on the return value alone.
    ''' </summary>
    Public Delegate Sub CancelEventEventHandler()

    'Status Event 
    Public Event StatusEvent As StatusEventEventHandler
    ''' <summary>
    ''' Handlers receive the same count pair on every record, so a handler that updates a progress
    ''' display runs once per row written.
    ''' </summary>
    Public Event RecordEvent As RecordEventEventHandler
    Public Event CancelEvent As CancelEventEventHandler

    ''' <summary>
    ''' Records parsed from the latest response. Populate and RefreshFromQB replace this field with
    ''' a new empty list at their start, WalkPayrollItemNonWageRet appends to it, and the writers
    ''' iterate over it. It therefore holds the records of one run only.
    ''' </summary>
    Public payrollItemNonWageList As List(Of PayrollItemNonWage)

    ''' <summary>
    ''' Creating the list here means the field is never Nothing, even if a writer were reached
    ''' before the first Populate or RefreshFromQB call.
    ''' </summary>
    Public Sub New()
        payrollItemNonWageList = New List(Of PayrollItemNonWage)
    End Sub

    ''' <summary>
    ''' Full load. Returns True only after the response was parsed and handed to the writer without
    ''' being cancelled. A zero record count, an empty response, a non-zero status code, a cancel or
    ''' any exception all return False, with the reason written to the log or signalled through
    ''' CancelEvent.
    ''' </summary>
    Public Function Populate() As Boolean
        Try
            gLog.LogEntry(gInfo, "Populating " & TableNameQB & " Table.", gMyName, False)

            RaiseEvent StatusEvent("Populating " & TableNameQB & " Table.")
            ' Resets the shared per-record counter so RecordEvent numbering for this table starts
            ' again at 1.
            gRecordSent = 0

            ' Discards records from any earlier call so that one run's rows are not written a
            ' second time.
            payrollItemNonWageList = New List(Of PayrollItemNonWage)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            ' Cancel is checked between each stage, so a stop request takes effect before the next
            ' round trip to QuickBooks rather than after it.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' gRetCount is read right after this call. A value of "0" skips the query and the
            ' write entirely.
            GetRecordCountFullPopulateTables(TableNameQB, EnumTableName)

            ' Zero records: nothing is queried or written. Control drops to the status-message
            ' check after the outer If, which logs a warning or an error and returns False.
            If gRetCount = "0" Then
            Else
                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Sends the full query. The reply text is read back from gResponse below.
                SendRequestToQB(TableNameQB, EnumTableName)
                RaiseEvent StatusEvent("QuickBooks Queried")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' An empty response leaves no XML to parse. gStatusMessage is logged as the
                ' reason, nothing is written, and CancelEvent is not raised.
                If gResponse = "" Then
                    gLog.LogEntry(gError, TableNameQB & ": " & gStatusMessage, gMyName, False)
                    Return False
                End If

                ' gStatusCode is examined right after this call. Only "0" leads to parsing and
                ' writing; any other value falls through to the message check at the end of the
                ' method.
                GetAttributes(TableNameQB)

                If gStatusCode = "0" Then
                    ' Runs only on a successful status, before the response is parsed.
                    TracePopulateSave(TableNameQB, "")

                    ' Fills payrollItemNonWageList from gResponse. Parse failures are logged
                    ' inside the walker rather than thrown, so the run goes on with whatever
                    ' records were collected, possibly none.
                    WalkPayrollItemNonWageQueryRs()

                    RaiseEvent StatusEvent("Sending records to database")
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    ' gtotalRecord is the denominator passed to RecordEvent. It is set once here,
                    ' before any row is sent.
                    gtotalRecord = payrollItemNonWageList.Count
                    gRecordSent = 0
                    ' The connection is opened before the table is cleared or recreated.
                    If Not OpenDatabaseConnection() Then
                        gLog.LogEntry(gError, "Error Populating " & TableNameQB & " Table. NO database connection.", gMyName, False)
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' Marks the start of the write for this table. AppendEndQuery closes it below,
                    ' but only when the write was not cancelled.
                    AppendStartQuery(TableNameDB)
                    ' With gAppendData "del", the old data is discarded first. The table is
                    ' recreated when gCreateTablesFromScratch is set; otherwise its rows are
                    ' deleted. Any other gAppendData value keeps the existing rows, and the writer
                    ' then updates or inserts each record against them.
                    If gAppendData = "del" And gCreateTablesFromScratch Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And Not gCreateTablesFromScratch Then
                        DeleteRecordFromDB(TableNameDB, True)
                    End If
                    ' Writes every record. Exceptions are caught inside, so the lines after it
                    ' still run even when the write fails part-way.
                    SendResponseToDatabase()
                    ' A cancel seen during the write returns False before AppendEndQuery runs, so
                    ' the end step is skipped. The writer loop that noticed the cancel has already
                    ' raised CancelEvent.
                    If gCancel Then
                        Return False
                    End If
                    AppendEndQuery(TableNameDB)
                    ' True means the records were handed to the writer; failures on individual
                    ' rows are logged per record and do not change this result.
                    Return True
                End If
            End If
            ' Reached after a zero record count or a non-zero status code. This exact QuickBooks
            ' message is treated as an empty or unsupported table and logged as a warning; any
            ' other message is logged as an error. Both paths return False.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                gLog.LogEntry(gWarning, TableNameQB & " is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return False
            Else
                gLog.LogEntry(gError, "Error Populating " & TableNameQB & "  Table. " & gStatusMessage, gMyName, False)
                Return False
            End If
        Catch ex As Exception
            ' Unexpected exceptions are logged with their message and recorded through NewError.
            ' The caller sees only False.
            gLog.LogEntry(gError, "Error Populating " & TableNameQB & "  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Populating ", ex.Message, "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Incremental update. It removes rows deleted in QuickBooks, then fetches changed items
    ''' through the refresh request and upserts them. Unlike Populate, it sends no record-count
    ''' request, does not open the database connection, does not clear the table and does not call
    ''' the append start and end helpers. It therefore relies on the connection objects used by the
    ''' writers already being ready.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try
            gLog.LogEntry(gInfo, "Refreshing " & TableNameQB & " Table.", gMyName, False)

            RaiseEvent StatusEvent("Refreshing " & TableNameQB & " Table.")
            gRecordSent = 0

            ' A fresh list is needed here as well, because the same walker and writers as in
            ' Populate are reused on it.
            payrollItemNonWageList = New List(Of PayrollItemNonWage)

            ' Only a status message is shown at this point. The refresh path sends no count
            ' request, despite the wording.
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            'Do the Listdeleted and process it before running the refresh querys
            HandlesDeletedListFromQB()

            ' Deletions have already been applied at this point, and their outcome is not checked
            ' here. The status checks below follow GetAttributes for this refresh request only.
            SendRequestToQB_RefreshOperation(TableNameQB, EnumTableName)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' An empty response ends the refresh with False. The deletions made just before are
            ' not undone.
            If gResponse = "" Then
                gLog.LogEntry(gError, TableNameQB & ": " & gStatusMessage, gMyName, False)
                Return False
            End If

            GetAttributes(TableNameQB)

            ' The success path mirrors Populate's, except that records are written into the
            ' existing table without clearing it.
            If gStatusCode = "0" Then
                TraceRefreshSave(TableNameQB)
                ' Parses the refresh response into the list that was reset at the top of this
                ' method.
                WalkPayrollItemNonWageQueryRs()
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
                ' The total covers only the changed items returned by the refresh query, not the
                ' whole table.
                gtotalRecord = payrollItemNonWageList.Count
                gRecordSent = 0
                ' Forces each writer's ListID lookup, so records already in the table are updated
                ' rather than inserted again, even when gAppendData is "del".
                ' SendResponseToDatabase catches its own exceptions, so the reset two lines below
                ' is always reached.
                mRefreshing = True
                SendResponseToDatabase()
                mRefreshing = False
                ' As in Populate, a cancel seen by the writer returns False; CancelEvent was
                ' raised inside the loop.
                If gCancel Then
                    Return False
                End If

                Return True
            ElseIf gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                gLog.LogEntry(gInfo, TableNameQB & " table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
                Return False
            ElseIf gStatusMessage = TableNameQB & " table. A query request did not find a matching object in QuickBooks" Then
                gLog.LogEntry(gInfo, gStatusMessage, gMyName, False)
                Return False
            Else
                ' Any other status message is treated as a failed refresh and logged as an error.
                gLog.LogEntry(gError, "Error Refreshing " & TableNameQB & " table. " & gStatusMessage, gMyName, False)
                Return False
            End If
        Catch ex As Exception
            gLog.LogEntry(gError, "Error Refreshing " & TableNameQB & " table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Error Refreshing ", ex.Message, "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Asks QuickBooks for items of this type that were deleted, parses them into
    ''' gListDeletedRetList, and removes each matching ListID from the database table. A log line is
    ''' written only for IDs that were actually found. Failures are logged and swallowed, so
    ''' RefreshFromQB goes on to the refresh query either way.
    ''' </summary>
    Private Sub HandlesDeletedListFromQB()
        Try
            SendRequestToQB_ListDeletedQuery(TableNameQB, EnumTableName)
            ' The list-deleted reply has its own attribute reader. gStatusCode is checked right
            ' after it.
            GetAttributesListDeleted()

            ' Rows are deleted only when the list-deleted request returns status "0". Any other
            ' status skips deletion without logging anything here.
            If gStatusCode = "0" Then
                WalkListDeletedRetQueryRs()

                ' found is declared once and passed as the third argument of each
                ' DeleteListRecordFromDB call. It is read after every call, and the entry is
                ' logged only when it is True at that point.
                Dim found As Boolean = False
                ' One delete is attempted per ListID in the deleted list, whether or not that ID
                ' was ever written to this table.
                For Each lrc As ListDeletedRet In gListDeletedRetList
                    DeleteListRecordFromDB(TableNameDB, lrc.ListID, found)
                    If found Then
                        ' The logged text comes from PrintData on the deleted-list entry and is
                        ' tagged with the source "ListDeleted" instead of gMyName.
                        gLog.LogEntry(gInfo, CStr(lrc.PrintData()), "ListDeleted", False)
                    End If
                Next
            End If
        Catch ex As Exception
            ' Errors here do not stop the refresh. They are logged and passed to NewError, and
            ' control returns to RefreshFromQB.
            gLog.LogEntry(gError, "Error HandlesDeletedListFromQB " & TableNameQB & " table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Dispatches on gDatabaseSchema.DbType; a type not listed here sends nothing. Exceptions are
    ''' logged here and passed to NewError.
    ''' </summary>
    Private Sub SendResponseToDatabase()


        ' Each writer iterates over payrollItemNonWageList itself and catches errors per record,
        ' so this handler only sees failures that happen outside those per-record blocks.
        Try
            Select Case gDatabaseSchema.DbType
                Case Enumerations.DatabaseType.Access
                    AccessPopulate()
                Case Enumerations.DatabaseType.SQLServer
                    SQLServerPopulate()
                ' Azure is also written through SqlClient by SQLServerPopulate.
                Case Enumerations.DatabaseType.Azure
                    SQLServerPopulate()
                Case Enumerations.DatabaseType.MySQL
                    MySQLServerPopulate()
                Case Enumerations.DatabaseType.Oracle
                    OraclePopulate()
            End Select
        Catch ex As Exception
            gLog.LogEntry(gError, "Error Sending " & TableNameQB & " Response to database. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "SendResponseToDatabase", ex.Message, "", Nothing)
        End Try
    End Sub


    ' Function to handled pushing data to Access database
    Private Sub AccessPopulate()

        ' Per-record upsert for Access through OleDb on oConnAccess. Each record runs in its own
        ' Try, so a bad date, a failed conversion or a rejected statement logs that ListID
        ' together with the query text and moves on to the next record.
        Dim str As String = ""
        Dim strQuery As String = ""
        Dim strColumns As String = ""
        Dim strValues As String = ""
        ' Declared before the loop and starting at 0. When the ListID lookup below is skipped, it
        ' keeps that value and every record goes to the INSERT branch. When the lookup runs, it is
        ' overwritten for every record.
        Dim obj_cnt As Object = 0
        For Each qbRecord As PayrollItemNonWage In payrollItemNonWageList
            Try
                ' Cancel is checked before each record. Exit Sub leaves the loop at once, so rows
                ' already sent stay written and the rest are skipped.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' Counts attempts, not successes. It rises before the statements run, while
                ' gRowsUpdated and gRowsAdded rise only after a successful ExecuteNonQuery.
                gRecordSent = gRecordSent + 1
                strQuery = ""
                RaiseEvent StatusEvent("Sending to database: PayrollItemNonWage")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The existence lookup runs only when user data is supported, gAppendData is empty
                ' or RefreshFromQB is writing. In Populate with "del", the table was emptied or
                ' recreated just before this loop, so rows go straight to the insert unless user
                ' data is supported.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    ' COUNT(*) gives the number of rows with this ListID. Any value above zero
                    ' selects the update branch.
                    str = "SELECT COUNT(*) FROM payrollitemnonwage WHERE ListID = @ListID"
                    commandAccess = New OleDb.OleDbCommand(str, oConnAccess)
                    ' A ListID that is Nothing is looked up as an empty string through the If()
                    ' coalesce.
                    commandAccess.Parameters.AddWithValue("@ListID", If(qbRecord.ListID, ""))
                    ' ExecuteScalar returns the count as an Object. The comparison below converts
                    ' that Object to a number at run time.
                    obj_cnt = commandAccess.ExecuteScalar()
                    commandAccess.Dispose()
                End If

                If obj_cnt > 0 Then ' Record exists, hence updating the record
                    ' The SET clause is built only from fields that hold text, and every fragment
                    ' after TimeCreated starts with a comma. Empty text means the stored value is
                    ' kept, so an update never clears a column to empty.
                    strQuery = "UPDATE payrollitemnonwage Set "

                    commandAccess = New OleDb.OleDbCommand()
                    With commandAccess
                        ' OleDb binds parameters by position, not by name. Each AddWithValue must
                        ' therefore be made in the same order as its placeholder is appended to
                        ' strQuery, and @ListID is added last to match the WHERE clause.
                        .Parameters.Clear()

                        If qbRecord.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses the QuickBooks timestamp text. Text it
                            ' cannot parse throws and sends this record to the Catch.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(qbRecord.TimeCreated))
                            strQuery = strQuery & "TimeCreated=@TimeCreated"
                        End If
                        If qbRecord.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(qbRecord.TimeModified))
                            strQuery = strQuery & ",TimeModified=@TimeModified"
                        End If
                        If qbRecord.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", qbRecord.EditSequence)
                            strQuery = strQuery & ",EditSequence=@EditSequence"
                        End If
                        If qbRecord.Name <> "" Then
                            .Parameters.AddWithValue("@Name", qbRecord.Name)
                            strQuery = strQuery & ",Name=@Name"
                        End If
                        If qbRecord.IsActive <> "" Then
                            ' Convert.ToBoolean accepts "true" or "false" in any letter case. Any
                            ' other text throws into the Catch.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(qbRecord.IsActive))
                            strQuery = strQuery & ",IsActive=@IsActive"
                        End If
                        If qbRecord.NonWageType <> "" Then
                            .Parameters.AddWithValue("@NonWageType", qbRecord.NonWageType)
                            strQuery = strQuery & ",NonWageType=@NonWageType"
                        End If
                        If qbRecord.ExpenseAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ExpenseAccountRef_ListID", qbRecord.ExpenseAccountRef_ListID)
                            strQuery = strQuery & ",ExpenseAccountRef_ListID=@ExpenseAccountRef_ListID"
                        End If
                        If qbRecord.ExpenseAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ExpenseAccountRef_FullName", qbRecord.ExpenseAccountRef_FullName)
                            strQuery = strQuery & ",ExpenseAccountRef_FullName=@ExpenseAccountRef_FullName"
                        End If
                        If qbRecord.LiabilityAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@LiabilityAccountRef_ListID", qbRecord.LiabilityAccountRef_ListID)
                            strQuery = strQuery & ",LiabilityAccountRef_ListID=@LiabilityAccountRef_ListID"
                        End If
                        If qbRecord.LiabilityAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@LiabilityAccountRef_FullName", qbRecord.LiabilityAccountRef_FullName)
                            strQuery = strQuery & ",LiabilityAccountRef_FullName=@LiabilityAccountRef_FullName"
                        End If


                        ' LSData is always set to an empty string on update. This also guarantees
                        ' the SET clause holds at least one assignment when every optional field
                        ' is empty.
                        .Parameters.AddWithValue("@LSData", "")
                        strQuery = strQuery & ",LSData=@LSData"

                        If qbRecord.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", qbRecord.UserData)
                            strQuery = strQuery & ",UserData=@UserData"
                        End If

                        ' The coalesced ListID keeps the WHERE value non-null even for a record
                        ' parsed without a ListID element.
                        .Parameters.AddWithValue("@ListID", If(qbRecord.ListID, ""))
                        strQuery = strQuery & " WHERE ListID=@ListID"
                        ' Removes the leading comma left behind when TimeCreated is empty.
                        ' Example: with only Name set, the text "UPDATE payrollitemnonwage Set
                        ' ,Name=@Name,LSData=@LSData WHERE ListID=@ListID" becomes "UPDATE
                        ' payrollitemnonwage Set Name=@Name,...".
                        strQuery = strQuery.Replace("UPDATE payrollitemnonwage Set ,", "UPDATE payrollitemnonwage Set ")
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = strQuery
                    End With
                    ' An UPDATE whose WHERE matches several rows with the same ListID rewrites all
                    ' of them, and the count still rises by one.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    GlobalVariable.gRowsUpdated = GlobalVariable.gRowsUpdated + 1
                Else ' Does not exist hence inserting them into Database

                    strColumns = ""
                    strValues = ""
                    ' Insert path: taken when the lookup found no row, or when the lookup was
                    ' skipped in Populate's "del" mode.
                    strQuery = "INSERT INTO payrollitemnonwage ( "

                    commandAccess = New OleDb.OleDbCommand()
                    With commandAccess
                        .Parameters.Clear()
                        ' ListID opens the column and value lists without a comma, so that the
                        ' later fields can prefix theirs. The INSERT names only fields that hold
                        ' text, and omitted columns take the table's defaults.
                        If qbRecord.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", qbRecord.ListID)
                            strColumns = strColumns & "ListID"
                            strValues = strValues & "@ListID"
                        End If
                        If qbRecord.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(qbRecord.TimeCreated))
                            strColumns = strColumns & ",TimeCreated"
                            strValues = strValues & ",@TimeCreated"
                        End If
                        If qbRecord.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(qbRecord.TimeModified))
                            strColumns = strColumns & ",TimeModified"
                            strValues = strValues & ",@TimeModified"
                        End If
                        If qbRecord.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", qbRecord.EditSequence)
                            strColumns = strColumns & ",EditSequence"
                            strValues = strValues & ",@EditSequence"
                        End If
                        If qbRecord.Name <> "" Then
                            .Parameters.AddWithValue("@Name", qbRecord.Name)
                            strColumns = strColumns & ",Name"
                            strValues = strValues & ",@Name"
                        End If
                        If qbRecord.IsActive <> "" Then
                            ' Same conversion as in the update branch. The column and value lists
                            ' grow in step so their entries pair up by position.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(qbRecord.IsActive))
                            strColumns = strColumns & ",IsActive"
                            strValues = strValues & ",@IsActive"
                        End If
                        If qbRecord.NonWageType <> "" Then
                            .Parameters.AddWithValue("@NonWageType", qbRecord.NonWageType)
                            strColumns = strColumns & ",NonWageType"
                            strValues = strValues & ",@NonWageType"
                        End If
                        If qbRecord.ExpenseAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ExpenseAccountRef_ListID", qbRecord.ExpenseAccountRef_ListID)
                            strColumns = strColumns & ",ExpenseAccountRef_ListID"
                            strValues = strValues & ",@ExpenseAccountRef_ListID"
                        End If
                        If qbRecord.ExpenseAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ExpenseAccountRef_FullName", qbRecord.ExpenseAccountRef_FullName)
                            strColumns = strColumns & ",ExpenseAccountRef_FullName"
                            strValues = strValues & ",@ExpenseAccountRef_FullName"
                        End If
                        If qbRecord.LiabilityAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@LiabilityAccountRef_ListID", qbRecord.LiabilityAccountRef_ListID)
                            strColumns = strColumns & ",LiabilityAccountRef_ListID"
                            strValues = strValues & ",@LiabilityAccountRef_ListID"
                        End If
                        If qbRecord.LiabilityAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@LiabilityAccountRef_FullName", qbRecord.LiabilityAccountRef_FullName)
                            strColumns = strColumns & ",LiabilityAccountRef_FullName"
                            strValues = strValues & ",@LiabilityAccountRef_FullName"
                        End If


                        If qbRecord.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", qbRecord.UserData)
                            strColumns = strColumns & ",UserData"
                            strValues = strValues & ",@UserData"
                        End If

                        ' Example: with only ListID and Name, the statement is "INSERT INTO
                        ' payrollitemnonwage ( ListID,Name ) VALUES ( @ListID,@Name )". LSData is
                        ' not part of the insert, unlike the update.
                        strQuery = strQuery & strColumns & " ) VALUES ( " & strValues & " )"
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = strQuery
                    End With

                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    GlobalVariable.gRowsAdded = GlobalVariable.gRowsAdded + 1
                End If
            Catch ex As Exception
                ' The shared command variable is disposed before logging. The log includes the
                ' ListID and whatever SQL text strQuery held at the failure; strQuery is reset at
                ' the top of every record.
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                gLog.LogEntry(gError, "Error Populating Access db. ListID:" & qbRecord.ListID & ". " & strQuery & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Access", ex.Message, "", Nothing)
            End Try
        Next
    End Sub


    ''' <summary>
    ''' Same upsert as AccessPopulate, run through SqlClient on oConnSQL, and used for both SQL
    ''' Server and Azure. SqlClient binds @ parameters by name, so their order is not significant
    ''' here, but the fragments keep the same shape so that the comma Replace below still matches.
    ''' </summary>
    Private Sub SQLServerPopulate()

        Dim str As String = ""
        Dim strQuery As String = ""
        Dim strColumns As String = ""
        Dim strValues As String = ""
        Dim obj_cnt As Object = 0

        For Each qbRecord As PayrollItemNonWage In payrollItemNonWageList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                gRecordSent = gRecordSent + 1
                strQuery = ""
                RaiseEvent StatusEvent("Sending to database: PayrollItemNonWage")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The lookup is skipped only when user data is unsupported, gAppendData is
                ' non-empty and this is not a refresh. That is the Populate case in which the
                ' table was just emptied or recreated.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    str = "SELECT COUNT(*) FROM payrollitemnonwage WHERE ListID = @ListID"
                    commandSQL = New SqlClient.SqlCommand(str, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@ListID", If(qbRecord.ListID, ""))
                    obj_cnt = commandSQL.ExecuteScalar()
                    commandSQL.Dispose()
                End If

                ' obj_cnt holds this record's count when the lookup ran, or the 0 it started with
                ' when it did not.
                If obj_cnt > 0 Then ' Record exists, hence updating the record
                    strQuery = "UPDATE payrollitemnonwage Set "

                    commandSQL = New SqlClient.SqlCommand()
                    With commandSQL
                        .Parameters.Clear()

                        If qbRecord.TimeCreated <> "" Then
                            ' Times are passed as DateTime values, so the provider types them for
                            ' the column instead of sending raw text.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(qbRecord.TimeCreated))
                            strQuery = strQuery & "TimeCreated=@TimeCreated"
                        End If
                        If qbRecord.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(qbRecord.TimeModified))
                            strQuery = strQuery & ",TimeModified=@TimeModified"
                        End If
                        If qbRecord.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", qbRecord.EditSequence)
                            strQuery = strQuery & ",EditSequence=@EditSequence"
                        End If
                        If qbRecord.Name <> "" Then
                            .Parameters.AddWithValue("@Name", qbRecord.Name)
                            strQuery = strQuery & ",Name=@Name"
                        End If
                        If qbRecord.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(qbRecord.IsActive))
                            strQuery = strQuery & ",IsActive=@IsActive"
                        End If
                        If qbRecord.NonWageType <> "" Then
                            .Parameters.AddWithValue("@NonWageType", qbRecord.NonWageType)
                            strQuery = strQuery & ",NonWageType=@NonWageType"
                        End If
                        If qbRecord.ExpenseAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ExpenseAccountRef_ListID", qbRecord.ExpenseAccountRef_ListID)
                            strQuery = strQuery & ",ExpenseAccountRef_ListID=@ExpenseAccountRef_ListID"
                        End If
                        If qbRecord.ExpenseAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ExpenseAccountRef_FullName", qbRecord.ExpenseAccountRef_FullName)
                            strQuery = strQuery & ",ExpenseAccountRef_FullName=@ExpenseAccountRef_FullName"
                        End If
                        If qbRecord.LiabilityAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@LiabilityAccountRef_ListID", qbRecord.LiabilityAccountRef_ListID)
                            strQuery = strQuery & ",LiabilityAccountRef_ListID=@LiabilityAccountRef_ListID"
                        End If
                        If qbRecord.LiabilityAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@LiabilityAccountRef_FullName", qbRecord.LiabilityAccountRef_FullName)
                            strQuery = strQuery & ",LiabilityAccountRef_FullName=@LiabilityAccountRef_FullName"
                        End If


                        .Parameters.AddWithValue("@LSData", "")
                        strQuery = strQuery & ",LSData=@LSData"

                        If qbRecord.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", qbRecord.UserData)
                            strQuery = strQuery & ",UserData=@UserData"
                        End If

                        ' WHERE is the only place ListID appears in an update, so the key itself
                        ' is never rewritten.
                        .Parameters.AddWithValue("@ListID", If(qbRecord.ListID, ""))
                        strQuery = strQuery & " WHERE ListID=@ListID"
                        ' Replace matches the exact prefix text. Any change to the table name or
                        ' to the spelling and letter case of "Set" in the UPDATE literal must be
                        ' repeated here.
                        strQuery = strQuery.Replace("UPDATE payrollitemnonwage Set ,", "UPDATE payrollitemnonwage Set ")
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = strQuery
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    GlobalVariable.gRowsUpdated = GlobalVariable.gRowsUpdated + 1
                Else ' Does not exist hence inserting them into Database

                    strColumns = ""
                    strValues = ""
                    strQuery = "INSERT INTO payrollitemnonwage ( "

                    commandSQL = New SqlClient.SqlCommand()
                    With commandSQL
                        .Parameters.Clear()
                        If qbRecord.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", qbRecord.ListID)
                            strColumns = strColumns & "ListID"
                            strValues = strValues & "@ListID"
                        End If
                        If qbRecord.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(qbRecord.TimeCreated))
                            strColumns = strColumns & ",TimeCreated"
                            strValues = strValues & ",@TimeCreated"
                        End If
                        If qbRecord.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(qbRecord.TimeModified))
                            strColumns = strColumns & ",TimeModified"
                            strValues = strValues & ",@TimeModified"
                        End If
                        If qbRecord.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", qbRecord.EditSequence)
                            strColumns = strColumns & ",EditSequence"
                            strValues = strValues & ",@EditSequence"
                        End If
                        If qbRecord.Name <> "" Then
                            .Parameters.AddWithValue("@Name", qbRecord.Name)
                            strColumns = strColumns & ",Name"
                            strValues = strValues & ",@Name"
                        End If
                        If qbRecord.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(qbRecord.IsActive))
                            strColumns = strColumns & ",IsActive"
                            strValues = strValues & ",@IsActive"
                        End If
                        If qbRecord.NonWageType <> "" Then
                            .Parameters.AddWithValue("@NonWageType", qbRecord.NonWageType)
                            strColumns = strColumns & ",NonWageType"
                            strValues = strValues & ",@NonWageType"
                        End If
                        If qbRecord.ExpenseAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ExpenseAccountRef_ListID", qbRecord.ExpenseAccountRef_ListID)
                            strColumns = strColumns & ",ExpenseAccountRef_ListID"
                            strValues = strValues & ",@ExpenseAccountRef_ListID"
                        End If
                        If qbRecord.ExpenseAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ExpenseAccountRef_FullName", qbRecord.ExpenseAccountRef_FullName)
                            strColumns = strColumns & ",ExpenseAccountRef_FullName"
                            strValues = strValues & ",@ExpenseAccountRef_FullName"
                        End If
                        If qbRecord.LiabilityAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@LiabilityAccountRef_ListID", qbRecord.LiabilityAccountRef_ListID)
                            strColumns = strColumns & ",LiabilityAccountRef_ListID"
                            strValues = strValues & ",@LiabilityAccountRef_ListID"
                        End If
                        If qbRecord.LiabilityAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@LiabilityAccountRef_FullName", qbRecord.LiabilityAccountRef_FullName)
                            strColumns = strColumns & ",LiabilityAccountRef_FullName"
                            strValues = strValues & ",@LiabilityAccountRef_FullName"
                        End If


                        If qbRecord.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", qbRecord.UserData)
                            strColumns = strColumns & ",UserData"
                            strValues = strValues & ",@UserData"
                        End If

                        ' The column list and value list are joined only here. A field that adds a
                        ' column without its value, or the reverse, would misalign the whole
                        ' statement.
                        strQuery = strQuery & strColumns & " ) VALUES ( " & strValues & " )"
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = strQuery
                    End With

                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    GlobalVariable.gRowsAdded = GlobalVariable.gRowsAdded + 1
                End If
            Catch ex As Exception
                ' The error is logged with the SQL Server label and passed to NewError, and the
                ' loop then continues with the next record.
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                gLog.LogEntry(gError, "Error Populating Sql server db. ListID:" & qbRecord.ListID & ". " & strQuery & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' MySQL variant of the upsert, using MySqlClient commands on oConnMySQL with @-named
    ''' parameters. Branching, the cancel check and the counters match the other writers.
    ''' </summary>
    Private Sub MySQLServerPopulate()

        Dim str As String = ""
        Dim strQuery As String = ""
        Dim strColumns As String = ""
        Dim strValues As String = ""
        Dim obj_cnt As Object = 0

        For Each qbRecord As PayrollItemNonWage In payrollItemNonWageList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                gRecordSent = gRecordSent + 1
                strQuery = ""
                RaiseEvent StatusEvent("Sending to database: PayrollItemNonWage")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' Identical lookup rule to the other writers, so the choice between update and
                ' insert is the same on every database type.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    str = "SELECT COUNT(*) FROM payrollitemnonwage WHERE ListID = @ListID"
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(str, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@ListID", If(qbRecord.ListID, ""))
                    ' The scalar is the row count for this ListID. It is disposed at once because
                    ' the same shared command variable is reused for the write.
                    obj_cnt = commandMySQL.ExecuteScalar()
                    commandMySQL.Dispose()
                End If

                If obj_cnt > 0 Then ' Record exists, hence updating the record
                    strQuery = "UPDATE payrollitemnonwage Set "

                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand()
                    With commandMySQL
                        .Parameters.Clear()

                        If qbRecord.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(qbRecord.TimeCreated))
                            strQuery = strQuery & "TimeCreated=@TimeCreated"
                        End If
                        If qbRecord.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(qbRecord.TimeModified))
                            strQuery = strQuery & ",TimeModified=@TimeModified"
                        End If
                        If qbRecord.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", qbRecord.EditSequence)
                            strQuery = strQuery & ",EditSequence=@EditSequence"
                        End If
                        If qbRecord.Name <> "" Then
                            .Parameters.AddWithValue("@Name", qbRecord.Name)
                            strQuery = strQuery & ",Name=@Name"
                        End If
                        If qbRecord.IsActive <> "" Then
                            ' Boolean conversion happens here as it does for Access and SQL
                            ' Server; the Oracle writer is the one that passes IsActive as text.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(qbRecord.IsActive))
                            strQuery = strQuery & ",IsActive=@IsActive"
                        End If
                        If qbRecord.NonWageType <> "" Then
                            .Parameters.AddWithValue("@NonWageType", qbRecord.NonWageType)
                            strQuery = strQuery & ",NonWageType=@NonWageType"
                        End If
                        If qbRecord.ExpenseAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ExpenseAccountRef_ListID", qbRecord.ExpenseAccountRef_ListID)
                            strQuery = strQuery & ",ExpenseAccountRef_ListID=@ExpenseAccountRef_ListID"
                        End If
                        If qbRecord.ExpenseAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ExpenseAccountRef_FullName", qbRecord.ExpenseAccountRef_FullName)
                            strQuery = strQuery & ",ExpenseAccountRef_FullName=@ExpenseAccountRef_FullName"
                        End If
                        If qbRecord.LiabilityAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@LiabilityAccountRef_ListID", qbRecord.LiabilityAccountRef_ListID)
                            strQuery = strQuery & ",LiabilityAccountRef_ListID=@LiabilityAccountRef_ListID"
                        End If
                        If qbRecord.LiabilityAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@LiabilityAccountRef_FullName", qbRecord.LiabilityAccountRef_FullName)
                            strQuery = strQuery & ",LiabilityAccountRef_FullName=@LiabilityAccountRef_FullName"
                        End If


                        .Parameters.AddWithValue("@LSData", "")
                        strQuery = strQuery & ",LSData=@LSData"

                        If qbRecord.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", qbRecord.UserData)
                            strQuery = strQuery & ",UserData=@UserData"
                        End If

                        .Parameters.AddWithValue("@ListID", If(qbRecord.ListID, ""))
                        strQuery = strQuery & " WHERE ListID=@ListID"
                        ' The prefix must match the UPDATE literal above character for character,
                        ' including "Set" in this letter case.
                        strQuery = strQuery.Replace("UPDATE payrollitemnonwage Set ,", "UPDATE payrollitemnonwage Set ")
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = strQuery
                    End With
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    GlobalVariable.gRowsUpdated = GlobalVariable.gRowsUpdated + 1
                Else ' Does not exist hence inserting them into Database

                    strColumns = ""
                    strValues = ""
                    strQuery = "INSERT INTO payrollitemnonwage ( "

                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand()
                    With commandMySQL
                        .Parameters.Clear()
                        If qbRecord.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", qbRecord.ListID)
                            strColumns = strColumns & "ListID"
                            strValues = strValues & "@ListID"
                        End If
                        If qbRecord.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(qbRecord.TimeCreated))
                            strColumns = strColumns & ",TimeCreated"
                            strValues = strValues & ",@TimeCreated"
                        End If
                        If qbRecord.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(qbRecord.TimeModified))
                            strColumns = strColumns & ",TimeModified"
                            strValues = strValues & ",@TimeModified"
                        End If
                        If qbRecord.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", qbRecord.EditSequence)
                            strColumns = strColumns & ",EditSequence"
                            strValues = strValues & ",@EditSequence"
                        End If
                        If qbRecord.Name <> "" Then
                            .Parameters.AddWithValue("@Name", qbRecord.Name)
                            strColumns = strColumns & ",Name"
                            strValues = strValues & ",@Name"
                        End If
                        If qbRecord.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(qbRecord.IsActive))
                            strColumns = strColumns & ",IsActive"
                            strValues = strValues & ",@IsActive"
                        End If
                        If qbRecord.NonWageType <> "" Then
                            .Parameters.AddWithValue("@NonWageType", qbRecord.NonWageType)
                            strColumns = strColumns & ",NonWageType"
                            strValues = strValues & ",@NonWageType"
                        End If
                        If qbRecord.ExpenseAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ExpenseAccountRef_ListID", qbRecord.ExpenseAccountRef_ListID)
                            strColumns = strColumns & ",ExpenseAccountRef_ListID"
                            strValues = strValues & ",@ExpenseAccountRef_ListID"
                        End If
                        If qbRecord.ExpenseAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ExpenseAccountRef_FullName", qbRecord.ExpenseAccountRef_FullName)
                            strColumns = strColumns & ",ExpenseAccountRef_FullName"
                            strValues = strValues & ",@ExpenseAccountRef_FullName"
                        End If
                        If qbRecord.LiabilityAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@LiabilityAccountRef_ListID", qbRecord.LiabilityAccountRef_ListID)
                            strColumns = strColumns & ",LiabilityAccountRef_ListID"
                            strValues = strValues & ",@LiabilityAccountRef_ListID"
                        End If
                        If qbRecord.LiabilityAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@LiabilityAccountRef_FullName", qbRecord.LiabilityAccountRef_FullName)
                            strColumns = strColumns & ",LiabilityAccountRef_FullName"
                            strValues = strValues & ",@LiabilityAccountRef_FullName"
                        End If


                        If qbRecord.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", qbRecord.UserData)
                            strColumns = strColumns & ",UserData"
                            strValues = strValues & ",@UserData"
                        End If

                        ' The statement has the same shape as on the other databases. Only the
                        ' connection and the command type differ.
                        strQuery = strQuery & strColumns & " ) VALUES ( " & strValues & " )"
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = strQuery
                    End With

                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    GlobalVariable.gRowsAdded = GlobalVariable.gRowsAdded + 1
                End If
            Catch ex As Exception
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                ' The failure is logged with the MySQL label, ListID and SQL text, then the loop
                ' moves on.
                gLog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & qbRecord.ListID & ". " & strQuery & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "", Nothing)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Oracle variant using ODP.NET managed commands on oConnOracle. Placeholders use the :name
    ''' form, and parameters are created without the colon. ODP.NET binds by position unless
    ''' BindByName is set, which this code does not do, so the Add order must follow the placeholder
    ''' order in the text, as it does here.
    ''' </summary>
    Private Sub OraclePopulate()

        Dim str As String = ""
        Dim strQuery As String = ""
        Dim strColumns As String = ""
        Dim strValues As String = ""
        Dim obj_cnt As Object = 0

        For Each qbRecord As PayrollItemNonWage In payrollItemNonWageList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                gRecordSent = gRecordSent + 1
                strQuery = ""
                RaiseEvent StatusEvent("Sending to database: PayrollItemNonWage")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    ' Oracle bind variables use a colon, so :ListID stands where the other writers
                    ' have @ListID.
                    str = "SELECT COUNT(*) FROM payrollitemnonwage WHERE ListID = :ListID"
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(str, oConnOracle)
                    commandOracle.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", If(qbRecord.ListID, "")))
                    obj_cnt = commandOracle.ExecuteScalar()
                    commandOracle.Dispose()
                End If

                If obj_cnt > 0 Then ' Record exists, hence updating the record
                    strQuery = "UPDATE payrollitemnonwage Set "

                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand()
                    With commandOracle
                        .Parameters.Clear()

                        If qbRecord.TimeCreated <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(qbRecord.TimeCreated)))
                            strQuery = strQuery & "TimeCreated=:TimeCreated"
                        End If
                        If qbRecord.TimeModified <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(qbRecord.TimeModified)))
                            strQuery = strQuery & ",TimeModified=:TimeModified"
                        End If
                        If qbRecord.EditSequence <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", qbRecord.EditSequence))
                            strQuery = strQuery & ",EditSequence=:EditSequence"
                        End If
                        If qbRecord.Name <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Name", qbRecord.Name))
                            strQuery = strQuery & ",Name=:Name"
                        End If
                        If qbRecord.IsActive <> "" Then
                            ' IsActive is passed as the QuickBooks text, for example "true",
                            ' rather than converted to Boolean as in the other writers. The column
                            ' therefore receives a string value.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsActive", qbRecord.IsActive))
                            strQuery = strQuery & ",IsActive=:IsActive"
                        End If
                        If qbRecord.NonWageType <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("NonWageType", qbRecord.NonWageType))
                            strQuery = strQuery & ",NonWageType=:NonWageType"
                        End If
                        If qbRecord.ExpenseAccountRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExpenseAccountRef_ListID", qbRecord.ExpenseAccountRef_ListID))
                            strQuery = strQuery & ",ExpenseAccountRef_ListID=:ExpenseAccountRef_ListID"
                        End If
                        If qbRecord.ExpenseAccountRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExpenseAccountRef_FullName", qbRecord.ExpenseAccountRef_FullName))
                            strQuery = strQuery & ",ExpenseAccountRef_FullName=:ExpenseAccountRef_FullName"
                        End If
                        If qbRecord.LiabilityAccountRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LiabilityAccountRef_ListID", qbRecord.LiabilityAccountRef_ListID))
                            strQuery = strQuery & ",LiabilityAccountRef_ListID=:LiabilityAccountRef_ListID"
                        End If
                        If qbRecord.LiabilityAccountRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LiabilityAccountRef_FullName", qbRecord.LiabilityAccountRef_FullName))
                            strQuery = strQuery & ",LiabilityAccountRef_FullName=:LiabilityAccountRef_FullName"
                        End If


                        ' As in the other update branches, LSData is blanked on every update, and
                        ' this assignment keeps the SET clause non-empty.
                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LSData", ""))
                        strQuery = strQuery & ",LSData=:LSData"

                        If qbRecord.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", qbRecord.UserData))
                            strQuery = strQuery & ",UserData=:UserData"
                        End If

                        ' Added last to line up with :ListID at the end of the statement under
                        ' positional binding.
                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", If(qbRecord.ListID, "")))
                        strQuery = strQuery & " WHERE ListID=:ListID"
                        ' Same comma clean-up as the other writers. The prefix text must match the
                        ' literal at the start of the UPDATE.
                        strQuery = strQuery.Replace("UPDATE payrollitemnonwage Set ,", "UPDATE payrollitemnonwage Set ")
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = strQuery
                    End With
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    GlobalVariable.gRowsUpdated = GlobalVariable.gRowsUpdated + 1
                Else ' Does not exist hence inserting them into Database

                    strColumns = ""
                    strValues = ""
                    strQuery = "INSERT INTO payrollitemnonwage ( "

                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand()
                    With commandOracle
                        .Parameters.Clear()
                        If qbRecord.ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", qbRecord.ListID))
                            strColumns = strColumns & "ListID"
                            strValues = strValues & ":ListID"
                        End If
                        If qbRecord.TimeCreated <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(qbRecord.TimeCreated)))
                            strColumns = strColumns & ",TimeCreated"
                            strValues = strValues & ",:TimeCreated"
                        End If
                        If qbRecord.TimeModified <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(qbRecord.TimeModified)))
                            strColumns = strColumns & ",TimeModified"
                            strValues = strValues & ",:TimeModified"
                        End If
                        If qbRecord.EditSequence <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", qbRecord.EditSequence))
                            strColumns = strColumns & ",EditSequence"
                            strValues = strValues & ",:EditSequence"
                        End If
                        If qbRecord.Name <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Name", qbRecord.Name))
                            strColumns = strColumns & ",Name"
                            strValues = strValues & ",:Name"
                        End If
                        If qbRecord.IsActive <> "" Then
                            ' The insert also passes IsActive as raw text, matching the update
                            ' branch of this writer.
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsActive", qbRecord.IsActive))
                            strColumns = strColumns & ",IsActive"
                            strValues = strValues & ",:IsActive"
                        End If
                        If qbRecord.NonWageType <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("NonWageType", qbRecord.NonWageType))
                            strColumns = strColumns & ",NonWageType"
                            strValues = strValues & ",:NonWageType"
                        End If
                        If qbRecord.ExpenseAccountRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExpenseAccountRef_ListID", qbRecord.ExpenseAccountRef_ListID))
                            strColumns = strColumns & ",ExpenseAccountRef_ListID"
                            strValues = strValues & ",:ExpenseAccountRef_ListID"
                        End If
                        If qbRecord.ExpenseAccountRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExpenseAccountRef_FullName", qbRecord.ExpenseAccountRef_FullName))
                            strColumns = strColumns & ",ExpenseAccountRef_FullName"
                            strValues = strValues & ",:ExpenseAccountRef_FullName"
                        End If
                        If qbRecord.LiabilityAccountRef_ListID <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LiabilityAccountRef_ListID", qbRecord.LiabilityAccountRef_ListID))
                            strColumns = strColumns & ",LiabilityAccountRef_ListID"
                            strValues = strValues & ",:LiabilityAccountRef_ListID"
                        End If
                        If qbRecord.LiabilityAccountRef_FullName <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LiabilityAccountRef_FullName", qbRecord.LiabilityAccountRef_FullName))
                            strColumns = strColumns & ",LiabilityAccountRef_FullName"
                            strValues = strValues & ",:LiabilityAccountRef_FullName"
                        End If


                        If qbRecord.UserData <> "" Then
                            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", qbRecord.UserData))
                            strColumns = strColumns & ",UserData"
                            strValues = strValues & ",:UserData"
                        End If

                        ' Example: with ListID and Name only, the statement is "INSERT INTO
                        ' payrollitemnonwage ( ListID,Name ) VALUES ( :ListID,:Name )".
                        strQuery = strQuery & strColumns & " ) VALUES ( " & strValues & " )"
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = strQuery
                    End With

                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    GlobalVariable.gRowsAdded = GlobalVariable.gRowsAdded + 1
                End If
            Catch ex As Exception
                ' The failure is logged with the Oracle label, ListID and SQL text, passed to
                ' NewError, and the loop continues.
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
                gLog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & qbRecord.ListID & ". " & strQuery & " " & ex.Message, gMyName, False)
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, "", Nothing)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Parses gResponse and adds one object per PayrollItemNonWageRet element to
    ''' payrollItemNonWageList. The first PayrollItemNonWageQueryRs element is taken as the context
    ''' node; when none exists, nothing is added. Errors in loading the XML or reading the status
    ''' code are logged and leave the list as it was.
    ''' </summary>
    Private Sub WalkPayrollItemNonWageQueryRs()
        Try
            Dim myXmlDocument As New Xml.XmlDocument()
            myXmlDocument.LoadXml(gResponse)
            Dim list As Xml.XmlNodeList = myXmlDocument.GetElementsByTagName("PayrollItemNonWageQueryRs")
            If list.Count > 0 Then
                ' Stores the response element in the shared gResponseNode.
                gResponseNode = list.Item(0) 'QBXML/QBXMLMsgsRs/PayrollItemNonWageQueryRs
                ' gStatusCode is converted to an integer here. Zero or positive codes are
                ' processed, a negative code skips the records, and non-numeric text throws into
                ' the Catch.
                If Convert.ToInt32(gStatusCode) >= 0 Then
                    ' begin processing response data from QuickBooks
                    'QBXML/PayrollItemNonWageQueryRs/PayrollItemNonWageRet
                    Dim gOXmlList As Xml.XmlNodeList = gResponseNode.SelectNodes("//PayrollItemNonWageRet") 'QBXML/PayrollItemNonWageQueryRs/PayrollItemNonWageRet
                    ' The XPath "//PayrollItemNonWageRet" searches from the document root, not
                    ' only under gResponseNode, so every such element in the response is collected
                    ' in document order.
                    For indexA As Integer = 0 To gOXmlList.Count - 1
                        ' working with a single PayrollItemNonWage
                        Dim gORec As Xml.XmlNode = gOXmlList.Item(indexA)
                        ' Each element is parsed in its own call, whose Try keeps one bad element
                        ' from stopping the rest.
                        WalkPayrollItemNonWageRet(gORec)
                    Next indexA
                End If ' gStatusCode > -1
            End If
        Catch ex As Exception
            gLog.LogEntry(gError, "Error Parsing " & TableNameQB & " Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkPayrollItemNonWageQueryRs", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Builds one PayrollItemNonWage from a Ret element. Every child element is optional, and a
    ''' missing one leaves that property unassigned. The object is added to the list only after all
    ''' fields are read, so an exception part-way through leaves no half-filled record in the list.
    ''' </summary>
    Private Sub WalkPayrollItemNonWageRet(ByVal PayrollItemNonWageRet As Xml.XmlNode)
        Try
            ' A Nothing node is ignored without any log entry.
            If PayrollItemNonWageRet Is Nothing Then Return

            Dim cPayrollItemNonWage As New PayrollItemNonWage()
            With cPayrollItemNonWage
                ' Relative "./" paths read direct children only, so the ListID nested under
                ' ExpenseAccountRef is not mistaken for the item's own ListID.
                If PayrollItemNonWageRet.SelectSingleNode("./ListID") Is Nothing Then
                Else
                    .ListID = PayrollItemNonWageRet.SelectSingleNode("./ListID").InnerText
                End If
                If PayrollItemNonWageRet.SelectSingleNode("./TimeCreated") Is Nothing Then
                Else
                    .TimeCreated = PayrollItemNonWageRet.SelectSingleNode("./TimeCreated").InnerText
                End If
                If PayrollItemNonWageRet.SelectSingleNode("./TimeModified") Is Nothing Then
                Else
                    .TimeModified = PayrollItemNonWageRet.SelectSingleNode("./TimeModified").InnerText
                End If
                If PayrollItemNonWageRet.SelectSingleNode("./EditSequence") Is Nothing Then
                Else
                    .EditSequence = PayrollItemNonWageRet.SelectSingleNode("./EditSequence").InnerText
                End If
                If PayrollItemNonWageRet.SelectSingleNode("./Name") Is Nothing Then
                Else
                    .Name = PayrollItemNonWageRet.SelectSingleNode("./Name").InnerText
                End If
                If PayrollItemNonWageRet.SelectSingleNode("./IsActive") Is Nothing Then
                Else
                    .IsActive = PayrollItemNonWageRet.SelectSingleNode("./IsActive").InnerText
                End If
                If PayrollItemNonWageRet.SelectSingleNode("./NonWageType") Is Nothing Then
                Else
                    .NonWageType = PayrollItemNonWageRet.SelectSingleNode("./NonWageType").InnerText
                End If
                ' Account references are flattened into _ListID and _FullName properties. Their
                ' children are read only when the reference element exists, and either child may
                ' still be missing.
                If PayrollItemNonWageRet.SelectSingleNode("./ExpenseAccountRef") Is Nothing Then
                Else
                    If PayrollItemNonWageRet.SelectSingleNode("./ExpenseAccountRef/ListID") Is Nothing Then
                    Else
                        .ExpenseAccountRef_ListID = PayrollItemNonWageRet.SelectSingleNode("./ExpenseAccountRef/ListID").InnerText
                    End If
                    If PayrollItemNonWageRet.SelectSingleNode("./ExpenseAccountRef/FullName") Is Nothing Then
                    Else
                        .ExpenseAccountRef_FullName = PayrollItemNonWageRet.SelectSingleNode("./ExpenseAccountRef/FullName").InnerText
                    End If
                End If
                If PayrollItemNonWageRet.SelectSingleNode("./LiabilityAccountRef") Is Nothing Then
                Else
                    If PayrollItemNonWageRet.SelectSingleNode("./LiabilityAccountRef/ListID") Is Nothing Then
                    Else
                        .LiabilityAccountRef_ListID = PayrollItemNonWageRet.SelectSingleNode("./LiabilityAccountRef/ListID").InnerText
                    End If
                    If PayrollItemNonWageRet.SelectSingleNode("./LiabilityAccountRef/FullName") Is Nothing Then
                    Else
                        .LiabilityAccountRef_FullName = PayrollItemNonWageRet.SelectSingleNode("./LiabilityAccountRef/FullName").InnerText
                    End If
                End If


            End With
            ' Records keep response order, which is the order in which the writers send them.
            payrollItemNonWageList.Add(cPayrollItemNonWage)

        Catch ex As Exception
            ' Only the exception message is logged; the ListID of the failing element is not
            ' included.
            gLog.LogEntry(gError, ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkPayrollItemNonWageRet", ex.Message, "", Nothing)
        End Try
    End Sub

End Class
