' Mirrors QuickBooks custom-field definitions (DataExtDef records) into a relational database, and
' can push pending database changes back to QuickBooks. The read path sends a query through shared
' helpers that leave the reply in gResponse and its status in gStatusCode and gStatusMessage.
' WalkDataExtDefQueryRs then parses the reply into dataExtDefList, and SendResponseToDatabase
' writes that list using the routine for the configured database type. UpdateQB loads rows marked
' update, add or delete from the database and sends one QuickBooks request per row. The global
' gCancel flag is checked between steps, and the in-memory list also answers positional
' custom-field lookups.
Imports Enumerations
Imports System.Xml
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client

Public Class DataExtDefs

    ''' <summary>
    ''' Working set of definitions shared by every method here. Populate, RefreshFromQB and UpdateQB
    ''' each start with a new list, the walk routines append to it, and the populate routines and
    ''' position lookups read it.
    ''' </summary>
    Public dataExtDefList As New List(Of DataExtDef)
    Public Const TableNameQB = "DataExtDef"
    Public Const TableNameDB = "dataextdef"
    Public Const EnumTableName = qbTableName.DataExtDef
    Public Const InsertAllows = False
    Public Const UpdateAllows = False
    Public Const DeleteAllows = False
    Public Const FullPopulate = True

    Public Event StatusEvent(_Status As String)
    Public Event RecordEvent(_CountSent As Integer, _CountTotal As Integer)
    Public Event CancelEvent()


#Region "Public Methods"

    ''' <summary>
    ''' Queries QuickBooks and parses the reply into dataExtDefList, but never writes to the
    ''' database. It returns True only when the status code is "0" and no cancel was requested. The
    ''' list it leaves is what GetCustomFieldPosition and GetCustomFieldNameByPosition search.
    ''' </summary>
    Public Function Populate() As Boolean 'CurrencyRef
        Try
            glog.LogEntry(gInfo, "DataExtDef Currency Table.", gMyName)

            gRecordSent = 0
            dataExtDefList = New List(Of DataExtDef)

            RaiseEvent StatusEvent("Querying QuickBooks")
            ' gCancel is checked before and after the QuickBooks round-trip. Each time it is set,
            ' CancelEvent is raised and False is returned, so listeners see the cancel before the
            ' method ends.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            SendRequestToQB(TableNameQB, EnumTableName)
            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' An empty gResponse is treated as a failed request and is logged with whatever
            ' gStatusMessage currently holds.
            If gResponse = "" Then
                glog.LogEntry(gError, "DataExtDef: " & gStatusMessage, gMyName)
                Return False
            End If

            ' GetAttributes has to run before the checks below, because they read the gStatusCode
            ' and gStatusMessage it sets for this table.
            GetAttributes(TableNameQB)

            If gStatusCode = "0" Then
                WalkDataExtDefQueryRs()

                RaiseEvent StatusEvent("Sending records to database")

                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                Return True

            ElseIf gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                ' The no-match reply is found by comparing the exact message text. It is logged as
                ' a warning rather than an error, but the method still returns False.
                glog.LogEntry(gWarning, "DataExtDef is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
                Return False

            Else
                glog.LogEntry(gError, "Error Populating DataExtDef Table. " & gStatusMessage, gMyName)
                Return False
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating DataExtDef  Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error Populating DataExtDef  Table. ", ex.Message)

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the 1-based position of a named definition among the definitions that apply to
    ''' _TableNameQB, in list order, or -1 when there is no match or an exception occurs. For
    ''' example, with entries A "Customer:", B "Item:Customer:" and C "Customer:Vendor:" and the
    ''' table "Customer", B is skipped, A is position 1 and C is position 2.
    ''' </summary>
    Public Function GetCustomFieldPosition(_CustomFieldName As String, _TableNameQB As String) As Long 'Customer
        Try
            Dim customFieldPos As Long = 1
            ' VB's And does not short-circuit, so both Contains calls below run for every item.
            ' Any definition whose AssignToObject text contains "Item" is counted only when
            ' _TableNameQB is exactly "Item".
            For Each item In dataExtDefList
                    'the reason for that is because the DataExtDef object that is returned for the Item table is not restricted in DataExtDef.AssignToObject like the one returned by the Employee table. The DataExtDef.AssignToObject for Item contains all possible tables (because Item in QB allows all the possible tables).
                    If _TableNameQB <> "Item" And item.AssignToObject.Contains("Item") Then
                        Continue For
                    End If
                    ' The match is a substring test on the colon-joined AssignToObject text. The
                    ' counter advances only for definitions that pass, so skipped definitions
                    ' never consume a position.
                    If item.AssignToObject.Contains(_TableNameQB) Then
                        If item.DataExtName = _CustomFieldName Then
                            Return customFieldPos
                        End If
                        customFieldPos = customFieldPos + 1
                    End If
            Next
                ' A miss returns -1. Because positions start at 1, a result of 0 never occurs.
                Return -1
        Catch ex As Exception
            glog.LogEntry(gError, "GetCustomFieldPosition" & ex.Message, gMyName)
            NewError(TableNameQB, "GetCustomFieldPosition", ex.Message)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Inverse of GetCustomFieldPosition: it walks the list with the same skip and match rules and
    ''' returns the DataExtName at the given 1-based position. A position below 1 or past the last
    ''' matching definition returns "".
    ''' </summary>
    Public Function GetCustomFieldNameByPosition(_CustomFieldPosition As Long, _TableNameQB As String) As String 'Customer
        Try
            Dim customFieldPos As Long = 1
            For Each item In dataExtDefList
                    'the reason for that is because the DataExtDef object that is returned for the Item table is not restricted in DataExtDef.AssignToObject like the one returned by the Employee table. The DataExtDef.AssignToObject for Item contains all possible tables (because Item in QB allows all the possible tables).
                    If Not _TableNameQB = "Item" And item.AssignToObject.Contains("Item") Then
                        Continue For
                    End If

                    If item.AssignToObject.Contains(_TableNameQB) Then
                        ' The counter is compared before it advances. Position 1 therefore returns
                        ' the first matching definition.
                        If customFieldPos = _CustomFieldPosition Then
                            Return item.DataExtName
                        End If
                        customFieldPos = customFieldPos + 1
                    End If
            Next
            Return ""

        Catch ex As System.Exception
            glog.LogEntry(gError, "GetCustomFieldNameByPosition" & ex.Message, gMyName)
            NewError(TableNameQB, "GetCustomFieldNameByPosition", ex.Message)
            Return ""
        End Try
    End Function

#End Region

#Region "Refresh and Update"

    ''' <summary>
    ''' Full refresh: counts the records, queries QuickBooks, parses the reply and rewrites the
    ''' database table from dataExtDefList. Every outcome other than a completed write returns
    ''' False.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Refreshing DataExtDef Table.", gMyName)
            RaiseEvent StatusEvent("Refreshing DataExtDef Table.")

            gRecordSent = 0
            dataExtDefList = New List(Of DataExtDef)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' GetRecordCountFullPopulateTables leaves the count as a string in gRetCount. A count
            ' of "0" skips the query and goes straight to the status-message checks below.
            GetRecordCountFullPopulateTables(TableNameQB, EnumTableName)
            If gRetCount <> "0" Then

                RaiseEvent StatusEvent("Querying QuickBooks")
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Uses the refresh variant of the request sender rather than the SendRequestToQB
                ' that Populate uses.
                SendRequestToQB_RefreshOperation(TableNameQB, EnumTableName)
                RaiseEvent StatusEvent("QuickBooks Queried")

                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                If gResponse = "" Then
                    glog.LogEntry(gError, "DataExtDef: " & gStatusMessage, gMyName)
                    Return False
                End If

                GetAttributes(TableNameQB)

                If gStatusCode = "0" Then
                    ' TraceRefreshSave runs on the raw reply before parsing.
                    TraceRefreshSave(TableNameQB)
                    WalkDataExtDefQueryRs()

                    RaiseEvent StatusEvent("Sending records to database")

                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' Writes the parsed list through the database-specific routine. Those routines
                    ' clear the table first and raise CancelEvent themselves when gCancel is set
                    ' mid-write.
                    SendResponseToDatabase()

                    ' A cancel during the write returns False without raising CancelEvent again,
                    ' because the populate routine already raised it.
                    If gCancel Then
                        Return False
                    End If
                    Return True
                End If
            End If

            ' Reached when the record count was "0" or the status code was not "0". The two
            ' no-match texts are compared exactly and logged as information; anything else is
            ' logged as an error.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "DataExtDef table records haven't changed since the last populate or refresh ran to the database.", gMyName)
                Return False

            ElseIf gStatusMessage = "DataExtDef table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName)
                Return False
            Else
                glog.LogEntry(gError, "Error Refreshing DataExtDef table. " & gStatusMessage, gMyName)
                Return False
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing DataExtDef table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error Refreshing ", ex.Message)

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends database-side changes to QuickBooks. Rows marked for update, add and delete are loaded
    ''' into dataExtDefList, then each row gets one request in list order. Individual row failures
    ''' are logged and skipped, so the method returns True unless it is cancelled or the loading
    ''' phase throws.
    ''' </summary>
    Public Function UpdateQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Updating to QuickBooks. DataExtDef table.", gMyName)
            RaiseEvent StatusEvent("Updating to QuickBooks. DataExtDef table.")

            gRecordSent = 0
            ' Request IDs start at 1 and go up once per row, whether or not that row succeeds.
            ' With three rows where the second throws, the IDs are still 1, 2 and 3.
            Dim _requestID = 1

            'Create new XML update template in response string
            gResponseXmlList = New List(Of Tuple(Of String, String))
            ' The request and response lists pair a record key with the XML sent and received.
            ' They are reset so that TraceUpdateSave sees only this run's traffic.
            gRequestXmlList = New List(Of Tuple(Of String, String))

            dataExtDefList = New List(Of DataExtDef)

            ' The rows marked update, then add, then delete, one reader at a time.
            For Each getRecords As Func(Of String, Object) In New Func(Of String, Object)() {AddressOf GetDataRecordsToUpdateByTableName, AddressOf GetDataRecordsToAddByTableName, AddressOf GetDataRecordsToDeleteByTableName}
            ' dataReaderObject is a shared reader. Each one is closed before the next is opened,
            ' and the outer Catch closes it if an exception leaves it open.
            dataReaderObject = getRecords(TableNameDB)
            If dataReaderObject IsNot Nothing Then
                While dataReaderObject.Read
                    Dim currentDataExtDef = New DataExtDef()
                    currentDataExtDef.SetDataFromDB(dataReaderObject)
                    dataExtDefList.Add(currentDataExtDef)
                End While
                dataReaderObject.Close()
            End If
            Next


            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The expected counts come from the table entry keyed by gCurrentTableNameDB, not
            ' TableNameDB. The delete and add routines report progress against these counts.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount

                ' Because For Each captured the list object at the start, the loop keeps walking
                ' the original rows even when AddRecords assigns a new list to dataExtDefList.
                ' Rows run in load order: updates, then adds, then deletes.
                For Each tempDataExtDef In dataExtDefList
                    Try
                        If tempDataExtDef.Operation = "delete" Then 'Always delete prior to adding.
                            DeleteRecords(tempDataExtDef)
                        End If

                        If tempDataExtDef.Operation = "add" Then
                            AddRecords(tempDataExtDef, _requestID)
                        End If

                        If tempDataExtDef.Operation = "update" Then
                            ModRecords(tempDataExtDef, _requestID)
                        End If

                        ' The ID is also incremented in the Catch, so a failed row never reuses an
                        ' ID for the next request.
                        _requestID = _requestID + 1
                    Catch ex As Exception
                        _requestID = _requestID + 1
                        glog.LogEntry(gError, "Error Updating QuickBooks DataExtDef table. " & "DataExtID:" & tempDataExtDef.DataExtID & ". " & ex.Message, gMyName)
                        NewError(TableNameQB, "UpdateQB", "Error Updating QuickBooks DataExtDef table. " & "DataExtID:" & tempDataExtDef.DataExtID & ". " & ex.Message)
                        Continue For
                    End Try
                    ' Cancel is checked after each row. Requests already sent are not rolled back,
                    ' and TraceUpdateSave is skipped.
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                Next

                ' Saves the request and response pairs collected by the delete, add and modify
                ' routines.
                TraceUpdateSave(TableNameQB)

            Return True

        Catch ex As Exception
            ' The reader may still be open if an exception hit during loading, so it is closed
            ' here before logging.
            If dataReaderObject IsNot Nothing AndAlso Not dataReaderObject.IsClosed Then dataReaderObject.Close()
            glog.LogEntry(gError, "Error Updating QuickBooks DataExtDef table. " & ex.Message, gMyName)
            NewError(TableNameQB, "UpdateQB", ex.Message)

            Return False
        End Try
    End Function

#Region "Delete, Add, and Mod records"
    ''' <summary>
    ''' Deletes one definition in QuickBooks and, when gRefreshDatabase is set, also deletes its
    ''' database row. Failures are reported through NewError and the log rather than thrown.
    ''' </summary>
    Private Sub DeleteRecords(_tempDataExtDef As DataExtDef)
        Try
            RaiseEvent StatusEvent("Deleting records from QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return
            End If

            ' The QuickBooks delete is addressed by DataExtName, while the trace lists and the
            ' database delete use DataExtID.
            DeleteDataExtDefRecordFromQB(_tempDataExtDef.DataExtName)
            gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempDataExtDef.DataExtID, gXmlBuilder.GetXmlRequest))
            gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempDataExtDef.DataExtID, gResponse & gResponseQBError))

            ' A status code of "0" counts as success. gRecordDeleted is a global that is not reset
            ' here, so it accumulates across calls and is reported against gRecordDeleteCount.
            If (gStatusCode = "0") Then 'ok
                gRecordDeleted = gRecordDeleted + 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempDataExtDef.DataExtID, gMyName)
                ' With gRefreshDatabase off, QuickBooks changes but the database row remains and
                ' only a warning is logged.
                If gRefreshDatabase = True Then
                    DeleteDataExtDefRecordFromDB(TableNameDB, _tempDataExtDef.DataExtID)
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempDataExtDef.DataExtID, gMyName)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                End If
            Else
                ' gIDKEYUpdating is passed to NewError to tag which record was being updated when
                ' QuickBooks rejected the delete.
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: DataExtDef. Record: " & _tempDataExtDef.DataExtID & ". " & gStatusMessage, gMyName)
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. DataExtDef table. " & "DataExtID:" & _tempDataExtDef.DataExtID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Validates one definition, sends an add request under the given request ID and, on success
    ''' with gRefreshDatabase set, replaces the database copy with what QuickBooks returned.
    ''' </summary>
    Private Sub AddRecords(_tempDataExtDef As DataExtDef, _requestID As Integer) 'As DataExtDef
        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return
            End If

            Dim _errorString = "" 'CheckBeforeSend returns a description if error.
            ' CheckBeforeSend_AddRq returns "" when the definition is valid. Any other text is
            ' treated as the error description, and no request is sent.
            _errorString = _tempDataExtDef.CheckBeforeSend_AddRq()

            If _errorString = "" Then
                'Create new update template in response string
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                ' Header, body and footer are written into gXmlBuilder in this order to form one
                ' add request, which NewSendRequest then sends.
                _tempDataExtDef.BuildXml_AddRq()
                BuildXmlTableFooterAddRq(TableNameQB)

                'Send new update
                gResponse = gXmlBuilder.NewSendRequest()
                ' GetAttributesFromAddRs sets gStatusSeverity from the add reply. The success
                ' check below depends on it.
                GetAttributesFromAddRs(TableNameQB)

                ' Add traffic is keyed by DataExtName, whereas the modify and delete routines key
                ' by DataExtID.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempDataExtDef.DataExtName, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempDataExtDef.DataExtName, gResponse & gResponseQBError))

                ' Success requires a non-empty reply whose severity is not "Error". An empty reply
                ' with another severity takes the else branch but reports nothing.
                If gStatusSeverity <> "Error" And gResponse <> "" Then 'ok

                        gRecordAdded = gRecordAdded + 1
                        RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)

                    If gRefreshDatabase = True Then
                        DeleteDataExtDefRecordFromDB(TableNameDB, _tempDataExtDef.DataExtID) 'Delete the database row the definition came from; the added definition is written in its place below.
                        ' The list is replaced so that the walk below holds only the definition
                        ' parsed from this add reply, and SendResponseToDatabase writes just that.
                        dataExtDefList = New List(Of DataExtDef)

                        ' Load DB record with added data we just got back from the QB add request. This memory object will get stored in the database in SendResponseToDatabase later.
                        WalkDataExtDefQueryRs(gResponse, True)

                        SendResponseToDatabase()

                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                    End If

                Else
                    If gStatusSeverity = "Error" Then
                        NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                        glog.LogEntry(gError, "Error adding record. Table: DataExtDef. " & gStatusMessage, gMyName)
                        RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                    End If
                End If

            Else
                ' No request was built for this row, so the request logged is whatever gXmlBuilder
                ' last held, and the response slot holds the validation error.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempDataExtDef.DataExtName, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempDataExtDef.DataExtName, _errorString))
                glog.LogEntry(gError, "DataExtDef table. DataExtName: " & _tempDataExtDef.DataExtName & ". " & "Error . " & _errorString, gMyName)
                NewError(TableNameQB, "AddRecords", _errorString, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. DataExtDef table. " & "DataExtID:" & _tempDataExtDef.DataExtID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Validates one definition and sends a modify request under the given request ID. The reply is
    ''' only stored for tracing; no status is parsed and the database is not refreshed here.
    ''' </summary>
    Private Sub ModRecords(_tempDataExtDef As DataExtDef, _requestID As Integer)
        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return
            End If

            Dim _result = ""
            Dim _errorString = "" 'CheckBeforeSend returns a description if error.
            ' An empty string from CheckBeforeSend_ModRq means the definition is valid; any other
            ' text stops the send and is logged as the error.
            _errorString = _tempDataExtDef.CheckBeforeSend_ModRq()

            If _errorString = "" Then
                'Create new update template in response string
                BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                _tempDataExtDef.BuildXml_ModRq()
                BuildXmlTableFooterModRq(TableNameQB)

                'Send new update
                _result = gXmlBuilder.NewSendRequest()
                ' The raw reply goes into the response list as-is, without appending
                ' gResponseQBError as the add and delete routines do.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempDataExtDef.DataExtID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempDataExtDef.DataExtID, _result))
            Else
                ' As in AddRecords, the logged request here is whatever gXmlBuilder last built,
                ' because this row never built one.
                gRequestXmlList.Add(Tuple.Create(Of String, String)(_tempDataExtDef.DataExtID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(Of String, String)(_tempDataExtDef.DataExtID, _errorString))
                glog.LogEntry(gError, "DataExtDef table. DataExtID: " & _tempDataExtDef.DataExtID & ". " & "Error . " & _errorString, gMyName)
                NewError(TableNameQB, "ModRecords", _errorString, gIDKEYUpdating)
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. DataExtDef table. " & "DataExtID:" & _tempDataExtDef.DataExtID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub
#End Region

#End Region

#Region "Private Populate/Refresh Sub"
    ''' <summary>
    ''' SQL Server and LocalDB share one path. Any other DbType writes nothing. Errors here are
    ''' logged and passed to NewError.
    ''' </summary>
    Private Sub SendResponseToDatabase() 'Common routine that most QB tables will use.
        ' SQLServer and Azure both use SQLServerPopulate. Access, MySql and Oracle each have their
        ' own routine, and any other DbType writes nothing.
        Try
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    AccessPopulate()
                Case DatabaseType.SQLServer
                    SQLServerPopulate()
                Case DatabaseType.Azure
                    SQLServerPopulate()
                Case DatabaseType.MySql
                    MySQLServerPopulate()
                Case DatabaseType.Oracle
                    OraclePopulate()
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending DataExtDef Response to database. " & ex.Message, gMyName)
            NewError(TableNameQB, "SendResponseToDatabase", ex.Message, "")
        End Try
    End Sub
    ''' <summary>
    ''' Clears the dataextdef table, then inserts one row per entry in dataExtDefList through the
    ''' Access connection. A failing row is logged and skipped, and the loop continues with the next
    ''' one.
    ''' </summary>
    Private Sub AccessPopulate()
        Dim _sqlstmt = ""
        Dim _values = ""
        Dim _columns = ""
        Dim _name = ""
        Dim _rownumber = 0

        ' The table is cleared before any insert. A cancel or failures later in the loop can
        ' therefore leave it partly filled or empty.
        DeleteRecordFromDB(TableNameDB, True)

        For Each _tempDataExtDef In dataExtDefList
            Try
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return
                End If

                gRecordSent = gRecordSent + 1
                _sqlstmt = ""
                RaiseEvent StatusEvent("Sending to database: DataExtDef")
                ' Progress is reported against gtotalRecord, a total set outside this class.
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                _columns = ""
                _values = ""
                _sqlstmt = "INSERT INTO dataextdef ( "
                ' A new command is created for each row, so parameters from one row never carry
                ' over to the next.
                commandAccess = New OleDb.OleDbCommand
                _rownumber = _rownumber + 1

                With commandAccess : .Parameters.Clear()
                    ' An empty DataExtID is replaced by the 1-based row number. The ID is
                    ' therefore never empty, and DataExtID is always the first column, with no
                    ' leading comma.
                    If (_tempDataExtDef.DataExtID = "") Then _tempDataExtDef.DataExtID = _rownumber
                    ' Only non-empty fields become columns. A definition with just an ID and a
                    ' name produces "INSERT INTO dataextdef ( DataExtID,DataExtName ) VALUES (
                    ' @DataExtID,@DataExtName )". Parameters are added in column order because
                    ' OleDb binds them by position.
                    If _tempDataExtDef.DataExtID <> "" Then .Parameters.AddWithValue("@DataExtID", _tempDataExtDef.DataExtID) : _columns = _columns & "DataExtID" : _values = _values & "@DataExtID"
                    If _tempDataExtDef.OwnerID <> "" Then .Parameters.AddWithValue("@OwnerID", _tempDataExtDef.OwnerID) : _columns = _columns & "," & "OwnerID" : _values = _values & "," & "@OwnerID"
                    If _tempDataExtDef.DataExtName <> "" Then .Parameters.AddWithValue("@DataExtName", _tempDataExtDef.DataExtName) : _columns = _columns & "," & "DataExtName" : _values = _values & "," & "@DataExtName"
                    If _tempDataExtDef.DataExtType <> "" Then .Parameters.AddWithValue("@DataExtType", _tempDataExtDef.DataExtType) : _columns = _columns & "," & "DataExtType" : _values = _values & "," & "@DataExtType"
                    If _tempDataExtDef.AssignToObject <> "" Then .Parameters.AddWithValue("@AssignToObject", _tempDataExtDef.AssignToObject) : _columns = _columns & "," & "AssignToObject" : _values = _values & "," & "@AssignToObject"
                    If _tempDataExtDef.RemoveFromObject <> "" Then .Parameters.AddWithValue("@RemoveFromObject", _tempDataExtDef.RemoveFromObject) : _columns = _columns & "," & "RemoveFromObject" : _values = _values & "," & "@RemoveFromObject"
                    ' Convert.ToBoolean accepts "true" or "false" in any case. Any other text
                    ' throws, and the Catch below skips the whole row.
                    If _tempDataExtDef.DataExtListRequire <> "" Then .Parameters.AddWithValue("@DataExtListRequire", Convert.ToBoolean(_tempDataExtDef.DataExtListRequire)) : _columns = _columns & "," & "DataExtListRequire" : _values = _values & "," & "@DataExtListRequire"
                    If _tempDataExtDef.DataExtTxnRequire <> "" Then .Parameters.AddWithValue("@DataExtTxnRequire", Convert.ToBoolean(_tempDataExtDef.DataExtTxnRequire)) : _columns = _columns & "," & "DataExtTxnRequire" : _values = _values & "," & "@DataExtTxnRequire"
                    If _tempDataExtDef.DataExtFormatString <> "" Then .Parameters.AddWithValue("@DataExtFormatString", _tempDataExtDef.DataExtFormatString) : _columns = _columns & "," & "DataExtFormatString" : _values = _values & "," & "@DataExtFormatString"

                    'Add new row.
                    _sqlstmt = _sqlstmt & _columns & " ) VALUES ( " & _values & " )"
                    .Connection = oConnAccess
                    .CommandType = CommandType.Text
                    .CommandText = _sqlstmt

                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsAdded = gRowsAdded + 1
                End With
            Catch ex As Exception
                ' The log entry includes the partly or fully built statement, which shows which
                ' columns the failed row had.
                glog.LogEntry(gError, "Error Populating Access db. DataExtID:" & _tempDataExtDef.DataExtID & ". " & _sqlstmt & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Access", ex.Message)
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Same steps as AccessPopulate, run through SqlClient and oConnSQL. Both the SQLServer and
    ''' Azure database types use it.
    ''' </summary>
    Private Sub SQLServerPopulate()
        Dim _sqlstmt = ""
        Dim _values = ""
        Dim _columns = ""
        Dim _name = ""
        Dim _rownumber = 0

        DeleteRecordFromDB(TableNameDB, True)

        For Each _tempDataExtDef In dataExtDefList
            Try
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return
                End If

                gRecordSent = gRecordSent + 1
                _sqlstmt = ""
                RaiseEvent StatusEvent("Sending to database: DataExtDef")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                _columns = ""
                _values = ""
                _sqlstmt = "INSERT INTO dataextdef ( "
                commandSQL = New SqlClient.SqlCommand
                _rownumber = _rownumber + 1

                With commandSQL : .Parameters.Clear()
                    ' The empty-ID fallback keeps DataExtID first, so the comma-prefixed columns
                    ' that follow always line up.
                    If (_tempDataExtDef.DataExtID = "") Then _tempDataExtDef.DataExtID = _rownumber
                    If _tempDataExtDef.DataExtID <> "" Then .Parameters.AddWithValue("@DataExtID", _tempDataExtDef.DataExtID) : _columns = _columns & "DataExtID" : _values = _values & "@DataExtID"
                    If _tempDataExtDef.OwnerID <> "" Then .Parameters.AddWithValue("@OwnerID", _tempDataExtDef.OwnerID) : _columns = _columns & "," & "OwnerID" : _values = _values & "," & "@OwnerID"
                    If _tempDataExtDef.DataExtName <> "" Then .Parameters.AddWithValue("@DataExtName", _tempDataExtDef.DataExtName) : _columns = _columns & "," & "DataExtName" : _values = _values & "," & "@DataExtName"
                    If _tempDataExtDef.DataExtType <> "" Then .Parameters.AddWithValue("@DataExtType", _tempDataExtDef.DataExtType) : _columns = _columns & "," & "DataExtType" : _values = _values & "," & "@DataExtType"
                    If _tempDataExtDef.AssignToObject <> "" Then .Parameters.AddWithValue("@AssignToObject", _tempDataExtDef.AssignToObject) : _columns = _columns & "," & "AssignToObject" : _values = _values & "," & "@AssignToObject"
                    If _tempDataExtDef.RemoveFromObject <> "" Then .Parameters.AddWithValue("@RemoveFromObject", _tempDataExtDef.RemoveFromObject) : _columns = _columns & "," & "RemoveFromObject" : _values = _values & "," & "@RemoveFromObject"
                    If _tempDataExtDef.DataExtListRequire <> "" Then .Parameters.AddWithValue("@DataExtListRequire", Convert.ToBoolean(_tempDataExtDef.DataExtListRequire)) : _columns = _columns & "," & "DataExtListRequire" : _values = _values & "," & "@DataExtListRequire"
                    If _tempDataExtDef.DataExtTxnRequire <> "" Then .Parameters.AddWithValue("@DataExtTxnRequire", Convert.ToBoolean(_tempDataExtDef.DataExtTxnRequire)) : _columns = _columns & "," & "DataExtTxnRequire" : _values = _values & "," & "@DataExtTxnRequire"
                    If _tempDataExtDef.DataExtFormatString <> "" Then .Parameters.AddWithValue("@DataExtFormatString", _tempDataExtDef.DataExtFormatString) : _columns = _columns & "," & "DataExtFormatString" : _values = _values & "," & "@DataExtFormatString"

                    'Add new row.
                    _sqlstmt = _sqlstmt & _columns & " ) VALUES ( " & _values & " )"
                    .Connection = oConnSQL
                    .CommandType = CommandType.Text
                    .CommandText = _sqlstmt

                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsAdded = gRowsAdded + 1
                End With
            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating Sql server db. DataExtID:" & _tempDataExtDef.DataExtID & ". " & _sqlstmt & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Sql server db", ex.Message)
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Same steps as AccessPopulate, run through the MySQL client and oConnMySQL with @-named
    ''' parameters.
    ''' </summary>
    Private Sub MySQLServerPopulate()
        Dim _sqlstmt = ""
        Dim _values = ""
        Dim _columns = ""
        Dim _name = ""
        Dim _rownumber = 0

        DeleteRecordFromDB(TableNameDB, True)

        For Each _tempDataExtDef In dataExtDefList
            Try
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return
                End If

                gRecordSent = gRecordSent + 1
                _sqlstmt = ""
                RaiseEvent StatusEvent("Sending to database: DataExtDef")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                _columns = ""
                _values = ""
                _sqlstmt = "INSERT INTO dataextdef ( "
                commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                _rownumber = _rownumber + 1

                With commandMySQL : .Parameters.Clear()
                    ' The row-number fallback guarantees a DataExtID and keeps the column and
                    ' value lists aligned.
                    If (_tempDataExtDef.DataExtID = "") Then _tempDataExtDef.DataExtID = _rownumber
                    If _tempDataExtDef.DataExtID <> "" Then .Parameters.AddWithValue("@DataExtID", _tempDataExtDef.DataExtID) : _columns = _columns & "DataExtID" : _values = _values & "@DataExtID"
                    If _tempDataExtDef.OwnerID <> "" Then .Parameters.AddWithValue("@OwnerID", _tempDataExtDef.OwnerID) : _columns = _columns & "," & "OwnerID" : _values = _values & "," & "@OwnerID"
                    If _tempDataExtDef.DataExtName <> "" Then .Parameters.AddWithValue("@DataExtName", _tempDataExtDef.DataExtName) : _columns = _columns & "," & "DataExtName" : _values = _values & "," & "@DataExtName"
                    If _tempDataExtDef.DataExtType <> "" Then .Parameters.AddWithValue("@DataExtType", _tempDataExtDef.DataExtType) : _columns = _columns & "," & "DataExtType" : _values = _values & "," & "@DataExtType"
                    If _tempDataExtDef.AssignToObject <> "" Then .Parameters.AddWithValue("@AssignToObject", _tempDataExtDef.AssignToObject) : _columns = _columns & "," & "AssignToObject" : _values = _values & "," & "@AssignToObject"
                    If _tempDataExtDef.RemoveFromObject <> "" Then .Parameters.AddWithValue("@RemoveFromObject", _tempDataExtDef.RemoveFromObject) : _columns = _columns & "," & "RemoveFromObject" : _values = _values & "," & "@RemoveFromObject"
                    If _tempDataExtDef.DataExtListRequire <> "" Then .Parameters.AddWithValue("@DataExtListRequire", Convert.ToBoolean(_tempDataExtDef.DataExtListRequire)) : _columns = _columns & "," & "DataExtListRequire" : _values = _values & "," & "@DataExtListRequire"
                    If _tempDataExtDef.DataExtTxnRequire <> "" Then .Parameters.AddWithValue("@DataExtTxnRequire", Convert.ToBoolean(_tempDataExtDef.DataExtTxnRequire)) : _columns = _columns & "," & "DataExtTxnRequire" : _values = _values & "," & "@DataExtTxnRequire"
                    If _tempDataExtDef.DataExtFormatString <> "" Then .Parameters.AddWithValue("@DataExtFormatString", _tempDataExtDef.DataExtFormatString) : _columns = _columns & "," & "DataExtFormatString" : _values = _values & "," & "@DataExtFormatString"

                    'Add new row.
                    _sqlstmt = _sqlstmt & _columns & " ) VALUES ( " & _values & " )"
                    .Connection = oConnMySQL
                    .CommandType = CommandType.Text
                    .CommandText = _sqlstmt

                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsAdded = gRowsAdded + 1
                End With
            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating MySQL server db. DataExtID:" & _tempDataExtDef.DataExtID & ". " & _sqlstmt & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message)
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Same steps as the other populate routines, but with Oracle ":name" placeholders and
    ''' OracleParameter objects. Columns and parameters are added in the same order, which matters
    ''' because OracleCommand binds by position unless BindByName is set.
    ''' </summary>
    Private Sub OraclePopulate()
        Dim _sqlstmt = ""
        Dim _values = ""
        Dim _columns = ""
        Dim _name = ""
        Dim _rownumber = 0

        DeleteRecordFromDB(TableNameDB, True)

        For Each _tempDataExtDef In dataExtDefList
            Try
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    Return
                End If

                gRecordSent = gRecordSent + 1
                _sqlstmt = ""
                RaiseEvent StatusEvent("Sending to database: DataExtDef")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                _columns = ""
                _values = ""
                _sqlstmt = "INSERT INTO dataextdef ( "
                commandOracle = New OracleCommand
                _rownumber = _rownumber + 1

                With commandOracle : .Parameters.Clear()
                    If (_tempDataExtDef.DataExtID = "") Then _tempDataExtDef.DataExtID = _rownumber
                    If _tempDataExtDef.DataExtID <> "" Then .Parameters.Add(New OracleParameter("DataExtID", _tempDataExtDef.DataExtID)) : _columns = _columns & "DataExtID" : _values = _values & ":DataExtID"
                    If _tempDataExtDef.OwnerID <> "" Then .Parameters.Add(New OracleParameter("OwnerID", _tempDataExtDef.OwnerID)) : _columns = _columns & "," & "OwnerID" : _values = _values & "," & ":OwnerID"
                    If _tempDataExtDef.DataExtName <> "" Then .Parameters.Add(New OracleParameter("DataExtName", _tempDataExtDef.DataExtName)) : _columns = _columns & "," & "DataExtName" : _values = _values & "," & ":DataExtName"
                    If _tempDataExtDef.DataExtType <> "" Then .Parameters.Add(New OracleParameter("DataExtType", _tempDataExtDef.DataExtType)) : _columns = _columns & "," & "DataExtType" : _values = _values & "," & ":DataExtType"
                    If _tempDataExtDef.AssignToObject <> "" Then .Parameters.Add(New OracleParameter("AssignToObject", _tempDataExtDef.AssignToObject)) : _columns = _columns & "," & "AssignToObject" : _values = _values & "," & ":AssignToObject"
                    If _tempDataExtDef.RemoveFromObject <> "" Then .Parameters.Add(New OracleParameter("RemoveFromObject", _tempDataExtDef.RemoveFromObject)) : _columns = _columns & "," & "RemoveFromObject" : _values = _values & "," & ":RemoveFromObject"
                    ' Unlike the other databases, the two Require flags are passed as their raw
                    ' strings rather than converted to Boolean.
                    If _tempDataExtDef.DataExtListRequire <> "" Then .Parameters.Add(New OracleParameter("DataExtListRequire", _tempDataExtDef.DataExtListRequire)) : _columns = _columns & "," & "DataExtListRequire" : _values = _values & "," & ":DataExtListRequire"
                    If _tempDataExtDef.DataExtTxnRequire <> "" Then .Parameters.Add(New OracleParameter("DataExtTxnRequire", _tempDataExtDef.DataExtTxnRequire)) : _columns = _columns & "," & "DataExtTxnRequire" : _values = _values & "," & ":DataExtTxnRequire"
                    If _tempDataExtDef.DataExtFormatString <> "" Then .Parameters.Add(New OracleParameter("DataExtFormatString", _tempDataExtDef.DataExtFormatString)) : _columns = _columns & "," & "DataExtFormatString" : _values = _values & "," & ":DataExtFormatString"

                    'Add new row.
                    _sqlstmt = _sqlstmt & _columns & " ) VALUES ( " & _values & " )"
                    .Connection = oConnOracle
                    .CommandType = CommandType.Text
                    .CommandText = _sqlstmt

                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsAdded = gRowsAdded + 1
                End With
            Catch ex As Exception
                glog.LogEntry(gError, "Error Populating Oracle  db. DataExtID:" & _tempDataExtDef.DataExtID & ". " & _sqlstmt & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Oracle  db", ex.Message)
            End Try
        Next
    End Sub

#End Region

#Region "Walk Functions"

    ''' <summary>
    ''' Parses a DataExtDef reply and appends one definition to dataExtDefList per DataExtDefRet
    ''' found. With no _Response it reads gResponse. The flags choose the add, modify or query
    ''' response element, and callers must clear the list beforehand if they want only this reply.
    ''' </summary>
    Private Sub WalkDataExtDefQueryRs(Optional _Response As String = "", Optional _AddRs As Boolean = False, Optional _ModRs As Boolean = False)
        Try
            glog.LogEntry(gInfo, "Parsing DataExtDef Response.", gMyName)

            Dim xmlDoc As New XmlDocument
            ' An empty _Response is taken to mean "use gResponse".
            If _Response = "" Then
                xmlDoc.LoadXml(gResponse) 'put the response xml in the xmlDoc object
            Else
                xmlDoc.LoadXml(_Response) 'put the response xml in the xmlDoc object
            End If

            Dim rsList As XmlNodeList
            ' _AddRs wins over _ModRs. With neither flag set, the query response element is
            ' searched.
            If _AddRs = True Then
                rsList = xmlDoc.GetElementsByTagName("DataExtDefAddRs")
            ElseIf _ModRs = True Then
                rsList = xmlDoc.GetElementsByTagName("DataExtDefModRs")
            Else
                rsList = xmlDoc.GetElementsByTagName("DataExtDefQueryRs")
            End If
            ' Only the first matching response element is used, and if none exists nothing is
            ' added.
            If rsList.Count > 0 Then
                gResponseNode = rsList.Item(0)

                'Check the status code, info, and severity
                If Convert.ToInt32(gStatusCode) >= 0 Then
                    ' Convert.ToInt32 throws on a non-numeric gStatusCode, which the Catch logs.
                    ' The XPath "//DataExtDefRet" searches from the document root, so it returns
                    ' every DataExtDefRet in the document, not only those under gResponseNode.
                    Dim retNodeList As XmlNodeList = gResponseNode.SelectNodes("//DataExtDefRet")
                    For i = 0 To retNodeList.Count - 1
                        Dim currRetNode As XmlNode = retNodeList.Item(i)
                        WalkDataExtDefRet(currRetNode)
                    Next
                End If
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error Parsing DataExtDef Table." & ex.Message, gMyName)
            NewError(TableNameQB, "WalkDataExtDefQueryRs", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the direct child elements of one DataExtDefRet into a new DataExtDef and appends it
    ''' to dataExtDefList. Missing elements leave the matching field at its default, and
    ''' RemoveFromObject is never set here, so the populate routines omit that column for these
    ''' rows.
    ''' </summary>
    Private Sub WalkDataExtDefRet(DataExtDefRet As XmlNode)
        Try
            If DataExtDefRet Is Nothing Then Return

            Dim oDataExtDef As New DataExtDef
            With oDataExtDef
                ' Each optional element is looked up once to test for it and again to read it;
                ' only immediate children are examined.
                If DataExtDefRet.SelectSingleNode("./DataExtID") IsNot Nothing Then .DataExtID = DataExtDefRet.SelectSingleNode("./DataExtID").InnerText
                If DataExtDefRet.SelectSingleNode("./OwnerID") IsNot Nothing Then .OwnerID = DataExtDefRet.SelectSingleNode("./OwnerID").InnerText
                If DataExtDefRet.SelectSingleNode("./DataExtName") IsNot Nothing Then .DataExtName = DataExtDefRet.SelectSingleNode("./DataExtName").InnerText
                If DataExtDefRet.SelectSingleNode("./DataExtType") IsNot Nothing Then .DataExtType = DataExtDefRet.SelectSingleNode("./DataExtType").InnerText
                ' Every AssignToObject child is joined with a trailing colon. Children "Customer"
                ' and "Vendor" give "Customer:Vendor:", which is the text the position lookups
                ' search with Contains.
                Dim _nodeListAssignToObject As XmlNodeList = DataExtDefRet.SelectNodes("./AssignToObject")
                Dim i As Integer = 0
                For i = 0 To _nodeListAssignToObject.Count - 1
                    .AssignToObject &= _nodeListAssignToObject.Item(i).InnerText & ":"
                Next
                If DataExtDefRet.SelectSingleNode("./DataExtListRequire") IsNot Nothing Then .DataExtListRequire = DataExtDefRet.SelectSingleNode("./DataExtListRequire").InnerText
                If DataExtDefRet.SelectSingleNode("./DataExtTxnRequire") IsNot Nothing Then .DataExtTxnRequire = DataExtDefRet.SelectSingleNode("./DataExtTxnRequire").InnerText
                If DataExtDefRet.SelectSingleNode("./DataExtFormatString") IsNot Nothing Then .DataExtFormatString = DataExtDefRet.SelectSingleNode("./DataExtFormatString").InnerText
            End With
            ' The definition is appended only if every field copied without an exception. A
            ' failure drops just this entry and is logged.
            dataExtDefList.Add(oDataExtDef)
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message, gAppName)
            NewError(TableNameQB, "WalkDataExtDefRet", ex.Message)
        End Try
    End Sub

#End Region
End Class
