' Copies QuickBooks template records into a table in the configured database. Populate and
' RefreshFromQB each send a template query, check the shared response and status globals, and then
' call WalkTemplateQueryRs. That method parses gResponse and fills templateList with one Template
' per TemplateRet element. SendResponseToDatabase then picks a writer by database type, and each
' writer walks templateList and issues a parameterized UPDATE or INSERT for every record. Progress
' and cancellation pass through shared globals (gCancel, gRecordSent, gtotalRecord, gRowsAdded,
' gRowsUpdated) and the three events. Populate clears or rebuilds the table first, while a refresh
' keeps existing rows and upserts through mRefreshing.
Option Explicit On
Imports System.Data.OleDb
Imports Enumerations
Imports System.Xml

Public Class Templates
    ''' <summary>
    ''' Buffer shared by the walker, which fills it, and the four writers, which read it. Populate
    ''' and RefreshFromQB each replace it with a new list before querying, so records from an
    ''' earlier run are never written again.
    ''' </summary>
    Public templateList As New List(Of Template)

#Region "Public Class Members"
    ''' <summary>
    ''' Name used for the QuickBooks request, the trace call, GetAttributes and NewError reports.
    ''' The SQL text in the writers spells the database table as "template" directly and does not
    ''' use TableNameDB, so renaming the table means changing both places.
    ''' </summary>
    Public Const TableNameQB As String = "Template"
    ' Set while RefreshFromQB writes rows, so the existence lookup runs whatever gAppendData holds.
    Private mRefreshing As Boolean = False
    ''' <summary>
    ''' Database-side name, passed to AppendStartQuery, AppendEndQuery, CreateTable and
    ''' DeleteRecordFromDB during Populate.
    ''' </summary>
    Public Const TableNameDB As String = "template"
    Public Const EnumTableName As qbTableName = qbTableName.TemplateQuery
    Public Const InsertAllows As Boolean = False
    Public Const UpdateAllows As Boolean = False
    Public Const DeleteAllows As Boolean = False
    Public Const FullPopulate As Boolean = True
#End Region

#Region "Events"
    ''' <summary>
    ''' Free-text progress message raised at each stage and once for every record written.
    ''' </summary>
    Event StatusEvent(ByVal _Status As String)
    ''' <summary>
    ''' Progress counter raised for every record: the 1-based number reached so far and
    ''' gtotalRecord, for example 3 and 10 while the third of ten templates is written.
    ''' </summary>
    Event RecordEvent(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    ''' <summary>
    ''' Raised whenever a gCancel check finds the flag set, and also when Populate cannot open the
    ''' database connection.
    ''' </summary>
    Event CancelEvent()
#End Region

#Region "Regular Populate from QuickBooks"
    ''' <summary>
    ''' Full load: queries every template, clears or rebuilds the table according to gAppendData and
    ''' gCreateTablesFromScratch, and writes all records back. Returns True only when the status
    ''' code is "0", the connection opens and no cancel happens. Failures on single records are
    ''' logged and do not change the result.
    ''' </summary>
    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating Template Table.", gMyName)
            RaiseEvent StatusEvent("Populating Template Table.")
            ' Counters are reset before the query so that RecordEvent restarts at 1 for this
            ' table.
            gRecordSent = 0
            templateList = New List(Of Template)

            RaiseEvent StatusEvent("Querying QuickBooks")
            ' gCancel is checked before and after the query so a cancel requested while QuickBooks
            ' is busy stops the run before any database work.
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            SendRequestToQB(TableNameQB, qbTableName.TemplateQuery)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' An empty response means no reply text came back, so only the status message set by
            ' the request step is logged.
            If gResponse = "" Then
                glog.LogEntry(gError, "Template: " & gStatusMessage, gMyName)
                Return False
            End If

            'Get status code, set ItemListRs node.
            GetAttributes(TableNameQB)

            'Translate Response to a table structure and send to Database.
            If gStatusCode = "0" Then
                ' The status code is compared as text: "0" is the only success path. The no-match
                ' message is handled below as a warning, and any other code is an error.
                TracePopulateSave(TableNameQB, "")

                'Walk the returned document and build the table structure in the program.
                WalkTemplateQueryRs()

                'Send the data in the response from QuickBooks to the database.
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' The total is taken after parsing, so progress reports count the records actually
                ' built, not the elements in the response.
                gtotalRecord = templateList.Count
                gRecordSent = 0

                ' The connection is opened before the clear step, so a failed connection leaves the
                ' table as it was.
                ' If it fails, a cancel is raised and the run returns False.
                If OpenDatabaseConnection() = False Then
                    ' A cancel is raised here even though gCancel is not set, so listeners treat a
                    ' missing connection as a stopped run.
                    glog.LogEntry(gError, "Error Populating Template Table. NO database connection.", gMyName)
                    RaiseEvent CancelEvent()
                    Return False
                End If

                'Delete current data for this table from database.
                AppendStartQuery(TableNameDB)
                ' Only "del" clears anything. With gCreateTablesFromScratch the table is
                ' recreated; otherwise its rows are deleted. Any other gAppendData value leaves
                ' existing rows, and the writers then decide between insert and update by lookup
                ' when the lookup is enabled.
                If gAppendData = "del" And gCreateTablesFromScratch = True Then
                    gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                ElseIf gAppendData = "del" And gCreateTablesFromScratch = False Then
                    DeleteRecordFromDB(TableNameDB, True)
                End If

                ' SendResponseToDatabase catches its own exceptions, so control always returns
                ' here and the cancel check below decides whether the run ends.
                SendResponseToDatabase()
                ' A cancel stops the writer early; AppendEndQuery would then delete the rows not
                ' yet rewritten, so it is skipped.
                If gCancel Then
                    Return False
                End If
                AppendEndQuery(TableNameDB)
                ' True is returned even if some records failed inside a writer; those failures
                ' appear only in the log and NewError.
                Return True

            ElseIf gStatusMessage = "A query request did not find a matching object in QuickBooks" Then 'No matching records.
                ' A no-match reply is logged as a warning and returns False, but the table is left
                ' untouched because the clear step is never reached.
                glog.LogEntry(gWarning, "Template is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
                Return False
            Else
                glog.LogEntry(gError, "Error Populating  Template   Table. " & gStatusMessage, gMyName)
                Return False
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Template  Table. " & ex.Message, gMyName)
            Return False
        End Try
    End Function

#End Region

#Region "Refresh Operation from QuickBooks"
    ''' <summary>
    ''' Incremental load: sends the refresh form of the query and writes whatever records come back.
    ''' Unlike Populate it opens no connection, runs no clear step and makes no AppendStartQuery or
    ''' AppendEndQuery calls. Existing rows stay, and each returned record is looked up by ListID
    ''' and then updated or inserted.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Refreshing Template Table.", gMyName)
            RaiseEvent StatusEvent("Refreshing Template Table.")
            gRecordSent = 0
            templateList = New List(Of Template)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If
            ' The refresh request is sent through a separate routine from Populate's. The rest of
            ' the flow below mirrors Populate up to the database write.
            SendRequestToQB_RefreshOperation(TableNameQB, qbTableName.TemplateQuery)
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            If gResponse = "" Then
                glog.LogEntry(gError, "Template: " & gStatusMessage, gMyName)
                Return False
            End If

            'Get status code, set ItemListRs node.
            GetAttributes(TableNameQB)

            'Translate Response to a table structure and send to Database.
            If gStatusCode = "0" Then
                TraceRefreshSave(TableNameQB)

                'Walk the returned document and build the table structure in the program.
                WalkTemplateQueryRs()

                'Send the data in the response from QuickBooks to the database.
                RaiseEvent StatusEvent("Sending records to database")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                gtotalRecord = templateList.Count
                gRecordSent = 0

                ' The flag is raised only around the write, so the writers run their existence
                ' lookup for this call alone. SendResponseToDatabase never throws, so the reset on
                ' the next line is always reached.
                mRefreshing = True
                SendResponseToDatabase()
                mRefreshing = False
                ' A refresh has no end step to skip, so a cancel only changes the return value.
                ' Rows already written stay in the table.
                If gCancel Then
                    Return False
                End If
                Return True

            ElseIf gStatusMessage = "A query request did not find a matching object in QuickBooks" Then 'No new or modified records.
                ' Both wordings of the no-match message mean nothing new or modified came back.
                ' They are logged as information rather than as errors, yet they still return
                ' False.
                glog.LogEntry(gInfo, "Template table records haven't changed since the last populate or refresh ran to the database.", gMyName)
                Return False
            ElseIf gStatusMessage = "Template table. A query request did not find a matching object in QuickBooks" Then 'No new or modified records.
                glog.LogEntry(gInfo, gStatusMessage, gMyName)
                Return False
            Else
                glog.LogEntry(gError, "Error Refreshing Template table. " & gStatusMessage, gMyName)
                Return False
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing Template table. " & ex.Message, gMyName)
            ' Only the refresh path also records the exception through NewError. Populate's catch
            ' writes to the log alone.
            NewError(TableNameQB, "Error Refreshing ", ex.Message)
            Return False
        End Try
    End Function

#End Region

#Region "Send records to the Database"
    ''' <summary>
    ''' Dispatches on gDatabaseSchema.DbType. Azure shares the SQL Server writer, and any type not
    ''' listed here writes nothing and raises no error. Record-level exceptions are caught inside
    ''' each writer, so this catch sees only failures outside their loops.
    ''' </summary>
    Private Sub SendResponseToDatabase()
        Try

            'Tranfer QuickBooks records to database.
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    AccessPopulate()
                Case DatabaseType.SQLServer
                    SQLServerPopulate()
                Case DatabaseType.Azure
                    SQLServerPopulate()
                Case DatabaseType.MySQL
                    MySQLServerPopulate()
                Case DatabaseType.Oracle
                    OraclePopulate()
            End Select

        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending Template Response to database. " & ex.Message, gMyName)
            NewError(TableNameQB, "SendResponseToDatabase", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Access writer over the shared oConnAccess connection. For every record it first checks
    ''' gCancel, then raises progress events. When the lookup is enabled it counts rows with the
    ''' same ListID and runs an UPDATE if the count is above zero, and an INSERT otherwise. Each
    ''' record has its own Try, so a bad date or a failed statement is logged and the loop goes on
    ''' to the next record.
    ''' </summary>
    Private Sub AccessPopulate()
        Dim sqlQuery As String = ""
        Dim sqlInsert As String = ""
        Dim fieldList As String = ""
        Dim valueList As String = ""
        ' Declared as Object so it can hold the boxed count returned by ExecuteScalar; the later
        ' "> 0" test is late-bound. It is assigned only inside the lookup, so when the lookup is
        ' off it stays 0 and every record is inserted.
        Dim wcRecord As Object = 0

        For Each LS As Template In templateList
            Try
                ' A cancel returns at once without touching later records. Populate then sees
                ' gCancel and skips AppendEndQuery.
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If
                ' Incremented before the write, so a record that fails is still counted as sent in
                ' the progress totals.
                gRecordSent += 1
                sqlInsert = ""
                RaiseEvent StatusEvent("Sending to database: Template")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The lookup runs only when gSupportUserDataField is set, gAppendData is empty or a
                ' refresh is writing. Otherwise, with "del", the table was cleared or rebuilt just
                ' before this loop.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then 'See if record is already in the database.
                    ' COUNT(*) rather than an existence flag: any count above zero selects the
                    ' update. If two rows share a ListID, the UPDATE's WHERE rewrites both.
                    sqlQuery = "SELECT COUNT(*) FROM template WHERE ListID = @ListID"
                    commandAccess = New OleDbCommand(sqlQuery, oConnAccess)
                    ' A ListID of Nothing is bound as an empty string, so the lookup compares
                    ' against empty text instead of passing Nothing as the value.
                    commandAccess.Parameters.AddWithValue("@ListID", If(LS.ListID, ""))
                    wcRecord = commandAccess.ExecuteScalar
                    commandAccess.Dispose()
                End If

                If wcRecord > 0 Then 'Update.
                    ' SET clauses are added only for fields holding text. In VB an unset string
                    ' compares equal to "", so both empty and unset fields are left out and keep
                    ' their stored values. TimeCreated is written without a leading comma; every
                    ' later clause brings its own.
                    sqlInsert = "UPDATE template Set "
                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()
                        ' Convert.ToDateTime and Convert.ToBoolean throw on text they cannot
                        ' parse. The catch below then skips this record.
                        If LS.TimeCreated <> "" Then .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(LS.TimeCreated)) : sqlInsert &= "TimeCreated=@TimeCreated"
                        If LS.TimeModified <> "" Then .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(LS.TimeModified)) : sqlInsert &= ",TimeModified=@TimeModified"
                        If LS.EditSequence <> "" Then .Parameters.AddWithValue("@EditSequence", LS.EditSequence) : sqlInsert &= ",EditSequence=@EditSequence"
                        If LS.Name <> "" Then .Parameters.AddWithValue("@Name", LS.Name) : sqlInsert &= ",Name=@Name"
                        If LS.IsActive <> "" Then .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(LS.IsActive)) : sqlInsert &= ",IsActive=@IsActive"
                        If LS.TemplateType <> "" Then .Parameters.AddWithValue("@TemplateType", LS.TemplateType) : sqlInsert &= ",TemplateType=@TemplateType"

                        '2022 R1.
                        .Parameters.AddWithValue("@LSData", "")
                        ' LSData is always set to an empty string, which guarantees the SET list
                        ' is never empty even when every optional field is blank.
                        sqlInsert &= ",LSData=@LSData"
                        ' Removes the stray comma left when TimeCreated was blank. For example,
                        ' with only Name filled the text reads "UPDATE template Set
                        ' ,Name=@Name,LSData=@LSData" and becomes "UPDATE template Set
                        ' Name=@Name,LSData=@LSData".
                        sqlInsert = sqlInsert.Replace("UPDATE template Set ,", "UPDATE template Set ")

                        ' UserData is added after the comma fix, which is safe because LSData
                        ' always comes before it.
                        If LS.UserData <> "" Then .Parameters.AddWithValue("@UserData", LS.UserData) : sqlInsert &= ",UserData=@UserData"

                        ' OleDb binds parameters by position, so each parameter is added in the
                        ' same order its placeholder appears in the text, with ListID last to
                        ' match the WHERE at the end.
                        .Parameters.AddWithValue("@ListID", If(LS.ListID, "")) : sqlInsert &= " WHERE ListID=@ListID"

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sqlInsert
                    End With

                    ' gRowsUpdated counts executed statements, not rows affected, so an UPDATE
                    ' that matches two rows still adds 1.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsUpdated += 1
                Else 'Insert.
                    ' The field and value lists are rebuilt for every record, because each insert
                    ' names only the columns whose fields hold text.
                    fieldList = "" : valueList = ""

                    sqlInsert = "INSERT INTO template ( "
                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()
                        ' ListID leads the list without a comma and every later field prefixes its
                        ' own. The parameters are added in the same order as the columns, which
                        ' keeps OleDb's positional binding aligned.
                        If LS.ListID <> "" Then .Parameters.AddWithValue("@ListID", LS.ListID) : fieldList &= "ListID" : valueList &= "@ListID"
                        If LS.TimeCreated <> "" Then .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(LS.TimeCreated)) : fieldList &= ",TimeCreated" : valueList &= ",@TimeCreated"
                        If LS.TimeModified <> "" Then .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(LS.TimeModified)) : fieldList &= ",TimeModified" : valueList &= ",@TimeModified"
                        If LS.EditSequence <> "" Then .Parameters.AddWithValue("@EditSequence", LS.EditSequence) : fieldList &= ",EditSequence" : valueList &= ",@EditSequence"
                        If LS.Name <> "" Then .Parameters.AddWithValue("@Name", LS.Name) : fieldList &= ",Name" : valueList &= ",@Name"
                        If LS.IsActive <> "" Then .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(LS.IsActive)) : fieldList &= ",IsActive" : valueList &= ",@IsActive"
                        If LS.TemplateType <> "" Then .Parameters.AddWithValue("@TemplateType", LS.TemplateType) : fieldList &= ",TemplateType" : valueList &= ",@TemplateType"
                        If LS.UserData <> "" Then .Parameters.AddWithValue("@UserData", LS.UserData) : fieldList &= ",UserData" : valueList &= ",@UserData"

                        ' With ListID, Name and IsActive filled, this builds "INSERT INTO template
                        ' ( ListID,Name,IsActive ) VALUES ( @ListID,@Name,@IsActive )".
                        sqlInsert = sqlInsert & fieldList & " ) VALUES ( " & valueList & " )"

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sqlInsert
                    End With

                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsAdded += 1
                End If

            Catch ex As Exception
                ' The command may already be disposed if ExecuteNonQuery succeeded and the failure
                ' came later; disposing it again does no harm. The SQL text is logged with the
                ' ListID to identify the failing record.
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                glog.LogEntry(gError, "Error Populating Access db. ListID:" & LS.ListID & ". " & sqlInsert & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Access", ex.Message)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' SQL Server writer, also used for Azure. It follows the same per-record lookup, update and
    ''' insert logic as the Access writer, over oConnSQL with named @ parameters.
    ''' </summary>
    Private Sub SQLServerPopulate()
        Dim sqlQuery As String = ""
        Dim sqlInsert As String = ""
        Dim fieldList As String = ""
        Dim valueList As String = ""
        Dim wcRecord As Object = 0

        For Each LS As Template In templateList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If
                gRecordSent += 1
                sqlInsert = ""
                RaiseEvent StatusEvent("Sending to database: Template")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' Same lookup condition as the other writers: with "del" and no user-data support
                ' the table was just emptied, so every record goes straight to INSERT.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then 'See if record is already in the database.
                    sqlQuery = "SELECT COUNT(*) FROM template WHERE ListID = @ListID"
                    commandSQL = New SqlClient.SqlCommand(sqlQuery, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@ListID", If(LS.ListID, ""))
                    wcRecord = commandSQL.ExecuteScalar
                    commandSQL.Dispose()
                End If

                If wcRecord > 0 Then 'Update.
                    sqlInsert = "UPDATE template Set "
                    commandSQL = New SqlClient.SqlCommand
                    With commandSQL
                        .Parameters.Clear()
                        If LS.TimeCreated <> "" Then .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(LS.TimeCreated)) : sqlInsert &= "TimeCreated=@TimeCreated"
                        If LS.TimeModified <> "" Then .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(LS.TimeModified)) : sqlInsert &= ",TimeModified=@TimeModified"
                        If LS.EditSequence <> "" Then .Parameters.AddWithValue("@EditSequence", LS.EditSequence) : sqlInsert &= ",EditSequence=@EditSequence"
                        If LS.Name <> "" Then .Parameters.AddWithValue("@Name", LS.Name) : sqlInsert &= ",Name=@Name"
                        If LS.IsActive <> "" Then .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(LS.IsActive)) : sqlInsert &= ",IsActive=@IsActive"
                        If LS.TemplateType <> "" Then .Parameters.AddWithValue("@TemplateType", LS.TemplateType) : sqlInsert &= ",TemplateType=@TemplateType"

                        '2022 R1.
                        .Parameters.AddWithValue("@LSData", "")
                        sqlInsert &= ",LSData=@LSData"
                        ' Same comma fix as in the Access writer, needed when TimeCreated is
                        ' blank. The LSData clause always follows, so the SET list is never empty.
                        sqlInsert = sqlInsert.Replace("UPDATE template Set ,", "UPDATE template Set ")

                        If LS.UserData <> "" Then .Parameters.AddWithValue("@UserData", LS.UserData) : sqlInsert &= ",UserData=@UserData"

                        ' SqlClient binds by name, so the position of ListID does not matter here,
                        ' but the order is kept the same as in the other writers.
                        .Parameters.AddWithValue("@ListID", If(LS.ListID, "")) : sqlInsert &= " WHERE ListID=@ListID"

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlInsert
                    End With

                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    ' gRowsUpdated and gRowsAdded are shared counters across tables; this writer
                    ' only adds to them and never resets them.
                    gRowsUpdated += 1
                Else 'Insert.
                    fieldList = "" : valueList = ""

                    sqlInsert = "INSERT INTO template ( "
                    commandSQL = New SqlClient.SqlCommand
                    With commandSQL
                        .Parameters.Clear()
                        ' Only fields holding text become columns, the same rule as the Access
                        ' insert.
                        If LS.ListID <> "" Then .Parameters.AddWithValue("@ListID", LS.ListID) : fieldList &= "ListID" : valueList &= "@ListID"
                        If LS.TimeCreated <> "" Then .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(LS.TimeCreated)) : fieldList &= ",TimeCreated" : valueList &= ",@TimeCreated"
                        If LS.TimeModified <> "" Then .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(LS.TimeModified)) : fieldList &= ",TimeModified" : valueList &= ",@TimeModified"
                        If LS.EditSequence <> "" Then .Parameters.AddWithValue("@EditSequence", LS.EditSequence) : fieldList &= ",EditSequence" : valueList &= ",@EditSequence"
                        If LS.Name <> "" Then .Parameters.AddWithValue("@Name", LS.Name) : fieldList &= ",Name" : valueList &= ",@Name"
                        If LS.IsActive <> "" Then .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(LS.IsActive)) : fieldList &= ",IsActive" : valueList &= ",@IsActive"
                        If LS.TemplateType <> "" Then .Parameters.AddWithValue("@TemplateType", LS.TemplateType) : fieldList &= ",TemplateType" : valueList &= ",@TemplateType"
                        If LS.UserData <> "" Then .Parameters.AddWithValue("@UserData", LS.UserData) : fieldList &= ",UserData" : valueList &= ",@UserData"

                        sqlInsert = sqlInsert & fieldList & " ) VALUES ( " & valueList & " )"

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlInsert
                    End With

                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsAdded += 1
                End If

            Catch ex As Exception
                ' The per-record catch keeps the loop going, so one rejected row (for example, a
                ' constraint violation) does not stop the records after it.
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & LS.ListID & ". " & sqlInsert & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Sql server db", ex.Message)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' MySQL writer over oConnMySQL. Its logic is identical to the SQL Server writer, with
    ''' MySqlCommand and @ parameters.
    ''' </summary>
    Private Sub MySQLServerPopulate()
        Dim sqlQuery As String = ""
        Dim sqlInsert As String = ""
        Dim fieldList As String = ""
        Dim valueList As String = ""
        Dim wcRecord As Object = 0

        For Each LS As Template In templateList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If
                gRecordSent += 1
                sqlInsert = ""
                RaiseEvent StatusEvent("Sending to database: Template")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' When this lookup is skipped, wcRecord keeps its initial 0 for the whole loop, so
                ' every record is inserted.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then 'See if record is already in the database.
                    sqlQuery = "SELECT COUNT(*) FROM template WHERE ListID = @ListID"
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(sqlQuery, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@ListID", If(LS.ListID, ""))
                    wcRecord = commandMySQL.ExecuteScalar
                    commandMySQL.Dispose()
                End If

                If wcRecord > 0 Then 'Update.
                    sqlInsert = "UPDATE template Set "
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        If LS.TimeCreated <> "" Then .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(LS.TimeCreated)) : sqlInsert &= "TimeCreated=@TimeCreated"
                        If LS.TimeModified <> "" Then .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(LS.TimeModified)) : sqlInsert &= ",TimeModified=@TimeModified"
                        If LS.EditSequence <> "" Then .Parameters.AddWithValue("@EditSequence", LS.EditSequence) : sqlInsert &= ",EditSequence=@EditSequence"
                        If LS.Name <> "" Then .Parameters.AddWithValue("@Name", LS.Name) : sqlInsert &= ",Name=@Name"
                        If LS.IsActive <> "" Then .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(LS.IsActive)) : sqlInsert &= ",IsActive=@IsActive"
                        If LS.TemplateType <> "" Then .Parameters.AddWithValue("@TemplateType", LS.TemplateType) : sqlInsert &= ",TemplateType=@TemplateType"

                        '2022 R1.
                        .Parameters.AddWithValue("@LSData", "")
                        sqlInsert &= ",LSData=@LSData"
                        ' The comma fix covers a blank TimeCreated, as in the other writers.
                        sqlInsert = sqlInsert.Replace("UPDATE template Set ,", "UPDATE template Set ")

                        If LS.UserData <> "" Then .Parameters.AddWithValue("@UserData", LS.UserData) : sqlInsert &= ",UserData=@UserData"

                        ' ListID is bound last for the WHERE clause, falling back to an empty
                        ' string when it is Nothing.
                        .Parameters.AddWithValue("@ListID", If(LS.ListID, "")) : sqlInsert &= " WHERE ListID=@ListID"

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlInsert
                    End With

                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsUpdated += 1
                Else 'Insert.
                    fieldList = "" : valueList = ""

                    sqlInsert = "INSERT INTO template ( "
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        ' The insert builds its column and value lists in the same field order as
                        ' the other writers.
                        If LS.ListID <> "" Then .Parameters.AddWithValue("@ListID", LS.ListID) : fieldList &= "ListID" : valueList &= "@ListID"
                        If LS.TimeCreated <> "" Then .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(LS.TimeCreated)) : fieldList &= ",TimeCreated" : valueList &= ",@TimeCreated"
                        If LS.TimeModified <> "" Then .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(LS.TimeModified)) : fieldList &= ",TimeModified" : valueList &= ",@TimeModified"
                        If LS.EditSequence <> "" Then .Parameters.AddWithValue("@EditSequence", LS.EditSequence) : fieldList &= ",EditSequence" : valueList &= ",@EditSequence"
                        If LS.Name <> "" Then .Parameters.AddWithValue("@Name", LS.Name) : fieldList &= ",Name" : valueList &= ",@Name"
                        If LS.IsActive <> "" Then .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(LS.IsActive)) : fieldList &= ",IsActive" : valueList &= ",@IsActive"
                        If LS.TemplateType <> "" Then .Parameters.AddWithValue("@TemplateType", LS.TemplateType) : fieldList &= ",TemplateType" : valueList &= ",@TemplateType"
                        If LS.UserData <> "" Then .Parameters.AddWithValue("@UserData", LS.UserData) : fieldList &= ",UserData" : valueList &= ",@UserData"

                        sqlInsert = sqlInsert & fieldList & " ) VALUES ( " & valueList & " )"

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlInsert
                    End With

                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsAdded += 1
                End If

            Catch ex As Exception
                ' The failure is logged with the statement text and also passed to NewError under
                ' this table's name.
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & LS.ListID & ". " & sqlInsert & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Oracle writer over oConnOracle. It uses ":name" placeholders and OracleParameter objects,
    ''' otherwise following the same lookup, update and insert flow as the other writers.
    ''' </summary>
    Private Sub OraclePopulate()
        Dim sqlQuery As String = ""
        Dim sqlInsert As String = ""
        Dim fieldList As String = ""
        Dim valueList As String = ""
        Dim wcRecord As Object = 0

        For Each LS As Template In templateList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return
                End If
                gRecordSent += 1
                sqlInsert = ""
                RaiseEvent StatusEvent("Sending to database: Template")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then 'See if record is already in the database.
                    ' Oracle placeholders use a colon prefix, and the parameter names below are
                    ' given without it.
                    sqlQuery = "SELECT COUNT(*) FROM template WHERE ListID = :ListID"
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(sqlQuery, oConnOracle)
                    ' ODP.NET commands bind by position unless BindByName is set, so parameters
                    ' are added in the exact order their placeholders appear in each statement.
                    commandOracle.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", If(LS.ListID, "")))
                    wcRecord = commandOracle.ExecuteScalar
                    commandOracle.Dispose()
                End If

                If wcRecord > 0 Then 'Update.
                    sqlInsert = "UPDATE template Set "
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                    With commandOracle
                        .Parameters.Clear()
                        If LS.TimeCreated <> "" Then .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(LS.TimeCreated))) : sqlInsert &= "TimeCreated=:TimeCreated"
                        If LS.TimeModified <> "" Then .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(LS.TimeModified))) : sqlInsert &= ",TimeModified=:TimeModified"
                        If LS.EditSequence <> "" Then .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", LS.EditSequence)) : sqlInsert &= ",EditSequence=:EditSequence"
                        If LS.Name <> "" Then .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Name", LS.Name)) : sqlInsert &= ",Name=:Name"
                        ' IsActive is bound here as its text, while the other three writers
                        ' convert it to Boolean first.
                        If LS.IsActive <> "" Then .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsActive", LS.IsActive)) : sqlInsert &= ",IsActive=:IsActive"
                        If LS.TemplateType <> "" Then .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TemplateType", LS.TemplateType)) : sqlInsert &= ",TemplateType=:TemplateType"

                        '2022 R1.
                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LSData", ""))
                        sqlInsert &= ",LSData=:LSData"
                        ' Same comma fix as elsewhere, matching the colon-prefixed form of the
                        ' clauses.
                        sqlInsert = sqlInsert.Replace("UPDATE template Set ,", "UPDATE template Set ")

                        If LS.UserData <> "" Then .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", LS.UserData)) : sqlInsert &= ",UserData=:UserData"

                        ' ListID is bound last because the WHERE placeholder comes last in the
                        ' text, which positional binding requires.
                        .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", If(LS.ListID, ""))) : sqlInsert &= " WHERE ListID=:ListID"

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sqlInsert
                    End With

                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsUpdated += 1
                Else 'Insert.
                    fieldList = "" : valueList = ""

                    sqlInsert = "INSERT INTO template ( "
                    commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
                    With commandOracle
                        .Parameters.Clear()
                        ' Parameters are added in the same sequence as the column list so
                        ' positional binding lines each value up with its column.
                        If LS.ListID <> "" Then .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", LS.ListID)) : fieldList &= "ListID" : valueList &= ":ListID"
                        If LS.TimeCreated <> "" Then .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(LS.TimeCreated))) : fieldList &= ",TimeCreated" : valueList &= ",:TimeCreated"
                        If LS.TimeModified <> "" Then .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(LS.TimeModified))) : fieldList &= ",TimeModified" : valueList &= ",:TimeModified"
                        If LS.EditSequence <> "" Then .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", LS.EditSequence)) : fieldList &= ",EditSequence" : valueList &= ",:EditSequence"
                        If LS.Name <> "" Then .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Name", LS.Name)) : fieldList &= ",Name" : valueList &= ",:Name"
                        If LS.IsActive <> "" Then .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsActive", LS.IsActive)) : fieldList &= ",IsActive" : valueList &= ",:IsActive"
                        If LS.TemplateType <> "" Then .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TemplateType", LS.TemplateType)) : fieldList &= ",TemplateType" : valueList &= ",:TemplateType"
                        If LS.UserData <> "" Then .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", LS.UserData)) : fieldList &= ",UserData" : valueList &= ",:UserData"

                        sqlInsert = sqlInsert & fieldList & " ) VALUES ( " & valueList & " )"

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sqlInsert
                    End With

                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsAdded += 1
                End If

            Catch ex As Exception
                ' A failing record is disposed, logged with its SQL text, and skipped; the loop
                ' continues.
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
                glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & LS.ListID & ". " & sqlInsert & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Oracle  db", ex.Message)
            End Try
        Next
    End Sub
#End Region

#Region "Read and Walk Response"
    ''' <summary>
    ''' Parses gResponse into an XmlDocument and hands each TemplateRet element to WalkTemplateRet,
    ''' which appends to templateList. Exceptions, including malformed XML or a non-numeric
    ''' gStatusCode, are caught and logged here, so callers go on to the write step with whatever
    ''' records were collected, possibly none.
    ''' </summary>
    Private Sub WalkTemplateQueryRs()
        Try
            Dim outputXMLDoc As New System.Xml.XmlDocument
            Dim outputXMLList As System.Xml.XmlNodeList
            outputXMLDoc.LoadXml(gResponse)
            outputXMLList = outputXMLDoc.GetElementsByTagName("TemplateQueryRs")
            ' If no TemplateQueryRs element exists, nothing is parsed and templateList stays empty
            ' without any error.
            If outputXMLList.Count > 0 Then   'jan 2022 changed from a straight index
                ' Only the first TemplateQueryRs is kept, stored in the shared gResponseNode.
                gResponseNode = outputXMLList.Item(0)
                ' Convert.ToInt32 throws on a non-numeric status, which lands in the catch below.
                ' Negative codes skip the walk.
                If Convert.ToInt32(gStatusCode) >= 0 Then

                    ' An XPath starting with "//" searches the whole document, not only below
                    ' gResponseNode, so every TemplateRet element in the response is collected.
                    Dim nodeList As XmlNodeList = gResponseNode.SelectNodes("//TemplateRet")

                    For x As Integer = 0 To nodeList.Count - 1
                        Dim node As XmlNode = nodeList.Item(x)
                        WalkTemplateRet(node)
                    Next
                End If
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing Template Table." & ex.Message, gMyName)

            NewError(TableNameQB, "WalkTemplateQueryRs", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds one Template from a TemplateRet node by copying each child element's text when that
    ''' child is present. Fields whose elements are missing are not assigned and keep the Template's
    ''' initial values; the writers later omit any that compare equal to "". UserData is not read
    ''' here.
    ''' </summary>
    Private Sub WalkTemplateRet(ByVal TemplateRet As XmlNode)
        Try

            ' A Nothing node adds no record and raises no error.
            If TemplateRet Is Nothing Then
                Return
            End If

            Dim LS As New Template
            With LS

                ' Each child is looked up twice, once to test it and once to read it. Only direct
                ' children match "./", so nested elements with the same name are ignored.
                If TemplateRet.SelectSingleNode("./ListID") IsNot Nothing Then
                    .ListID = TemplateRet.SelectSingleNode("./ListID").InnerText
                End If

                'Time created.
                If TemplateRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then
                    .TimeCreated = TemplateRet.SelectSingleNode("./TimeCreated").InnerText
                End If

                'Last Time modified.
                If TemplateRet.SelectSingleNode("./TimeModified") IsNot Nothing Then
                    .TimeModified = TemplateRet.SelectSingleNode("./TimeModified").InnerText
                End If

                'Edit sequence.
                If TemplateRet.SelectSingleNode("./EditSequence") IsNot Nothing Then
                    .EditSequence = TemplateRet.SelectSingleNode("./EditSequence").InnerText
                End If

                If TemplateRet.SelectSingleNode("./Name") IsNot Nothing Then
                    .Name = TemplateRet.SelectSingleNode("./Name").InnerText
                End If

                If TemplateRet.SelectSingleNode("./IsActive") IsNot Nothing Then
                    .IsActive = TemplateRet.SelectSingleNode("./IsActive").InnerText
                End If

                If TemplateRet.SelectSingleNode("./TemplateType") IsNot Nothing Then
                    .TemplateType = TemplateRet.SelectSingleNode("./TemplateType").InnerText
                End If

            End With

            ' The record is added only after every field is read, so an exception part-way through
            ' drops this template alone, and the caller's loop continues with the next node.
            templateList.Add(LS)
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gAppName)
            NewError(TableNameQB, "WalkTemplateRet", ex.Message)
        End Try
    End Sub
#End Region

End Class
