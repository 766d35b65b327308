' Moves QuickBooks OtherName list records between QuickBooks and a local database table, in both
' directions. The read paths (full populate, incremental refresh and a name-only fetch) follow the
' same steps: send a request, check the shared status fields, parse every OtherNameRet in the
' reply into otherNameList with WalkOtherNameQueryRs, and then let SendResponseToDatabase pick the
' Access, SQL Server, MySQL or Oracle writer. Each writer updates a row when its ListID is found
' and inserts it otherwise. UpdateQB goes the other way: it gathers the rows flagged for update,
' add and delete, sends one request per row, and when gRefreshDatabase is set writes the record
' QuickBooks returns back into the table. Progress and cancellation go through the three events
' and the global gCancel flag, which the stages and the write loops check before going on, and
' mRefreshing must be set around any write whose target rows may already exist.
Imports Enumerations
Imports System.Xml
Imports SDKDatabase
''' <summary>
''' Keeps its working data in instance fields that every operation overwrites. Each public read
''' starts by giving otherNameList a new list, and UpdateQB does the same with otherNameListToUpd,
''' so two operations run on one instance at the same time would replace each other's records.
''' </summary>
Public Class OtherNames
  ''' <summary>
  ''' Working list filled by WalkOtherNameQueryRs and read by the four database writers. Populate,
  ''' RefreshFromQB and GetOtherName_NamesFromQB give it a new list at their start. AddRecords and
  ''' ModRecords replace it with the record QuickBooks sent back, so after UpdateQB it holds only
  ''' the last record that was refreshed.
  ''' </summary>
  Public otherNameList As New List(Of OtherName)
  ''' <summary>
  ''' Rows read from the database by UpdateQB, in the order update, add, delete. Each row carries
  ''' the Operation text that decides which request is sent for it.
  ''' </summary>
  Public otherNameListToUpd As New List(Of OtherName)

  ''' <summary>
  ''' Name used for the QuickBooks requests and XML builders, and given to NewError as the table
  ''' label for every error this class records.
  ''' </summary>
  Public Const TableNameQB As String = "OtherName"
  ' Set while RefreshFromQB writes rows, so the existence lookup runs whatever gAppendData holds.
  Private mRefreshing As Boolean = False
  ''' <summary>
  ''' Table name handed to the database helpers (count, delete, Operation marking). The SQL written
  ''' in this class spells the table as othername directly, so renaming the table means changing
  ''' both this constant and every query string below.
  ''' </summary>
  Public Const TableNameDB As String = "othername"

  ''' <summary>
  ''' Enum value passed along with TableNameQB to the record-count query and the deleted-list query.
  ''' </summary>
  Public Const EnumTableName As qbTableName = qbTableName.OtherName
  Public Const InsertAllows As Boolean = True
  Public Const UpdateAllows As Boolean = True
  Public Const DeleteAllows As Boolean = True
  Public Const FullPopulate As Boolean = True

  Private mRecordCount As Integer = 0

  ''' <summary>
  ''' Raised with a readable progress message before each stage and once per record inside the write
  ''' loops.
  ''' </summary>
  Public Event StatusEvent(ByVal _Status As String)
  ''' <summary>
  ''' Raised with a running count and a total. During database writes the total is gtotalRecord;
  ''' during UpdateQB it is the insert, update or delete count of the current table.
  ''' </summary>
  Public Event RecordEvent(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
  ''' <summary>
  ''' Raised when gCancel is found set, just before the method returns. Populate and RefreshFromQB
  ''' return False without raising it again when the writers stop on gCancel, since a writer raises
  ''' it itself when it meets the flag.
  ''' </summary>
  Public Event CancelEvent()


  ''' <summary>
  ''' Returns the OtherName records with only the Name element requested, without writing anything
  ''' to the database. The result is never Nothing: cancellation, an empty reply, a failed status
  ''' and an exception all return the list as it stands, and that list is empty on every path except
  ''' the one that walks the reply.
  ''' </summary>
  Public Function GetOtherName_NamesFromQB() As List(Of OtherName)
    ' Element names to keep in each returned record; they are passed as the values of the
    ' IncludeRetElement tag.
    Dim TableListFromQBToMatch As New List(Of String)
    Try
      otherNameList = New List(Of OtherName)

      RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
      If gCancel Then
        RaiseEvent CancelEvent()
        Return otherNameList
      End If

      ' The count query runs first so that an empty table skips the main query. gRetCount is
      ' compared as text, so only the exact string 0 counts as empty, and control then drops to
      ' the message checks below.
      GetRecordCountFullPopulateTables(TableNameQB, EnumTableName)
      If gRetCount <> "0" Then
        RaiseEvent StatusEvent("Querying QuickBooks: Retrieving OtherNames name...")
        If gCancel Then
          RaiseEvent CancelEvent()
          Return otherNameList
        End If


        TableListFromQBToMatch.Add("Name")
        ' Adds an IncludeRetElement tag carrying Name to the query, so QuickBooks is asked to
        ' return only that element of each record.
        SendRequestToQB_WithTag(TableNameQB, "IncludeRetElement", TableListFromQBToMatch)
        RaiseEvent StatusEvent("QuickBooks Queried: OtherNames name retrieved")

        If gCancel Then
          RaiseEvent CancelEvent()
          Return otherNameList
        End If

        ' An empty gResponse after the request means no reply came back; gStatusMessage is logged
        ' as the reason and the empty list is returned.
        If gResponse = "" Then
          glog.LogEntry(gError, "OtherName: " & gStatusMessage, gMyName, False)
          Return otherNameList
        End If


        ' After GetAttributes, gStatusCode decides the path: 0 parses the reply into the list and
        ' returns it, and any other code falls through to the message checks.
        GetAttributes(TableNameQB)
        If gStatusCode = "0" Then
          WalkOtherNameQueryRs(otherNameList)
          Return otherNameList
        End If
      End If

      ' This exact message is treated as an empty or unsupported list and logged as a warning; any
      ' other message is logged as an error. Both paths return the empty list, so the caller
      ' cannot tell the two apart from the result.
      If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
        glog.LogEntry(gWarning, "OtherName is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
        Return otherNameList
      End If

      glog.LogEntry(gError, "Error GetOtherName_NamesFromQB  OtherName   Table. " & gStatusMessage, gMyName, False)
      Return otherNameList
    Catch ex As Exception
      glog.LogEntry(gError, "Error GetOtherName_NamesFromQB OtherName  Table. " & ex.Message, gMyName, False)
      ' The empty ID argument to NewError means the failure is not tied to one ListID.
      NewError(TableNameQB, "GetOtherName_NamesFromQB", ex.Message, "", Nothing)
      Return otherNameList
    End Try

  End Function


  ''' <summary>
  ''' Full load of the OtherName table: count, query, parse, then open the database, clear or
  ''' rebuild the table when gAppendData is del, and write every record. Returns True only when the
  ''' write stage finished without a cancel. An empty table, an unmatched query, a failed status and
  ''' an exception all return False, so False alone does not tell an error from an empty list.
  ''' </summary>
  Public Function Populate() As Boolean
    Try
      glog.LogEntry(gInfo, "Populating OtherName Table.", gMyName, False)
      RaiseEvent StatusEvent("Populating OtherName Table.")
      ' The progress counter starts at zero so that RecordEvent reports this table's records and
      ' not those of a table loaded earlier.
      gRecordSent = 0


      otherNameList = New List(Of OtherName)
      RaiseEvent StatusEvent("Querying Record count from QuickBooks.")
      If gCancel Then
        RaiseEvent CancelEvent()
        Return False
      End If

      ' With a count of 0 the query is skipped and the method ends at the message checks,
      ' returning False.
      GetRecordCountFullPopulateTables(TableNameQB, EnumTableName)
      If gRetCount <> "0" Then

        RaiseEvent StatusEvent("Querying QuickBooks")
        If gCancel Then
          RaiseEvent CancelEvent()
          Return False
        End If

        ' Sends the full query for the table; the code below reads the reply from gResponse.
        SendRequestToQB(TableNameQB, qbTableName.OtherName)
        RaiseEvent StatusEvent("QuickBooks Queried")

        If gCancel Then
          RaiseEvent CancelEvent()
          Return False
        End If

        If gResponse = "" Then
          glog.LogEntry(gError, "OtherName: " & gStatusMessage, gMyName, False)
          Return False
        End If

        ' Only status code 0 leads to parsing and writing; every other code goes to the message
        ' checks after the If.
        GetAttributes(TableNameQB)
        If gStatusCode = "0" Then
          ' Runs while gResponse still holds the raw query reply, before the walk and the writes.
          TracePopulateSave(TableNameQB, "")
          ' Parses every OtherNameRet into the new otherNameList. A parse failure is logged inside
          ' the walk and leaves the list short; it does not raise an exception here.
          WalkOtherNameQueryRs(otherNameList)
          RaiseEvent StatusEvent("Sending records to database")
          If gCancel Then
            RaiseEvent CancelEvent()
            Return False
          End If


          ' gtotalRecord is the total used by RecordEvent during the write. gRecordSent is reset
          ' again because the writers add one to it per record.
          gtotalRecord = otherNameList.Count
          gRecordSent = 0


          ' The connection is opened before the table reset. A failure raises CancelEvent and
          ' returns False with nothing cleared or written.
          If Not OpenDatabaseConnection() Then
            glog.LogEntry(gError, "Error Populating OtherName Table. NO database connection.", gMyName, False)
            RaiseEvent CancelEvent()
            Return False
          End If

          ' AppendStartQuery and AppendEndQuery enclose the write. A cancel during
          ' SendResponseToDatabase returns False before AppendEndQuery runs.
          AppendStartQuery(TableNameDB)
          ' del together with gCreateTablesFromScratch rebuilds the table through the database
          ' library; del without it deletes the existing rows instead. Any other value leaves
          ' existing rows in place. After a del reset the writers skip their ListID lookup unless
          ' gSupportUserDataField is set, so every record is inserted into the emptied table.
          If gAppendData = "del" And gCreateTablesFromScratch Then
            ' Rebuilds othername for the configured database type, using the current connection
            ' string.
            gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
          ElseIf gAppendData = "del" And Not gCreateTablesFromScratch Then
            DeleteRecordFromDB(TableNameDB, True)
          End If


          ' Writes otherNameList to the database picked by gDatabaseSchema.DbType. A failure on
          ' one record is logged inside the writer and does not stop the loop.
          SendResponseToDatabase()
          If gCancel Then
            Return False
          End If

          AppendEndQuery(TableNameDB)
          Return True
        End If
      End If


      ' Same message handling as GetOtherName_NamesFromQB: the no-match text is logged as a
      ' warning and any other message as an error. Both return False.
      If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
        glog.LogEntry(gWarning, "OtherName is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
        Return False
      End If

      glog.LogEntry(gError, "Error Populating  OtherName   Table. " & gStatusMessage, gMyName, False)
      Return False
    Catch ex As Exception
      glog.LogEntry(gError, "Error Populating OtherName  Table. " & ex.Message, gMyName, False)
      ' The Catch covers exceptions from the request, parse and reset steps; exceptions inside the
      ' writers are caught there and never reach this point.
      NewError(TableNameQB, "Populating", ex.Message, "", Nothing)
      Return False
    End Try

  End Function

  ''' <summary>
  ''' Incremental update. It first removes local rows for records QuickBooks reports as deleted,
  ''' then asks for the changed records and writes them with mRefreshing set, so existing ListIDs
  ''' are updated in place and new ones are inserted. No count query runs, despite the status text,
  ''' and no connection is opened here: the writers use the connection objects as they stand.
  ''' Returns True only when the write stage completed.
  ''' </summary>
  Public Function RefreshFromQB() As Boolean
    Try
      glog.LogEntry(gInfo, "Refreshing OtherName Table.", gMyName, False)
      RaiseEvent StatusEvent("Refreshing OtherName Table.")
      gRecordSent = 0


      otherNameList = New List(Of OtherName)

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

      ' Deleted records are handled before the change query. The deleted-list call leaves its own
      ' gStatusCode behind, which GetAttributes below replaces. Its errors are caught inside, so a
      ' failure there does not stop the refresh.
      HandlesDeletedListFromQB()


      ' Asks QuickBooks for the records to refresh; the reply is read from gResponse below.
      SendRequestToQB_RefreshOperation(TableNameQB, qbTableName.OtherName)
      RaiseEvent StatusEvent("QuickBooks Queried")

      If gCancel Then
        RaiseEvent CancelEvent()
        Return False
      End If

      ' An empty reply ends the refresh with the status message logged as an error; the deleted
      ' rows removed above stay removed.
      If (gResponse = "") Then
        glog.LogEntry(gError, "OtherName: " & gStatusMessage, gMyName, False)
        Return False
      End If

      GetAttributes(TableNameQB)
      If gStatusCode = "0" Then

        ' Runs while gResponse still holds the refresh reply, before the walk and the writes.
        TraceRefreshSave(TableNameQB)

        WalkOtherNameQueryRs(otherNameList)
        RaiseEvent StatusEvent("Sending records to database")
        If gCancel Then
          RaiseEvent CancelEvent()
          Return False
        End If


        ' The total for RecordEvent is the number of changed records in this reply, not the size
        ' of the table.
        gtotalRecord = otherNameList.Count
        gRecordSent = 0

        mRefreshing = True
        ' SendResponseToDatabase catches its own exceptions, so the reset on the next line is
        ' reached even when a write fails, and later writes see mRefreshing False again.
        SendResponseToDatabase()
        mRefreshing = False
        If gCancel Then
          Return False
        End If

        Return True
      End If

      ' Here a no-match reply means nothing changed, so it is logged as information and not as the
      ' warning Populate writes. The second check matches the same text when it already carries
      ' the table prefix. All three outcomes return False, so callers see no changes and failure
      ' alike.
      If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
        glog.LogEntry(gInfo, "OtherName table records haven't changed since the last populate or refresh ran to the database.", gMyName, False)
        Return False
      End If

      If gStatusMessage = "OtherName table. A query request did not find a matching object in QuickBooks" Then
        glog.LogEntry(gInfo, gStatusMessage, gMyName, False)
        Return False
      End If

      glog.LogEntry(gError, "Error Refreshing OtherName table. " & gStatusMessage, gMyName, False)
      Return False
    Catch ex As Exception
      glog.LogEntry(gError, "Error Refreshing OtherName table. " & ex.Message, gMyName, False)
      NewError(TableNameQB, "Refreshing", ex.Message, "", Nothing)
      Return False
    End Try
  End Function


  ''' <summary>
  ''' Runs the deleted-list query for this table and deletes the matching local row for each entry
  ''' in gListDeletedRetList. Nothing is deleted unless the deleted-list status code is 0, and any
  ''' exception is logged and swallowed so that RefreshFromQB goes on.
  ''' </summary>
  Private Sub HandlesDeletedListFromQB()
    Try
      '--------------------------------------------------------------------------------------------------------------
      'See if Refresh From QuickBooks deleted any records and handles any that might be deleted in the local database
      '--------------------------------------------------------------------------------------------------------------
      SendRequestToQB_ListDeletedQuery(TableNameQB, EnumTableName)
      GetAttributesListDeleted()
      If gStatusCode = "0" Then
        ' Fills gListDeletedRetList from the deleted-list reply; its entries carry the ListID that
        ' is used as the delete key below.
        WalkListDeletedRetQueryRs()
        ' Passed to DeleteListRecordFromDB and read after each call; when it is True, the entry's
        ' PrintData text is logged under the ListDeleted source.
        Dim tempDeletedIDLogMessage As Boolean = False
        For Each oListDeleted As ListDeletedRet In gListDeletedRetList
          DeleteListRecordFromDB(TableNameDB, oListDeleted.ListID, tempDeletedIDLogMessage)
          If tempDeletedIDLogMessage = True Then
            glog.LogEntry(gInfo, CStr(oListDeleted.PrintData()), "ListDeleted", False)
          End If
        Next
      End If
    Catch ex As Exception
      glog.LogEntry(gError, "Error HandlesDeletedListFromQB OtherName table. " & ex.Message, gMyName, False)
      NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message, "", Nothing)
    End Try
  End Sub


  ''' <summary>
  ''' Pushes pending local changes to QuickBooks. Rows flagged for update, add and delete are read
  ''' into otherNameListToUpd in that order, then each row is dispatched by its Operation text.
  ''' Request and reply XML for every attempt are collected in gRequestXmlList and gResponseXmlList,
  ''' paired with the ListID. Returns False on cancel or on an outer exception, and True otherwise,
  ''' even when single records failed.
  ''' </summary>
  Public Function UpdateQB() As Boolean
    Dim tempOtherName As OtherName
    Try
      glog.LogEntry(gInfo, "Updating to QuickBooks. OtherName table.", gMyName, False)
      RaiseEvent StatusEvent("Updating to QuickBooks. OtherName table.")
      gRecordSent = 0
      ' The request ID starts at 1 and rises by one per record whether the record succeeds or
      ' throws, so three records send IDs 1, 2 and 3.
      Dim requestID As Integer = 1
      ' New lists for each run; DeleteRecords, AddRecords and ModRecords append pairs of ListID
      ' and XML text to them.
      gResponseXmlList = New List(Of Tuple(Of String, String))
      gRequestXmlList = New List(Of Tuple(Of String, String))

      otherNameListToUpd = New List(Of OtherName)

      ' Each reader may be Nothing, which means there are no rows of that kind, and its block is
      ' skipped. Each reader is closed before the shared dataReaderObject is given the next query.
      dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)
      If Not dataReaderObject Is Nothing Then
        While dataReaderObject.Read()
          tempOtherName = New OtherName
          ' The Operation and UserData values read in the loop below come from this row.
          tempOtherName.SetDataFromDB(dataReaderObject)
          otherNameListToUpd.Add(tempOtherName)
        End While
        dataReaderObject.Close()
      End If

      ' Rows to add are appended after the rows to update, so updates are sent first.
      dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)
      If Not dataReaderObject Is Nothing Then
        While dataReaderObject.Read()
          tempOtherName = New OtherName
          tempOtherName.SetDataFromDB(dataReaderObject)
          otherNameListToUpd.Add(tempOtherName)
        End While
        dataReaderObject.Close()
      End If

      ' Rows to delete come last, after every add and update.
      dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)
      If Not dataReaderObject Is Nothing Then
        While dataReaderObject.Read()
          tempOtherName = New OtherName
          tempOtherName.SetDataFromDB(dataReaderObject)
          otherNameListToUpd.Add(tempOtherName)
        End While
        dataReaderObject.Close()
      End If

      If gCancel Then
        RaiseEvent CancelEvent()
        Return False
      End If
      ' Totals for RecordEvent come from the table entry named by gCurrentTableNameDB, which is
      ' not assigned in this class. They are not recounted from otherNameListToUpd.
      gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
      gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount
      gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
      For Each tempOtherName In otherNameListToUpd
        Try
          ' gIDKEYUpdating and gUserData are shared with the per-operation helpers: the first tags
          ' any NewError entry, and the second is copied onto the record QuickBooks returns so
          ' that UserData survives the round trip.
          gIDKEYUpdating = tempOtherName.ListID
          gUserData = tempOtherName.UserData
          ' The three checks are separate Ifs, so an Operation text that matches none of them
          ' sends nothing but still takes a request ID.
          If tempOtherName.Operation = "delete" Then DeleteRecords(tempOtherName)
          If tempOtherName.Operation = "add" Then AddRecords(tempOtherName, requestID)
          If tempOtherName.Operation = "update" Then ModRecords(tempOtherName, requestID)
          requestID = requestID + 1
        Catch ex As Exception
          requestID = requestID + 1
          glog.LogEntry(gError, "Error Updating QuickBooks OtherName table. ListID:" & tempOtherName.ListID & ". " & ex.Message, gMyName, False)
          NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating, Nothing)
          Continue For
        End Try
        ' Cancel is checked after each record, so the record in progress always finishes before
        ' the method returns.
        If gCancel Then
          RaiseEvent CancelEvent()
          Return False
        End If
      Next

      ' Reached only when every record was processed without a cancel; single failures do not
      ' prevent it.
      TraceUpdateSave(TableNameQB)
      Return True
    Catch ex As Exception
      glog.LogEntry(gError, "Error Updating QuickBooks OtherName table. " & ex.Message, gMyName, False)
      NewError(TableNameQB, "UpdateQB", ex.Message, "", Nothing)
      Return False
    End Try
  End Function

#Region "OtherName Delete and Add"


  ''' <summary>
  ''' Sends a delete for one ListID and records the exchange. Status 0 counts the delete and, when
  ''' gRefreshDatabase is set, removes the local row too. Any other status leaves the row in place
  ''' and passes its ListID to SetOperationFieldListID.
  ''' </summary>
  Private Sub DeleteRecords(ByVal _tempOtherName As OtherName)
    Try
      RaiseEvent StatusEvent("Deleting records from QuickBooks")
      If gCancel Then
        RaiseEvent CancelEvent()
        Return
      End If

      ' DeleteListRecordFromQB sends the request. The request text is then taken from gXmlBuilder
      ' and the reply from gResponse, with gResponseQBError appended so that a QuickBooks error
      ' text sits next to the raw reply.
      DeleteListRecordFromQB(_tempOtherName.ListID, TableNameQB)
      gRequestXmlList.Add(Tuple.Create(_tempOtherName.ListID, gXmlBuilder.GetXmlRequest()))
      gResponseXmlList.Add(Tuple.Create(_tempOtherName.ListID, gResponse & gResponseQBError))

      If gStatusCode = "0" Then
        ' gRecordDeleted is not reset in this class, so it counts across all records of the run
        ' and is reported against gRecordDeleteCount.
        gRecordDeleted = gRecordDeleted + 1
        RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
        glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempOtherName.ListID, gMyName, False)
        If gRefreshDatabase Then
          ' The local row goes only after QuickBooks confirmed the delete, so a failed delete
          ' never loses the row.
          DeleteListRecordFromDB(TableNameDB, _tempOtherName.ListID, False)
          glog.LogEntry(gInfo, "Record deleted on the database: " & _tempOtherName.ListID, gMyName, False)
          RaiseEvent StatusEvent("Record deleted on the database...")
        Else
          glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
        End If
      Else
        ' The failed row stays in the table and its ListID is passed to SetOperationFieldListID;
        ' the error reply is already stored in the XML lists above.
        NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating, Nothing)
        glog.LogEntry(gError, "Error deleting record. Table: OtherName. Record: " & _tempOtherName.ListID & ". " & gStatusMessage, gMyName, False)
        SetOperationFieldListID(TableNameDB, _tempOtherName.ListID)
        RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
      End If
    Catch ex As Exception
      glog.LogEntry(gError, "Error deleting record from QuickBooks. OtherName table. ListID:" & _tempOtherName.ListID & ". " & ex.Message, gMyName, False)
      NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating, Nothing)
    End Try
  End Sub


  ''' <summary>
  ''' Sends one add request for a local row. CheckBeforeSend_AddRq returns an empty string when the
  ''' row can be sent and the error text otherwise. A non-empty result from BuildXml_AddRq ends the
  ''' method before sending, with nothing logged or recorded. Success needs a severity other than
  ''' Error and a non-empty reply.
  ''' </summary>
  Private Sub AddRecords(ByVal _tempOtherName As OtherName, ByVal _requestID As Integer)
    Dim ocheckBeforeSendErrors As String
    Try
      RaiseEvent StatusEvent("Adding records to QuickBooks")
      If gCancel Then
        RaiseEvent CancelEvent()
        Return
      End If
      ocheckBeforeSendErrors = ""
      ocheckBeforeSendErrors = _tempOtherName.CheckBeforeSend_AddRq()
      If ocheckBeforeSendErrors = "" Then
        ' The header, record body and footer are built into gXmlBuilder in that order, then
        ' NewSendRequest sends the whole request and returns the reply.
        BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
        If (_tempOtherName.BuildXml_AddRq()) <> "" Then
          Exit Sub
        End If
        BuildXmlTableFooterAddRq(TableNameQB)
        gResponse = gXmlBuilder.NewSendRequest()

        ' After the AddRs status is read, gOperationResult takes gResponseQBError when it has
        ' text, and the severity text otherwise.
        GetAttributesFromAddRs(TableNameQB)
        If gResponseQBError <> "" Then
          gOperationResult = gResponseQBError
        Else
          gOperationResult = gStatusSeverity
        End If

        gRequestXmlList.Add(Tuple.Create(_tempOtherName.ListID, gXmlBuilder.GetXmlRequest()))
        gResponseXmlList.Add(Tuple.Create(_tempOtherName.ListID, gResponse & gResponseQBError))

        ' Any severity other than the text Error, together with a non-empty reply, counts as an
        ' add; an Error severity or an empty reply goes to the error branch.
        If gStatusSeverity <> "Error" And gResponse <> "" Then
          ' Counts across the whole run, like gRecordDeleted, and is reported against
          ' gRecordAddCount.
          gRecordAdded = gRecordAdded + 1
          RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
          If gRefreshDatabase Then 'Refresh the database record with what was sent to QuickBooks

            'Delete the record now that it's retrieve from QuickBooks

            ' The local row is removed below under the ListID it was sent with. The record
            ' QuickBooks returned is written as a fresh row, so the database now holds the ListID,
            ' EditSequence and times that QuickBooks assigned. Reversing the two steps would leave
            ' the old row in place beside the new one.
            otherNameList = New List(Of OtherName)
            WalkOtherNameQueryRs(otherNameList, gResponse, True)
            ' UserData is not part of the QuickBooks response. gUserData, taken from the database
            ' row in UpdateQB, is copied onto the refreshed record so SendResponseToDatabase
            ' writes it back. First throws if the AddRs held no OtherNameRet.
            ' The record is in QuickBooks now; when the reply held no record, the row kept
            ' under the local ID is marked so that it is not added again.
            If otherNameList.Count = 0 Then SetOperationFieldListID(TableNameDB, _tempOtherName.ListID)
            otherNameList.First.UserData = gUserData
            DeleteListRecordFromDB(TableNameDB, _tempOtherName.ListID, False)
            SendResponseToDatabase()

            ' Overrides the severity text set above, so a refreshed add always reports Added.
            gOperationResult = "Added"
            ' The Operation field is set under the ListID QuickBooks assigned, the key the row
            ' carries after the rewrite above.
            SetOperationFieldListID(TableNameDB, otherNameList.First.ListID)
            RaiseEvent StatusEvent("Record refreshed on the database...")
          Else
            glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
          End If
        Else
          NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating, Nothing)
          glog.LogEntry(gError, "Error adding record. Table: OtherName. " & gStatusMessage, gMyName, False)
          ' The local row keeps the ListID it was sent with and is passed to
          ' SetOperationFieldListID; the error reply is already stored in the XML lists.
          SetOperationFieldListID(TableNameDB, _tempOtherName.ListID)
          RaiseEvent StatusEvent("Error adding record from QuickBooks...")
        End If
      Else
        ' The request list gets an empty request, since no request was built for this record.
        gRequestXmlList.Add(Tuple.Create(_tempOtherName.ListID, ""))
        ' The response list receives the check errors, so the pair still shows why this record was
        ' not sent.
        gResponseXmlList.Add(Tuple.Create(_tempOtherName.ListID, ocheckBeforeSendErrors))
        glog.LogEntry(gError, "OtherName table. ListID: " & _tempOtherName.ListID & ". Error . " & ocheckBeforeSendErrors, gMyName, False)
        NewError(TableNameQB, "AddRecords", ocheckBeforeSendErrors, gIDKEYUpdating, Nothing)
        RaiseEvent StatusEvent("Error parsing record from database...")

      End If
    Catch ex As Exception
      glog.LogEntry(gError, "Error adding record to QuickBooks from database. OtherName table. ListID:" & _tempOtherName.ListID & ". " & ex.Message, gMyName, False)
      NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating, Nothing)
    End Try
  End Sub
#End Region

#Region "OtherName Modification"
  ''' <summary>
  ''' Sends one modify request, then reads the changed record back from QuickBooks by ListID and,
  ''' when gRefreshDatabase is set, rewrites the local row with it. A status code of 3200 makes the
  ''' method take the EditSequence from the reply and send the request again. Check errors and a
  ''' failed modify are recorded the same way as in AddRecords.
  ''' </summary>
  Private Sub ModRecords(ByVal _tempOtherName As OtherName, ByVal _requestID As Integer)
    Dim qbListID As String
    Dim ocheckBeforeSendErrors As String
    Try
      RaiseEvent StatusEvent("Modifying records to QuickBooks")
      If gCancel Then
        RaiseEvent CancelEvent()
        Return
      End If
      qbListID = ""
      ocheckBeforeSendErrors = ""
      ocheckBeforeSendErrors = _tempOtherName.CheckBeforeSend_ModRq()
      If ocheckBeforeSendErrors = "" Then

' Target of the jump below. The header, body and footer are rebuilt on every pass, so the resent
' request carries the EditSequence just copied onto _tempOtherName. For example, a row holding
' EditSequence 100 whose 3200 reply carries 105 is sent a second time with 105.
TOP:
        BuildXmlTableHeaderModRq(TableNameQB, _requestID)
        If (_tempOtherName.BuildXml_ModRq()) <> "" Then
          Exit Sub
        End If
        BuildXmlTableFooterModRq(TableNameQB)
        gResponse = gXmlBuilder.NewSendRequest()

        GetAttributesFromModRs(TableNameQB)

        ' With 3200 the reply is parsed as a ModRs, and the EditSequence of its first record
        ' replaces the one on the row. First throws when the reply holds no OtherNameRet, and that
        ' exception ends in the method's Catch.
        If gStatusCode = "3200" Then
          Dim tempOtherName As New List(Of OtherName)
          WalkOtherNameQueryRs(tempOtherName, gResponse, False, True)
          _tempOtherName.EditSequence = tempOtherName.First.EditSequence
          GoTo TOP
        End If

        ' Same rule as in AddRecords: QuickBooks error text wins over the severity.
        If gResponseQBError <> "" Then
          gOperationResult = gResponseQBError
        Else
          gOperationResult = gStatusSeverity
        End If

        ' This first pair records the modify exchange; a successful read-back adds a second pair
        ' under the QuickBooks ListID further down.
        gRequestXmlList.Add(Tuple.Create(_tempOtherName.ListID, gXmlBuilder.GetXmlRequest()))
        gResponseXmlList.Add(Tuple.Create(_tempOtherName.ListID, gResponse & gResponseQBError))

        If gStatusSeverity <> "Error" And gResponse <> "" Then
          'Trace Updated   
          gRecordUpdated = gRecordUpdated + 1
          ' gRecordUpdated counts modifies QuickBooks accepted, even when the read-back below then
          ' fails.
          RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
          'GET THE LISTID SO WE CAN GET BACK AND POPULATE WITH THE NEW INFORMATION
          otherNameList = New List(Of OtherName)
          ' The ListID is taken from the ModRs reply and not from the local row; it is the key for
          ' the query by ListID that follows.
          WalkOtherNameQueryRs(otherNameList, gResponse, False, True)
          qbListID = otherNameList.First.ListID
          ' Replaces gResponse with the query reply. GetAttributes then reads the query status,
          ' and the walk below, called without a _Response argument, parses this reply.
          SendRequestToQB_ListID(TableNameQB, qbTableName.OtherName, qbListID)

          GetAttributes(TableNameQB)
          If gStatusSeverity <> "Error" And gResponse <> "" Then
            gOperationResult = "Updated"
            If gRefreshDatabase Then
              otherNameList = New List(Of OtherName)
              WalkOtherNameQueryRs(otherNameList)
              ' Restores the UserData taken from the database row in UpdateQB before the row is
              ' rewritten.
              otherNameList.First.UserData = gUserData
              ' The row exists already, so the writers must look it up and update it.
              mRefreshing = True
              SendResponseToDatabase()
              mRefreshing = False
              ' The Operation field is set under the ListID from the reply, which is also the
              ' ListID of the row just rewritten.
              SetOperationFieldListID(TableNameDB, qbListID)
              RaiseEvent StatusEvent("Record refreshed on the database...")
            Else
              glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName, False)
            End If
            ' The read-back exchange is stored under the QuickBooks ListID, so a successful modify
            ' leaves two pairs in each list.
            gRequestXmlList.Add(Tuple.Create(qbListID, gXmlBuilder.GetXmlRequest()))
            gResponseXmlList.Add(Tuple.Create(qbListID, gResponse & gResponseQBError))
          Else
            ' A no-match reply gets the warning in addition to the error below. Unlike a failed
            ' modify, this branch does not pass the row to SetOperationFieldListID.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
              glog.LogEntry(gWarning, "OtherName is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
            End If
            glog.LogEntry(gError, "Error Refreshing database OtherName Table. " & gStatusMessage, gMyName, False)
            NewError(TableNameQB, "Refreshing database: ", gStatusMessage, gIDKEYUpdating, Nothing)
          End If

        Else
          NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating, Nothing)
          glog.LogEntry(gError, "Error modifying record. Table: OtherName. " & gStatusMessage, gMyName, False)
          ' The row keeps its ListID and is passed to SetOperationFieldListID; nothing was written
          ' to the database for it.
          SetOperationFieldListID(TableNameDB, _tempOtherName.ListID)
          RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
        End If
      Else
        ' The request list gets an empty request, since no request was built for this record.
        gRequestXmlList.Add(Tuple.Create(_tempOtherName.ListID, ""))
        gResponseXmlList.Add(Tuple.Create(_tempOtherName.ListID, ocheckBeforeSendErrors))
        glog.LogEntry(gError, "OtherName table. ListID: " & _tempOtherName.ListID & ". Error . " & ocheckBeforeSendErrors, gMyName, False)
        NewError(TableNameQB, "ModRecords", ocheckBeforeSendErrors, gIDKEYUpdating, Nothing)
        RaiseEvent StatusEvent("Error parsing record from database...")
      End If
    Catch ex As Exception
      glog.LogEntry(gError, "Error modifying record to QuickBooks from database. OtherName table. ListID:" & _tempOtherName.ListID & ". " & ex.Message, gMyName, False)
      NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating, Nothing)
    End Try
  End Sub
#End Region

#Region "OtherName Database Section"
  ''' <summary>
  ''' Writes otherNameList to the database type in use. An unmatched DbType writes nothing and logs
  ''' nothing. Exceptions here are logged and recorded with NewError.
  ''' </summary>
  Private Sub SendResponseToDatabase()
    Try
      Select Case gDatabaseSchema.DbType
        Case DatabaseType.Access
          AccessPopulate()
        Case DatabaseType.SQLServer
          SQLServerPopulate()
        ' Azure uses the same SQL Server routine.
        Case DatabaseType.Azure
          SQLServerPopulate()
        Case DatabaseType.MySQL
          MySQLServerPopulate()
        Case DatabaseType.Oracle
          OraclePopulate()
      End Select
    Catch ex As Exception
      glog.LogEntry(gError, "Error Sending OtherName Response to database. " & ex.Message, gMyName, False)
      NewError(TableNameQB, "SendResponseToDatabase", ex.Message, "", Nothing)
    End Try
  End Sub

  ''' <summary>
  ''' Writes each record of otherNameList to Access through OleDb, one command per statement: a
  ''' COUNT lookup by ListID when needed, then an UPDATE or an INSERT of the non-empty fields. Each
  ''' record has its own Try, so a bad date or a failed statement skips only that record. gCancel
  ''' ends the loop at the start of the next record.
  ''' </summary>
  Private Sub AccessPopulate()
    Dim tempQuery As String = ""
    Dim tempQuery2 As String = ""
    Dim tempQuery3 As String = ""
    Dim tempQuery4 As String = ""
    ' Holds the COUNT result as an Object. It starts at 0, so when no lookup has run, the
    ' comparison below picks the insert.
    Dim ret0 As Object = 0


    For Each otherName As OtherName In otherNameList

      Try
        If gCancel Then
          RaiseEvent CancelEvent()
          Exit Sub
        End If
        ' Counts records attempted, including records whose write then fails.
        gRecordSent = gRecordSent + 1
        tempQuery2 = ""
        RaiseEvent StatusEvent("Sending to database: OtherName")
        RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

        ' The lookup runs when UserData is supported, when gAppendData is empty, or during a
        ' refresh. Populate after a del reset meets none of these unless UserData is supported, so
        ' every record there is inserted without a lookup.
        If (gSupportUserDataField Or gAppendData = "" Or mRefreshing) Then
          tempQuery = "SELECT COUNT(*) FROM othername" & " WHERE ListID = @ListID"
          commandAccess = New Data.OleDb.OleDbCommand(tempQuery, oConnAccess)
          commandAccess.Parameters.AddWithValue("@ListID", otherName.ListID)
          ret0 = commandAccess.ExecuteScalar
          commandAccess.Dispose()
        End If


        ' The Object is compared with late binding. A count of 1 or more means the ListID already
        ' exists and the row is updated; 0 means it is inserted.
        If ret0 > 0 Then

          ' The SET list is built field by field. TimeCreated is added without a leading comma and
          ' every later field with one, so when TimeCreated is empty the text reads Set
          ' ,TimeModified=..., and the Replace below removes that comma.
          tempQuery2 = "UPDATE othername Set "

          commandAccess = New OleDb.OleDbCommand
          With commandAccess
            ' OleDb ignores parameter names and binds by position, so parameters are added in
            ' exactly the order their placeholders appear, with @ListID last to match the WHERE
            ' clause.
            .Parameters.Clear()
            ' Fields whose value is empty are left out of the SET list, so those columns keep what
            ' the row already holds.
            If otherName.TimeCreated <> "" Then
              ' Convert.ToDateTime parses the time text with the current culture; text it cannot
              ' parse throws, and the record goes to the Catch.
              .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(otherName.TimeCreated))
              tempQuery2 &= "TimeCreated=@TimeCreated"
            End If

            If otherName.TimeModified <> "" Then
              .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(otherName.TimeModified))
              tempQuery2 &= ",TimeModified=@TimeModified"
            End If

            If otherName.EditSequence <> "" Then
              .Parameters.AddWithValue("@EditSequence", otherName.EditSequence)
              tempQuery2 &= ",EditSequence=@EditSequence"
            End If

            If otherName.Name <> "" Then
              .Parameters.AddWithValue("@Name", otherName.Name)
              tempQuery2 &= ",Name=@Name"
            End If

            If otherName.IsActive <> "" Then
              ' IsActive text is converted with Convert.ToBoolean, which accepts true or false in
              ' any letter case; any other text throws and skips the record.
              .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(otherName.IsActive))
              tempQuery2 &= ",IsActive=@IsActive"
            End If

            If otherName.CompanyName <> "" Then
              .Parameters.AddWithValue("@CompanyName", otherName.CompanyName)
              tempQuery2 &= ",CompanyName=@CompanyName"
            End If

            If otherName.Salutation <> "" Then
              .Parameters.AddWithValue("@Salutation", otherName.Salutation)
              tempQuery2 &= ",Salutation=@Salutation"
            End If

            If otherName.FirstName <> "" Then
              .Parameters.AddWithValue("@FirstName", otherName.FirstName)
              tempQuery2 &= ",FirstName=@FirstName"
            End If

            If otherName.MiddleName <> "" Then
              .Parameters.AddWithValue("@MiddleName", otherName.MiddleName)
              tempQuery2 &= ",MiddleName=@MiddleName"
            End If

            If otherName.LastName <> "" Then
              .Parameters.AddWithValue("@LastName", otherName.LastName)
              tempQuery2 &= ",LastName=@LastName"
            End If

            If otherName.Suffix <> "" Then
              .Parameters.AddWithValue("@Suffix", otherName.Suffix)
              tempQuery2 &= ",Suffix=@Suffix"
            End If

            If otherName.OtherNameAddress_Addr1 <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_Addr1", otherName.OtherNameAddress_Addr1)
              tempQuery2 &= ",OtherNameAddress_Addr1=@OtherNameAddress_Addr1"
            End If

            If otherName.OtherNameAddress_Addr2 <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_Addr2", otherName.OtherNameAddress_Addr2)
              tempQuery2 &= ",OtherNameAddress_Addr2=@OtherNameAddress_Addr2"
            End If

            If otherName.OtherNameAddress_Addr3 <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_Addr3", otherName.OtherNameAddress_Addr3)
              tempQuery2 &= ",OtherNameAddress_Addr3=@OtherNameAddress_Addr3"
            End If

            If otherName.OtherNameAddress_Addr4 <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_Addr4", otherName.OtherNameAddress_Addr4)
              tempQuery2 &= ",OtherNameAddress_Addr4=@OtherNameAddress_Addr4"
            End If

            If otherName.OtherNameAddress_Addr5 <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_Addr5", otherName.OtherNameAddress_Addr5)
              tempQuery2 &= ",OtherNameAddress_Addr5=@OtherNameAddress_Addr5"
            End If

            If otherName.OtherNameAddress_City <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_City", otherName.OtherNameAddress_City)
              tempQuery2 &= ",OtherNameAddress_City=@OtherNameAddress_City"
            End If

            If otherName.OtherNameAddress_State <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_State", otherName.OtherNameAddress_State)
              tempQuery2 &= ",OtherNameAddress_State=@OtherNameAddress_State"
            End If

            If otherName.OtherNameAddress_PostalCode <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_PostalCode", otherName.OtherNameAddress_PostalCode)
              tempQuery2 &= ",OtherNameAddress_PostalCode=@OtherNameAddress_PostalCode"
            End If

            If otherName.OtherNameAddress_Country <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_Country", otherName.OtherNameAddress_Country)
              tempQuery2 &= ",OtherNameAddress_Country=@OtherNameAddress_Country"
            End If

            If otherName.OtherNameAddress_Note <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_Note", otherName.OtherNameAddress_Note)
              tempQuery2 &= ",OtherNameAddress_Note=@OtherNameAddress_Note"
            End If

            If otherName.Phone <> "" Then
              .Parameters.AddWithValue("@Phone", otherName.Phone)
              tempQuery2 &= ",Phone=@Phone"
            End If

            If otherName.Mobile <> "" Then
              .Parameters.AddWithValue("@Mobile", otherName.Mobile)
              tempQuery2 &= ",Mobile=@Mobile"
            End If

            If otherName.Pager <> "" Then
              .Parameters.AddWithValue("@Pager", otherName.Pager)
              tempQuery2 &= ",Pager=@Pager"
            End If

            If otherName.AltPhone <> "" Then
              .Parameters.AddWithValue("@AltPhone", otherName.AltPhone)
              tempQuery2 &= ",AltPhone=@AltPhone"
            End If

            If otherName.Fax <> "" Then
              .Parameters.AddWithValue("@Fax", otherName.Fax)
              tempQuery2 &= ",Fax=@Fax"
            End If

            If otherName.Email <> "" Then
              .Parameters.AddWithValue("@Email", otherName.Email)
              tempQuery2 &= ",Email=@Email"
            End If

            If otherName.Contact <> "" Then
              .Parameters.AddWithValue("@Contact", otherName.Contact)
              tempQuery2 &= ",Contact=@Contact"
            End If

            If otherName.AltContact <> "" Then
              .Parameters.AddWithValue("@AltContact", otherName.AltContact)
              tempQuery2 &= ",AltContact=@AltContact"
            End If

            If otherName.AccountNumber <> "" Then
              .Parameters.AddWithValue("@AccountNumber", otherName.AccountNumber)
              tempQuery2 &= ",AccountNumber=@AccountNumber"
            End If

            If otherName.Notes <> "" Then
              .Parameters.AddWithValue("@Notes", otherName.Notes)
              tempQuery2 &= ",Notes=@Notes"
            End If

            If otherName.ExternalGUID <> "" Then
              .Parameters.AddWithValue("@ExternalGUID", otherName.ExternalGUID)
              tempQuery2 &= ",ExternalGUID=@ExternalGUID"
            End If

            ' LSData is always written as an empty string. This also means the SET list is never
            ' empty: a record with every field blank still yields Set LSData=@LSData once the
            ' comma is removed.
            .Parameters.AddWithValue("@LSData", "")
            tempQuery2 &= ",LSData=@LSData"
            ' UserData is set only when it has text, so an empty value never overwrites the
            ' UserData already stored in the row.
            If otherName.UserData <> "" Then
              .Parameters.AddWithValue("@UserData", otherName.UserData)
              tempQuery2 &= ",UserData=@UserData"
            End If


            ' If() gives an empty string when ListID is Nothing, so the parameter always has a
            ' value.
            .Parameters.AddWithValue("@ListID", If(otherName.ListID, ""))
            tempQuery2 &= " WHERE ListID=@ListID"
            ' For a record with TimeCreated empty and TimeModified set, the text starts UPDATE
            ' othername Set ,TimeModified=@TimeModified and becomes UPDATE othername Set
            ' TimeModified=@TimeModified. When TimeCreated is set there is no such comma and
            ' nothing changes.
            tempQuery2 = tempQuery2.Replace("UPDATE othername Set ,", "UPDATE othername Set ")


            .Connection = oConnAccess
            .CommandType = CommandType.Text
            .CommandText = tempQuery2
          End With

          ' The command is disposed after it runs; if ExecuteNonQuery throws, the Catch disposes
          ' it instead.
          commandAccess.ExecuteNonQuery()
          commandAccess.Dispose()
          ' gRowsUpdated and gRowsAdded are global totals and are not reset in this class.
          gRowsUpdated = gRowsUpdated + 1

        Else

          tempQuery3 = ""
          tempQuery4 = ""

          ' Column names go into tempQuery3 and placeholders into tempQuery4 in the same order, so
          ' the nth column always pairs with the nth value. ListID comes first and has no leading
          ' comma.
          tempQuery2 = "INSERT INTO othername ( "

          commandAccess = New OleDb.OleDbCommand
          With commandAccess
            .Parameters.Clear()

            ' Only non-empty fields are inserted; columns left out take whatever the table gives a
            ' new row.
            If otherName.ListID <> "" Then
              .Parameters.AddWithValue("@ListID", otherName.ListID)
              tempQuery3 &= "ListID"
              tempQuery4 &= "@ListID"
            End If

            If otherName.TimeCreated <> "" Then
              .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(otherName.TimeCreated))
              tempQuery3 &= ",TimeCreated"
              tempQuery4 &= ",@TimeCreated"
            End If

            If otherName.TimeModified <> "" Then
              .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(otherName.TimeModified))
              tempQuery3 &= ",TimeModified"
              tempQuery4 &= ",@TimeModified"
            End If

            If otherName.EditSequence <> "" Then
              .Parameters.AddWithValue("@EditSequence", otherName.EditSequence)
              tempQuery3 &= ",EditSequence"
              tempQuery4 &= ",@EditSequence"
            End If

            If otherName.Name <> "" Then
              .Parameters.AddWithValue("@Name", otherName.Name)
              tempQuery3 &= ",Name"
              tempQuery4 &= ",@Name"
            End If

            If otherName.IsActive <> "" Then
              .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(otherName.IsActive))
              tempQuery3 &= ",IsActive"
              tempQuery4 &= ",@IsActive"
            End If

            If otherName.CompanyName <> "" Then
              .Parameters.AddWithValue("@CompanyName", otherName.CompanyName)
              tempQuery3 &= ",CompanyName"
              tempQuery4 &= ",@CompanyName"
            End If

            If otherName.Salutation <> "" Then
              .Parameters.AddWithValue("@Salutation", otherName.Salutation)
              tempQuery3 &= ",Salutation"
              tempQuery4 &= ",@Salutation"
            End If

            If otherName.FirstName <> "" Then
              .Parameters.AddWithValue("@FirstName", otherName.FirstName)
              tempQuery3 &= ",FirstName"
              tempQuery4 &= ",@FirstName"
            End If

            If otherName.MiddleName <> "" Then
              .Parameters.AddWithValue("@MiddleName", otherName.MiddleName)
              tempQuery3 &= ",MiddleName"
              tempQuery4 &= ",@MiddleName"
            End If

            If otherName.LastName <> "" Then
              .Parameters.AddWithValue("@LastName", otherName.LastName)
              tempQuery3 &= ",LastName"
              tempQuery4 &= ",@LastName"
            End If

            If otherName.Suffix <> "" Then
              .Parameters.AddWithValue("@Suffix", otherName.Suffix)
              tempQuery3 &= ",Suffix"
              tempQuery4 &= ",@Suffix"
            End If

            If otherName.OtherNameAddress_Addr1 <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_Addr1", otherName.OtherNameAddress_Addr1)
              tempQuery3 &= ",OtherNameAddress_Addr1"
              tempQuery4 &= ",@OtherNameAddress_Addr1"
            End If

            If otherName.OtherNameAddress_Addr2 <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_Addr2", otherName.OtherNameAddress_Addr2)
              tempQuery3 &= ",OtherNameAddress_Addr2"
              tempQuery4 &= ",@OtherNameAddress_Addr2"
            End If

            If otherName.OtherNameAddress_Addr3 <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_Addr3", otherName.OtherNameAddress_Addr3)
              tempQuery3 &= ",OtherNameAddress_Addr3"
              tempQuery4 &= ",@OtherNameAddress_Addr3"
            End If

            If otherName.OtherNameAddress_Addr4 <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_Addr4", otherName.OtherNameAddress_Addr4)
              tempQuery3 &= ",OtherNameAddress_Addr4"
              tempQuery4 &= ",@OtherNameAddress_Addr4"
            End If

            If otherName.OtherNameAddress_Addr5 <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_Addr5", otherName.OtherNameAddress_Addr5)
              tempQuery3 &= ",OtherNameAddress_Addr5"
              tempQuery4 &= ",@OtherNameAddress_Addr5"
            End If

            If otherName.OtherNameAddress_City <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_City", otherName.OtherNameAddress_City)
              tempQuery3 &= ",OtherNameAddress_City"
              tempQuery4 &= ",@OtherNameAddress_City"
            End If

            If otherName.OtherNameAddress_State <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_State", otherName.OtherNameAddress_State)
              tempQuery3 &= ",OtherNameAddress_State"
              tempQuery4 &= ",@OtherNameAddress_State"
            End If

            If otherName.OtherNameAddress_PostalCode <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_PostalCode", otherName.OtherNameAddress_PostalCode)
              tempQuery3 &= ",OtherNameAddress_PostalCode"
              tempQuery4 &= ",@OtherNameAddress_PostalCode"
            End If

            If otherName.OtherNameAddress_Country <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_Country", otherName.OtherNameAddress_Country)
              tempQuery3 &= ",OtherNameAddress_Country"
              tempQuery4 &= ",@OtherNameAddress_Country"
            End If

            If otherName.OtherNameAddress_Note <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_Note", otherName.OtherNameAddress_Note)
              tempQuery3 &= ",OtherNameAddress_Note"
              tempQuery4 &= ",@OtherNameAddress_Note"
            End If

            If otherName.Phone <> "" Then
              .Parameters.AddWithValue("@Phone", otherName.Phone)
              tempQuery3 &= ",Phone"
              tempQuery4 &= ",@Phone"
            End If

            If otherName.Mobile <> "" Then
              .Parameters.AddWithValue("@Mobile", otherName.Mobile)
              tempQuery3 &= ",Mobile"
              tempQuery4 &= ",@Mobile"
            End If

            If otherName.Pager <> "" Then
              .Parameters.AddWithValue("@Pager", otherName.Pager)
              tempQuery3 &= ",Pager"
              tempQuery4 &= ",@Pager"
            End If

            If otherName.AltPhone <> "" Then
              .Parameters.AddWithValue("@AltPhone", otherName.AltPhone)
              tempQuery3 &= ",AltPhone"
              tempQuery4 &= ",@AltPhone"
            End If

            If otherName.Fax <> "" Then
              .Parameters.AddWithValue("@Fax", otherName.Fax)
              tempQuery3 &= ",Fax"
              tempQuery4 &= ",@Fax"
            End If

            If otherName.Email <> "" Then
              .Parameters.AddWithValue("@Email", otherName.Email)
              tempQuery3 &= ",Email"
              tempQuery4 &= ",@Email"
            End If

            If otherName.Contact <> "" Then
              .Parameters.AddWithValue("@Contact", otherName.Contact)
              tempQuery3 &= ",Contact"
              tempQuery4 &= ",@Contact"
            End If

            If otherName.AltContact <> "" Then
              .Parameters.AddWithValue("@AltContact", otherName.AltContact)
              tempQuery3 &= ",AltContact"
              tempQuery4 &= ",@AltContact"
            End If

            If otherName.AccountNumber <> "" Then
              .Parameters.AddWithValue("@AccountNumber", otherName.AccountNumber)
              tempQuery3 &= ",AccountNumber"
              tempQuery4 &= ",@AccountNumber"
            End If

            If otherName.Notes <> "" Then
              .Parameters.AddWithValue("@Notes", otherName.Notes)
              tempQuery3 &= ",Notes"
              tempQuery4 &= ",@Notes"
            End If

            If otherName.ExternalGUID <> "" Then
              .Parameters.AddWithValue("@ExternalGUID", otherName.ExternalGUID)
              tempQuery3 &= ",ExternalGUID"
              tempQuery4 &= ",@ExternalGUID"
            End If

            ' LSData is not part of the INSERT, unlike the UPDATE, which always writes it.
            If otherName.UserData <> "" Then
              .Parameters.AddWithValue("@UserData", otherName.UserData)
              tempQuery3 &= ",UserData"
              tempQuery4 &= ",@UserData"
            End If

            ' With ListID, Name and IsActive set, the text becomes INSERT INTO othername (
            ' ListID,Name,IsActive ) VALUES ( @ListID,@Name,@IsActive ).
            tempQuery2 &= tempQuery3 & " ) VALUES ( " & tempQuery4 & " )"

            .Connection = oConnAccess
            .CommandType = CommandType.Text
            .CommandText = tempQuery2

          End With

          commandAccess.ExecuteNonQuery()
          commandAccess.Dispose()
          gRowsAdded = gRowsAdded + 1

        End If

      Catch ex As Exception
        ' Disposes the command here because the normal Dispose line was skipped. The partial SQL
        ' text is logged with the ListID so that the failing record can be found.
        If commandAccess IsNot Nothing Then commandAccess.Dispose()
        glog.LogEntry(gError, "Error Populating Access db. ListID:" & otherName.ListID & ". " & tempQuery2 & " " & ex.Message, gMyName, False)
        NewError(TableNameQB, "Populating Access", ex.Message, otherName.ListID, Nothing)
      End Try

    Next
  End Sub

  ''' <summary>
  ''' Same field rules as AccessPopulate, over oConnSQL; DatabaseType.Azure also comes here.
  ''' SqlClient binds parameters by name, so in this routine the order of the AddWithValue calls
  ''' does not decide which value fills which placeholder.
  ''' </summary>
  Private Sub SQLServerPopulate()
    Dim tempQuery As String = ""
    Dim tempQuery2 As String = ""
    Dim tempQuery3 As String = ""
    Dim tempQuery4 As String = ""
    ' Starts at 0 so that, with no lookup, the insert branch is taken.
    Dim ret0 As Object = 0


    For Each otherName As OtherName In otherNameList

      Try
        ' The cancel check sits inside the per-record Try; Exit Sub leaves the loop, and records
        ' already written stay written.
        If gCancel Then
          RaiseEvent CancelEvent()
          Exit Sub
        End If
        gRecordSent = gRecordSent + 1
        tempQuery2 = ""
        RaiseEvent StatusEvent("Sending to database: OtherName")
        RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

        ' Same three conditions as the Access writer; during a refresh or a modify read-back,
        ' mRefreshing alone makes the lookup run.
        If (gSupportUserDataField Or gAppendData = "" Or mRefreshing) Then
          tempQuery = "SELECT COUNT(*) FROM othername" & " WHERE ListID = @ListID"
          commandSQL = New SqlClient.SqlCommand(tempQuery, oConnSQL)
          commandSQL.Parameters.AddWithValue("@ListID", otherName.ListID)
          ' COUNT(*) comes back as an Integer in the Object, and 0 means no row with this ListID
          ' exists.
          ret0 = commandSQL.ExecuteScalar
          commandSQL.Dispose()
        End If


        ' One or more matching rows leads to an UPDATE of all of them; the WHERE clause filters on
        ' ListID alone.
        If ret0 > 0 Then

          ' Built the same way as the Access UPDATE: TimeCreated without a comma, every later
          ' field with one, and the stray comma removed at the end.
          tempQuery2 = "UPDATE othername Set "

          commandSQL = New SqlClient.SqlCommand
          With commandSQL
            .Parameters.Clear()
            If otherName.TimeCreated <> "" Then
              ' AddWithValue takes the SQL type from the .NET value, so times go as DateTime and
              ' the text fields as strings.
              .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(otherName.TimeCreated))
              tempQuery2 &= "TimeCreated=@TimeCreated"
            End If

            If otherName.TimeModified <> "" Then
              .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(otherName.TimeModified))
              tempQuery2 &= ",TimeModified=@TimeModified"
            End If

            If otherName.EditSequence <> "" Then
              .Parameters.AddWithValue("@EditSequence", otherName.EditSequence)
              tempQuery2 &= ",EditSequence=@EditSequence"
            End If

            If otherName.Name <> "" Then
              .Parameters.AddWithValue("@Name", otherName.Name)
              tempQuery2 &= ",Name=@Name"
            End If

            If otherName.IsActive <> "" Then
              ' A value other than true or false throws in Convert.ToBoolean, and the record is
              ' logged and skipped.
              .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(otherName.IsActive))
              tempQuery2 &= ",IsActive=@IsActive"
            End If

            If otherName.CompanyName <> "" Then
              .Parameters.AddWithValue("@CompanyName", otherName.CompanyName)
              tempQuery2 &= ",CompanyName=@CompanyName"
            End If

            If otherName.Salutation <> "" Then
              .Parameters.AddWithValue("@Salutation", otherName.Salutation)
              tempQuery2 &= ",Salutation=@Salutation"
            End If

            If otherName.FirstName <> "" Then
              .Parameters.AddWithValue("@FirstName", otherName.FirstName)
              tempQuery2 &= ",FirstName=@FirstName"
            End If

            If otherName.MiddleName <> "" Then
              .Parameters.AddWithValue("@MiddleName", otherName.MiddleName)
              tempQuery2 &= ",MiddleName=@MiddleName"
            End If

            If otherName.LastName <> "" Then
              .Parameters.AddWithValue("@LastName", otherName.LastName)
              tempQuery2 &= ",LastName=@LastName"
            End If

            If otherName.Suffix <> "" Then
              .Parameters.AddWithValue("@Suffix", otherName.Suffix)
              tempQuery2 &= ",Suffix=@Suffix"
            End If

            If otherName.OtherNameAddress_Addr1 <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_Addr1", otherName.OtherNameAddress_Addr1)
              tempQuery2 &= ",OtherNameAddress_Addr1=@OtherNameAddress_Addr1"
            End If

            If otherName.OtherNameAddress_Addr2 <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_Addr2", otherName.OtherNameAddress_Addr2)
              tempQuery2 &= ",OtherNameAddress_Addr2=@OtherNameAddress_Addr2"
            End If

            If otherName.OtherNameAddress_Addr3 <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_Addr3", otherName.OtherNameAddress_Addr3)
              tempQuery2 &= ",OtherNameAddress_Addr3=@OtherNameAddress_Addr3"
            End If

            If otherName.OtherNameAddress_Addr4 <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_Addr4", otherName.OtherNameAddress_Addr4)
              tempQuery2 &= ",OtherNameAddress_Addr4=@OtherNameAddress_Addr4"
            End If

            If otherName.OtherNameAddress_Addr5 <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_Addr5", otherName.OtherNameAddress_Addr5)
              tempQuery2 &= ",OtherNameAddress_Addr5=@OtherNameAddress_Addr5"
            End If

            If otherName.OtherNameAddress_City <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_City", otherName.OtherNameAddress_City)
              tempQuery2 &= ",OtherNameAddress_City=@OtherNameAddress_City"
            End If

            If otherName.OtherNameAddress_State <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_State", otherName.OtherNameAddress_State)
              tempQuery2 &= ",OtherNameAddress_State=@OtherNameAddress_State"
            End If

            If otherName.OtherNameAddress_PostalCode <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_PostalCode", otherName.OtherNameAddress_PostalCode)
              tempQuery2 &= ",OtherNameAddress_PostalCode=@OtherNameAddress_PostalCode"
            End If

            If otherName.OtherNameAddress_Country <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_Country", otherName.OtherNameAddress_Country)
              tempQuery2 &= ",OtherNameAddress_Country=@OtherNameAddress_Country"
            End If

            If otherName.OtherNameAddress_Note <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_Note", otherName.OtherNameAddress_Note)
              tempQuery2 &= ",OtherNameAddress_Note=@OtherNameAddress_Note"
            End If

            If otherName.Phone <> "" Then
              .Parameters.AddWithValue("@Phone", otherName.Phone)
              tempQuery2 &= ",Phone=@Phone"
            End If

            If otherName.Mobile <> "" Then
              .Parameters.AddWithValue("@Mobile", otherName.Mobile)
              tempQuery2 &= ",Mobile=@Mobile"
            End If

            If otherName.Pager <> "" Then
              .Parameters.AddWithValue("@Pager", otherName.Pager)
              tempQuery2 &= ",Pager=@Pager"
            End If

            If otherName.AltPhone <> "" Then
              .Parameters.AddWithValue("@AltPhone", otherName.AltPhone)
              tempQuery2 &= ",AltPhone=@AltPhone"
            End If

            If otherName.Fax <> "" Then
              .Parameters.AddWithValue("@Fax", otherName.Fax)
              tempQuery2 &= ",Fax=@Fax"
            End If

            If otherName.Email <> "" Then
              .Parameters.AddWithValue("@Email", otherName.Email)
              tempQuery2 &= ",Email=@Email"
            End If

            If otherName.Contact <> "" Then
              .Parameters.AddWithValue("@Contact", otherName.Contact)
              tempQuery2 &= ",Contact=@Contact"
            End If

            If otherName.AltContact <> "" Then
              .Parameters.AddWithValue("@AltContact", otherName.AltContact)
              tempQuery2 &= ",AltContact=@AltContact"
            End If

            If otherName.AccountNumber <> "" Then
              .Parameters.AddWithValue("@AccountNumber", otherName.AccountNumber)
              tempQuery2 &= ",AccountNumber=@AccountNumber"
            End If

            If otherName.Notes <> "" Then
              .Parameters.AddWithValue("@Notes", otherName.Notes)
              tempQuery2 &= ",Notes=@Notes"
            End If

            If otherName.ExternalGUID <> "" Then
              .Parameters.AddWithValue("@ExternalGUID", otherName.ExternalGUID)
              tempQuery2 &= ",ExternalGUID=@ExternalGUID"
            End If

            ' Written on every update, so any LSData stored in a row is cleared whenever
            ' QuickBooks data is written over it.
            .Parameters.AddWithValue("@LSData", "")
            tempQuery2 &= ",LSData=@LSData"
            ' A blank UserData leaves the stored value alone, which keeps user-entered data across
            ' refreshes.
            If otherName.UserData <> "" Then
              .Parameters.AddWithValue("@UserData", otherName.UserData)
              tempQuery2 &= ",UserData=@UserData"
            End If


            .Parameters.AddWithValue("@ListID", If(otherName.ListID, ""))
            tempQuery2 &= " WHERE ListID=@ListID"
            ' Removes the comma left behind when TimeCreated was empty; otherwise the text has no
            ' such comma and the Replace changes nothing.
            tempQuery2 = tempQuery2.Replace("UPDATE othername Set ,", "UPDATE othername Set ")


            .Connection = oConnSQL
            .CommandType = CommandType.Text
            .CommandText = tempQuery2
          End With

          commandSQL.ExecuteNonQuery()
          commandSQL.Dispose()
          ' Counted only after ExecuteNonQuery returned without an exception.
          gRowsUpdated = gRowsUpdated + 1

        Else

          tempQuery3 = ""
          tempQuery4 = ""

          ' Column and value lists are built in step, as in the Access INSERT.
          tempQuery2 = "INSERT INTO othername ( "

          commandSQL = New SqlClient.SqlCommand
          With commandSQL
            .Parameters.Clear()

            ' ListID opens the column list; every later column is added with a leading comma.
            If otherName.ListID <> "" Then
              .Parameters.AddWithValue("@ListID", otherName.ListID)
              tempQuery3 &= "ListID"
              tempQuery4 &= "@ListID"
            End If

            If otherName.TimeCreated <> "" Then
              .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(otherName.TimeCreated))
              tempQuery3 &= ",TimeCreated"
              tempQuery4 &= ",@TimeCreated"
            End If

            If otherName.TimeModified <> "" Then
              .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(otherName.TimeModified))
              tempQuery3 &= ",TimeModified"
              tempQuery4 &= ",@TimeModified"
            End If

            If otherName.EditSequence <> "" Then
              .Parameters.AddWithValue("@EditSequence", otherName.EditSequence)
              tempQuery3 &= ",EditSequence"
              tempQuery4 &= ",@EditSequence"
            End If

            If otherName.Name <> "" Then
              .Parameters.AddWithValue("@Name", otherName.Name)
              tempQuery3 &= ",Name"
              tempQuery4 &= ",@Name"
            End If

            If otherName.IsActive <> "" Then
              .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(otherName.IsActive))
              tempQuery3 &= ",IsActive"
              tempQuery4 &= ",@IsActive"
            End If

            If otherName.CompanyName <> "" Then
              .Parameters.AddWithValue("@CompanyName", otherName.CompanyName)
              tempQuery3 &= ",CompanyName"
              tempQuery4 &= ",@CompanyName"
            End If

            If otherName.Salutation <> "" Then
              .Parameters.AddWithValue("@Salutation", otherName.Salutation)
              tempQuery3 &= ",Salutation"
              tempQuery4 &= ",@Salutation"
            End If

            If otherName.FirstName <> "" Then
              .Parameters.AddWithValue("@FirstName", otherName.FirstName)
              tempQuery3 &= ",FirstName"
              tempQuery4 &= ",@FirstName"
            End If

            If otherName.MiddleName <> "" Then
              .Parameters.AddWithValue("@MiddleName", otherName.MiddleName)
              tempQuery3 &= ",MiddleName"
              tempQuery4 &= ",@MiddleName"
            End If

            If otherName.LastName <> "" Then
              .Parameters.AddWithValue("@LastName", otherName.LastName)
              tempQuery3 &= ",LastName"
              tempQuery4 &= ",@LastName"
            End If

            If otherName.Suffix <> "" Then
              .Parameters.AddWithValue("@Suffix", otherName.Suffix)
              tempQuery3 &= ",Suffix"
              tempQuery4 &= ",@Suffix"
            End If

            If otherName.OtherNameAddress_Addr1 <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_Addr1", otherName.OtherNameAddress_Addr1)
              tempQuery3 &= ",OtherNameAddress_Addr1"
              tempQuery4 &= ",@OtherNameAddress_Addr1"
            End If

            If otherName.OtherNameAddress_Addr2 <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_Addr2", otherName.OtherNameAddress_Addr2)
              tempQuery3 &= ",OtherNameAddress_Addr2"
              tempQuery4 &= ",@OtherNameAddress_Addr2"
            End If

            If otherName.OtherNameAddress_Addr3 <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_Addr3", otherName.OtherNameAddress_Addr3)
              tempQuery3 &= ",OtherNameAddress_Addr3"
              tempQuery4 &= ",@OtherNameAddress_Addr3"
            End If

            If otherName.OtherNameAddress_Addr4 <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_Addr4", otherName.OtherNameAddress_Addr4)
              tempQuery3 &= ",OtherNameAddress_Addr4"
              tempQuery4 &= ",@OtherNameAddress_Addr4"
            End If

            If otherName.OtherNameAddress_Addr5 <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_Addr5", otherName.OtherNameAddress_Addr5)
              tempQuery3 &= ",OtherNameAddress_Addr5"
              tempQuery4 &= ",@OtherNameAddress_Addr5"
            End If

            If otherName.OtherNameAddress_City <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_City", otherName.OtherNameAddress_City)
              tempQuery3 &= ",OtherNameAddress_City"
              tempQuery4 &= ",@OtherNameAddress_City"
            End If

            If otherName.OtherNameAddress_State <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_State", otherName.OtherNameAddress_State)
              tempQuery3 &= ",OtherNameAddress_State"
              tempQuery4 &= ",@OtherNameAddress_State"
            End If

            If otherName.OtherNameAddress_PostalCode <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_PostalCode", otherName.OtherNameAddress_PostalCode)
              tempQuery3 &= ",OtherNameAddress_PostalCode"
              tempQuery4 &= ",@OtherNameAddress_PostalCode"
            End If

            If otherName.OtherNameAddress_Country <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_Country", otherName.OtherNameAddress_Country)
              tempQuery3 &= ",OtherNameAddress_Country"
              tempQuery4 &= ",@OtherNameAddress_Country"
            End If

            If otherName.OtherNameAddress_Note <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_Note", otherName.OtherNameAddress_Note)
              tempQuery3 &= ",OtherNameAddress_Note"
              tempQuery4 &= ",@OtherNameAddress_Note"
            End If

            If otherName.Phone <> "" Then
              .Parameters.AddWithValue("@Phone", otherName.Phone)
              tempQuery3 &= ",Phone"
              tempQuery4 &= ",@Phone"
            End If

            If otherName.Mobile <> "" Then
              .Parameters.AddWithValue("@Mobile", otherName.Mobile)
              tempQuery3 &= ",Mobile"
              tempQuery4 &= ",@Mobile"
            End If

            If otherName.Pager <> "" Then
              .Parameters.AddWithValue("@Pager", otherName.Pager)
              tempQuery3 &= ",Pager"
              tempQuery4 &= ",@Pager"
            End If

            If otherName.AltPhone <> "" Then
              .Parameters.AddWithValue("@AltPhone", otherName.AltPhone)
              tempQuery3 &= ",AltPhone"
              tempQuery4 &= ",@AltPhone"
            End If

            If otherName.Fax <> "" Then
              .Parameters.AddWithValue("@Fax", otherName.Fax)
              tempQuery3 &= ",Fax"
              tempQuery4 &= ",@Fax"
            End If

            If otherName.Email <> "" Then
              .Parameters.AddWithValue("@Email", otherName.Email)
              tempQuery3 &= ",Email"
              tempQuery4 &= ",@Email"
            End If

            If otherName.Contact <> "" Then
              .Parameters.AddWithValue("@Contact", otherName.Contact)
              tempQuery3 &= ",Contact"
              tempQuery4 &= ",@Contact"
            End If

            If otherName.AltContact <> "" Then
              .Parameters.AddWithValue("@AltContact", otherName.AltContact)
              tempQuery3 &= ",AltContact"
              tempQuery4 &= ",@AltContact"
            End If

            If otherName.AccountNumber <> "" Then
              .Parameters.AddWithValue("@AccountNumber", otherName.AccountNumber)
              tempQuery3 &= ",AccountNumber"
              tempQuery4 &= ",@AccountNumber"
            End If

            If otherName.Notes <> "" Then
              .Parameters.AddWithValue("@Notes", otherName.Notes)
              tempQuery3 &= ",Notes"
              tempQuery4 &= ",@Notes"
            End If

            If otherName.ExternalGUID <> "" Then
              .Parameters.AddWithValue("@ExternalGUID", otherName.ExternalGUID)
              tempQuery3 &= ",ExternalGUID"
              tempQuery4 &= ",@ExternalGUID"
            End If

            If otherName.UserData <> "" Then
              .Parameters.AddWithValue("@UserData", otherName.UserData)
              tempQuery3 &= ",UserData"
              tempQuery4 &= ",@UserData"
            End If

            ' Joins the two lists into one statement, e.g. INSERT INTO othername ( ListID,Name )
            ' VALUES ( @ListID,@Name ).
            tempQuery2 &= tempQuery3 & " ) VALUES ( " & tempQuery4 & " )"

            .Connection = oConnSQL
            .CommandType = CommandType.Text
            .CommandText = tempQuery2

          End With

          commandSQL.ExecuteNonQuery()
          commandSQL.Dispose()
          gRowsAdded = gRowsAdded + 1

        End If

      Catch ex As Exception
        ' Disposes the command left open by the failed statement before logging; the loop then
        ' moves to the next record.
        If commandSQL IsNot Nothing Then commandSQL.Dispose()
        glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & otherName.ListID & ". " & tempQuery2 & " " & ex.Message, gMyName, False)
        NewError(TableNameQB, "Populating Sql server db", ex.Message, otherName.ListID, Nothing)
      End Try

    Next
  End Sub

  ''' <summary>
  ''' Same flow as the other writers, over oConnMySQL, with MySqlCommand and @ placeholders. The
  ''' MySQL client matches parameters by name.
  ''' </summary>
  Private Sub MySQLServerPopulate()
    Dim tempQuery As String = ""
    Dim tempQuery2 As String = ""
    Dim tempQuery3 As String = ""
    Dim tempQuery4 As String = ""
    ' Starts at 0 so that, with no lookup, the insert branch is chosen.
    Dim ret0 As Object = 0


    For Each otherName As OtherName In otherNameList

      Try
        If gCancel Then
          RaiseEvent CancelEvent()
          Exit Sub
        End If
        gRecordSent = gRecordSent + 1
        tempQuery2 = ""
        RaiseEvent StatusEvent("Sending to database: OtherName")
        RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

        ' The lookup depends on the same three values as in the other writers, and nothing in this
        ' loop changes them.
        If (gSupportUserDataField Or gAppendData = "" Or mRefreshing) Then
          tempQuery = "SELECT COUNT(*) FROM othername" & " WHERE ListID = @ListID"
          commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(tempQuery, oConnMySQL)
          commandMySQL.Parameters.AddWithValue("@ListID", otherName.ListID)
          ' MySQL returns COUNT(*) as a 64-bit integer; the late-bound comparison with 0 below
          ' still works on it.
          ret0 = commandMySQL.ExecuteScalar()
          commandMySQL.Dispose()
        End If


        ' A positive count updates the row found; 0 inserts a new one.
        If ret0 > 0 Then

          ' The SET list starts empty and grows one non-empty field at a time; a missing
          ' TimeCreated leaves a leading comma for the Replace below.
          tempQuery2 = "UPDATE othername Set "

          commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
          With commandMySQL
            .Parameters.Clear()
            If otherName.TimeCreated <> "" Then
              ' The parsed DateTime is sent as a date value, not as the QuickBooks text.
              .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(otherName.TimeCreated))
              tempQuery2 &= "TimeCreated=@TimeCreated"
            End If

            If otherName.TimeModified <> "" Then
              .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(otherName.TimeModified))
              tempQuery2 &= ",TimeModified=@TimeModified"
            End If

            If otherName.EditSequence <> "" Then
              .Parameters.AddWithValue("@EditSequence", otherName.EditSequence)
              tempQuery2 &= ",EditSequence=@EditSequence"
            End If

            If otherName.Name <> "" Then
              .Parameters.AddWithValue("@Name", otherName.Name)
              tempQuery2 &= ",Name=@Name"
            End If

            If otherName.IsActive <> "" Then
              ' Converted to Boolean before sending, as in the Access and SQL Server writers.
              .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(otherName.IsActive))
              tempQuery2 &= ",IsActive=@IsActive"
            End If

            If otherName.CompanyName <> "" Then
              .Parameters.AddWithValue("@CompanyName", otherName.CompanyName)
              tempQuery2 &= ",CompanyName=@CompanyName"
            End If

            If otherName.Salutation <> "" Then
              .Parameters.AddWithValue("@Salutation", otherName.Salutation)
              tempQuery2 &= ",Salutation=@Salutation"
            End If

            If otherName.FirstName <> "" Then
              .Parameters.AddWithValue("@FirstName", otherName.FirstName)
              tempQuery2 &= ",FirstName=@FirstName"
            End If

            If otherName.MiddleName <> "" Then
              .Parameters.AddWithValue("@MiddleName", otherName.MiddleName)
              tempQuery2 &= ",MiddleName=@MiddleName"
            End If

            If otherName.LastName <> "" Then
              .Parameters.AddWithValue("@LastName", otherName.LastName)
              tempQuery2 &= ",LastName=@LastName"
            End If

            If otherName.Suffix <> "" Then
              .Parameters.AddWithValue("@Suffix", otherName.Suffix)
              tempQuery2 &= ",Suffix=@Suffix"
            End If

            If otherName.OtherNameAddress_Addr1 <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_Addr1", otherName.OtherNameAddress_Addr1)
              tempQuery2 &= ",OtherNameAddress_Addr1=@OtherNameAddress_Addr1"
            End If

            If otherName.OtherNameAddress_Addr2 <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_Addr2", otherName.OtherNameAddress_Addr2)
              tempQuery2 &= ",OtherNameAddress_Addr2=@OtherNameAddress_Addr2"
            End If

            If otherName.OtherNameAddress_Addr3 <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_Addr3", otherName.OtherNameAddress_Addr3)
              tempQuery2 &= ",OtherNameAddress_Addr3=@OtherNameAddress_Addr3"
            End If

            If otherName.OtherNameAddress_Addr4 <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_Addr4", otherName.OtherNameAddress_Addr4)
              tempQuery2 &= ",OtherNameAddress_Addr4=@OtherNameAddress_Addr4"
            End If

            If otherName.OtherNameAddress_Addr5 <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_Addr5", otherName.OtherNameAddress_Addr5)
              tempQuery2 &= ",OtherNameAddress_Addr5=@OtherNameAddress_Addr5"
            End If

            If otherName.OtherNameAddress_City <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_City", otherName.OtherNameAddress_City)
              tempQuery2 &= ",OtherNameAddress_City=@OtherNameAddress_City"
            End If

            If otherName.OtherNameAddress_State <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_State", otherName.OtherNameAddress_State)
              tempQuery2 &= ",OtherNameAddress_State=@OtherNameAddress_State"
            End If

            If otherName.OtherNameAddress_PostalCode <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_PostalCode", otherName.OtherNameAddress_PostalCode)
              tempQuery2 &= ",OtherNameAddress_PostalCode=@OtherNameAddress_PostalCode"
            End If

            If otherName.OtherNameAddress_Country <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_Country", otherName.OtherNameAddress_Country)
              tempQuery2 &= ",OtherNameAddress_Country=@OtherNameAddress_Country"
            End If

            If otherName.OtherNameAddress_Note <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_Note", otherName.OtherNameAddress_Note)
              tempQuery2 &= ",OtherNameAddress_Note=@OtherNameAddress_Note"
            End If

            If otherName.Phone <> "" Then
              .Parameters.AddWithValue("@Phone", otherName.Phone)
              tempQuery2 &= ",Phone=@Phone"
            End If

            If otherName.Mobile <> "" Then
              .Parameters.AddWithValue("@Mobile", otherName.Mobile)
              tempQuery2 &= ",Mobile=@Mobile"
            End If

            If otherName.Pager <> "" Then
              .Parameters.AddWithValue("@Pager", otherName.Pager)
              tempQuery2 &= ",Pager=@Pager"
            End If

            If otherName.AltPhone <> "" Then
              .Parameters.AddWithValue("@AltPhone", otherName.AltPhone)
              tempQuery2 &= ",AltPhone=@AltPhone"
            End If

            If otherName.Fax <> "" Then
              .Parameters.AddWithValue("@Fax", otherName.Fax)
              tempQuery2 &= ",Fax=@Fax"
            End If

            If otherName.Email <> "" Then
              .Parameters.AddWithValue("@Email", otherName.Email)
              tempQuery2 &= ",Email=@Email"
            End If

            If otherName.Contact <> "" Then
              .Parameters.AddWithValue("@Contact", otherName.Contact)
              tempQuery2 &= ",Contact=@Contact"
            End If

            If otherName.AltContact <> "" Then
              .Parameters.AddWithValue("@AltContact", otherName.AltContact)
              tempQuery2 &= ",AltContact=@AltContact"
            End If

            If otherName.AccountNumber <> "" Then
              .Parameters.AddWithValue("@AccountNumber", otherName.AccountNumber)
              tempQuery2 &= ",AccountNumber=@AccountNumber"
            End If

            If otherName.Notes <> "" Then
              .Parameters.AddWithValue("@Notes", otherName.Notes)
              tempQuery2 &= ",Notes=@Notes"
            End If

            If otherName.ExternalGUID <> "" Then
              .Parameters.AddWithValue("@ExternalGUID", otherName.ExternalGUID)
              tempQuery2 &= ",ExternalGUID=@ExternalGUID"
            End If

            ' Always included, which keeps the SET list non-empty even when every optional field
            ' is blank.
            .Parameters.AddWithValue("@LSData", "")
            tempQuery2 &= ",LSData=@LSData"
            If otherName.UserData <> "" Then
              .Parameters.AddWithValue("@UserData", otherName.UserData)
              tempQuery2 &= ",UserData=@UserData"
            End If


            ' @ListID is the key of the WHERE clause; an empty string is used when ListID is
            ' Nothing.
            .Parameters.AddWithValue("@ListID", If(otherName.ListID, ""))
            tempQuery2 &= " WHERE ListID=@ListID"
            ' Removes the comma that follows Set when TimeCreated was empty.
            tempQuery2 = tempQuery2.Replace("UPDATE othername Set ,", "UPDATE othername Set ")


            .Connection = oConnMySQL
            .CommandType = CommandType.Text
            .CommandText = tempQuery2
          End With

          commandMySQL.ExecuteNonQuery()
          commandMySQL.Dispose()
          gRowsUpdated = gRowsUpdated + 1

        Else

          tempQuery3 = ""
          tempQuery4 = ""

          ' Builds the column list and the value list side by side so they stay in the same order.
          tempQuery2 = "INSERT INTO othername ( "

          commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
          With commandMySQL
            .Parameters.Clear()

            If otherName.ListID <> "" Then
              .Parameters.AddWithValue("@ListID", otherName.ListID)
              tempQuery3 &= "ListID"
              tempQuery4 &= "@ListID"
            End If

            If otherName.TimeCreated <> "" Then
              .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(otherName.TimeCreated))
              tempQuery3 &= ",TimeCreated"
              tempQuery4 &= ",@TimeCreated"
            End If

            If otherName.TimeModified <> "" Then
              .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(otherName.TimeModified))
              tempQuery3 &= ",TimeModified"
              tempQuery4 &= ",@TimeModified"
            End If

            If otherName.EditSequence <> "" Then
              .Parameters.AddWithValue("@EditSequence", otherName.EditSequence)
              tempQuery3 &= ",EditSequence"
              tempQuery4 &= ",@EditSequence"
            End If

            If otherName.Name <> "" Then
              .Parameters.AddWithValue("@Name", otherName.Name)
              tempQuery3 &= ",Name"
              tempQuery4 &= ",@Name"
            End If

            If otherName.IsActive <> "" Then
              .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(otherName.IsActive))
              tempQuery3 &= ",IsActive"
              tempQuery4 &= ",@IsActive"
            End If

            If otherName.CompanyName <> "" Then
              .Parameters.AddWithValue("@CompanyName", otherName.CompanyName)
              tempQuery3 &= ",CompanyName"
              tempQuery4 &= ",@CompanyName"
            End If

            If otherName.Salutation <> "" Then
              .Parameters.AddWithValue("@Salutation", otherName.Salutation)
              tempQuery3 &= ",Salutation"
              tempQuery4 &= ",@Salutation"
            End If

            If otherName.FirstName <> "" Then
              .Parameters.AddWithValue("@FirstName", otherName.FirstName)
              tempQuery3 &= ",FirstName"
              tempQuery4 &= ",@FirstName"
            End If

            If otherName.MiddleName <> "" Then
              .Parameters.AddWithValue("@MiddleName", otherName.MiddleName)
              tempQuery3 &= ",MiddleName"
              tempQuery4 &= ",@MiddleName"
            End If

            If otherName.LastName <> "" Then
              .Parameters.AddWithValue("@LastName", otherName.LastName)
              tempQuery3 &= ",LastName"
              tempQuery4 &= ",@LastName"
            End If

            If otherName.Suffix <> "" Then
              .Parameters.AddWithValue("@Suffix", otherName.Suffix)
              tempQuery3 &= ",Suffix"
              tempQuery4 &= ",@Suffix"
            End If

            If otherName.OtherNameAddress_Addr1 <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_Addr1", otherName.OtherNameAddress_Addr1)
              tempQuery3 &= ",OtherNameAddress_Addr1"
              tempQuery4 &= ",@OtherNameAddress_Addr1"
            End If

            If otherName.OtherNameAddress_Addr2 <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_Addr2", otherName.OtherNameAddress_Addr2)
              tempQuery3 &= ",OtherNameAddress_Addr2"
              tempQuery4 &= ",@OtherNameAddress_Addr2"
            End If

            If otherName.OtherNameAddress_Addr3 <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_Addr3", otherName.OtherNameAddress_Addr3)
              tempQuery3 &= ",OtherNameAddress_Addr3"
              tempQuery4 &= ",@OtherNameAddress_Addr3"
            End If

            If otherName.OtherNameAddress_Addr4 <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_Addr4", otherName.OtherNameAddress_Addr4)
              tempQuery3 &= ",OtherNameAddress_Addr4"
              tempQuery4 &= ",@OtherNameAddress_Addr4"
            End If

            If otherName.OtherNameAddress_Addr5 <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_Addr5", otherName.OtherNameAddress_Addr5)
              tempQuery3 &= ",OtherNameAddress_Addr5"
              tempQuery4 &= ",@OtherNameAddress_Addr5"
            End If

            If otherName.OtherNameAddress_City <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_City", otherName.OtherNameAddress_City)
              tempQuery3 &= ",OtherNameAddress_City"
              tempQuery4 &= ",@OtherNameAddress_City"
            End If

            If otherName.OtherNameAddress_State <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_State", otherName.OtherNameAddress_State)
              tempQuery3 &= ",OtherNameAddress_State"
              tempQuery4 &= ",@OtherNameAddress_State"
            End If

            If otherName.OtherNameAddress_PostalCode <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_PostalCode", otherName.OtherNameAddress_PostalCode)
              tempQuery3 &= ",OtherNameAddress_PostalCode"
              tempQuery4 &= ",@OtherNameAddress_PostalCode"
            End If

            If otherName.OtherNameAddress_Country <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_Country", otherName.OtherNameAddress_Country)
              tempQuery3 &= ",OtherNameAddress_Country"
              tempQuery4 &= ",@OtherNameAddress_Country"
            End If

            If otherName.OtherNameAddress_Note <> "" Then
              .Parameters.AddWithValue("@OtherNameAddress_Note", otherName.OtherNameAddress_Note)
              tempQuery3 &= ",OtherNameAddress_Note"
              tempQuery4 &= ",@OtherNameAddress_Note"
            End If

            If otherName.Phone <> "" Then
              .Parameters.AddWithValue("@Phone", otherName.Phone)
              tempQuery3 &= ",Phone"
              tempQuery4 &= ",@Phone"
            End If

            If otherName.Mobile <> "" Then
              .Parameters.AddWithValue("@Mobile", otherName.Mobile)
              tempQuery3 &= ",Mobile"
              tempQuery4 &= ",@Mobile"
            End If

            If otherName.Pager <> "" Then
              .Parameters.AddWithValue("@Pager", otherName.Pager)
              tempQuery3 &= ",Pager"
              tempQuery4 &= ",@Pager"
            End If

            If otherName.AltPhone <> "" Then
              .Parameters.AddWithValue("@AltPhone", otherName.AltPhone)
              tempQuery3 &= ",AltPhone"
              tempQuery4 &= ",@AltPhone"
            End If

            If otherName.Fax <> "" Then
              .Parameters.AddWithValue("@Fax", otherName.Fax)
              tempQuery3 &= ",Fax"
              tempQuery4 &= ",@Fax"
            End If

            If otherName.Email <> "" Then
              .Parameters.AddWithValue("@Email", otherName.Email)
              tempQuery3 &= ",Email"
              tempQuery4 &= ",@Email"
            End If

            If otherName.Contact <> "" Then
              .Parameters.AddWithValue("@Contact", otherName.Contact)
              tempQuery3 &= ",Contact"
              tempQuery4 &= ",@Contact"
            End If

            If otherName.AltContact <> "" Then
              .Parameters.AddWithValue("@AltContact", otherName.AltContact)
              tempQuery3 &= ",AltContact"
              tempQuery4 &= ",@AltContact"
            End If

            If otherName.AccountNumber <> "" Then
              .Parameters.AddWithValue("@AccountNumber", otherName.AccountNumber)
              tempQuery3 &= ",AccountNumber"
              tempQuery4 &= ",@AccountNumber"
            End If

            If otherName.Notes <> "" Then
              .Parameters.AddWithValue("@Notes", otherName.Notes)
              tempQuery3 &= ",Notes"
              tempQuery4 &= ",@Notes"
            End If

            If otherName.ExternalGUID <> "" Then
              .Parameters.AddWithValue("@ExternalGUID", otherName.ExternalGUID)
              tempQuery3 &= ",ExternalGUID"
              tempQuery4 &= ",@ExternalGUID"
            End If

            If otherName.UserData <> "" Then
              .Parameters.AddWithValue("@UserData", otherName.UserData)
              tempQuery3 &= ",UserData"
              tempQuery4 &= ",@UserData"
            End If

            ' For a record with only ListID and Email set, the text is INSERT INTO othername (
            ' ListID,Email ) VALUES ( @ListID,@Email ).
            tempQuery2 &= tempQuery3 & " ) VALUES ( " & tempQuery4 & " )"

            .Connection = oConnMySQL
            .CommandType = CommandType.Text
            .CommandText = tempQuery2

          End With

          commandMySQL.ExecuteNonQuery()
          commandMySQL.Dispose()
          gRowsAdded = gRowsAdded + 1

        End If

      Catch ex As Exception
        ' The failing statement text is logged with the error, so the field that caused it can be
        ' seen in the log.
        If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
        glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & otherName.ListID & ". " & tempQuery2 & " " & ex.Message, gMyName, False)
        NewError(TableNameQB, "Populating MySQL server db", ex.Message, otherName.ListID, Nothing)
      End Try

    Next
  End Sub

  ''' <summary>
  ''' Oracle writer: placeholders use a colon prefix, and the OracleParameter objects carry the same
  ''' names without it. The Oracle managed client binds by position unless BindByName is set, which
  ''' this code does not do, so each parameter must be added in the same order as its placeholder.
  ''' </summary>
  Private Sub OraclePopulate()
    Dim tempQuery As String = ""
    Dim tempQuery2 As String = ""
    Dim tempQuery3 As String = ""
    Dim tempQuery4 As String = ""
    ' Starts at 0 so that, when the lookup is skipped, the insert branch is taken.
    Dim ret0 As Object = 0


    For Each otherName As OtherName In otherNameList

      Try
        If gCancel Then
          RaiseEvent CancelEvent()
          Exit Sub
        End If
        gRecordSent = gRecordSent + 1
        tempQuery2 = ""
        RaiseEvent StatusEvent("Sending to database: OtherName")
        RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

        If (gSupportUserDataField Or gAppendData = "" Or mRefreshing) Then
          ' The lookup statement has a single placeholder, so position and name give the same
          ' binding here.
          tempQuery = "SELECT COUNT(*) FROM othername" & " WHERE ListID = :ListID"
          commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand(tempQuery, oConnOracle)
          commandOracle.Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", otherName.ListID))
          ' The COUNT result is compared with 0 below through late binding, as in the other
          ' writers.
          ret0 = commandOracle.ExecuteScalar()
          commandOracle.Dispose()
        End If


        If ret0 > 0 Then

          ' The SET list is built in the same order the parameters are added, which is what
          ' positional binding needs.
          tempQuery2 = "UPDATE othername Set "

          commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
          With commandOracle
            .Parameters.Clear()
            If otherName.TimeCreated <> "" Then
              ' Convert.ToDateTime uses the current culture, and a parse failure skips the record
              ' through the Catch.
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(otherName.TimeCreated)))
              tempQuery2 &= "TimeCreated=:TimeCreated"
            End If

            If otherName.TimeModified <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(otherName.TimeModified)))
              tempQuery2 &= ",TimeModified=:TimeModified"
            End If

            If otherName.EditSequence <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", otherName.EditSequence))
              tempQuery2 &= ",EditSequence=:EditSequence"
            End If

            If otherName.Name <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Name", otherName.Name))
              tempQuery2 &= ",Name=:Name"
            End If

            If otherName.IsActive <> "" Then
              ' IsActive is passed as the text from the reply, without the Convert.ToBoolean the
              ' other three writers use, so Oracle is given the string.
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsActive", otherName.IsActive))
              tempQuery2 &= ",IsActive=:IsActive"
            End If

            If otherName.CompanyName <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CompanyName", otherName.CompanyName))
              tempQuery2 &= ",CompanyName=:CompanyName"
            End If

            If otherName.Salutation <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Salutation", otherName.Salutation))
              tempQuery2 &= ",Salutation=:Salutation"
            End If

            If otherName.FirstName <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("FirstName", otherName.FirstName))
              tempQuery2 &= ",FirstName=:FirstName"
            End If

            If otherName.MiddleName <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("MiddleName", otherName.MiddleName))
              tempQuery2 &= ",MiddleName=:MiddleName"
            End If

            If otherName.LastName <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LastName", otherName.LastName))
              tempQuery2 &= ",LastName=:LastName"
            End If

            If otherName.Suffix <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Suffix", otherName.Suffix))
              tempQuery2 &= ",Suffix=:Suffix"
            End If

            If otherName.OtherNameAddress_Addr1 <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OtherNameAddress_Addr1", otherName.OtherNameAddress_Addr1))
              tempQuery2 &= ",OtherNameAddress_Addr1=:OtherNameAddress_Addr1"
            End If

            If otherName.OtherNameAddress_Addr2 <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OtherNameAddress_Addr2", otherName.OtherNameAddress_Addr2))
              tempQuery2 &= ",OtherNameAddress_Addr2=:OtherNameAddress_Addr2"
            End If

            If otherName.OtherNameAddress_Addr3 <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OtherNameAddress_Addr3", otherName.OtherNameAddress_Addr3))
              tempQuery2 &= ",OtherNameAddress_Addr3=:OtherNameAddress_Addr3"
            End If

            If otherName.OtherNameAddress_Addr4 <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OtherNameAddress_Addr4", otherName.OtherNameAddress_Addr4))
              tempQuery2 &= ",OtherNameAddress_Addr4=:OtherNameAddress_Addr4"
            End If

            If otherName.OtherNameAddress_Addr5 <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OtherNameAddress_Addr5", otherName.OtherNameAddress_Addr5))
              tempQuery2 &= ",OtherNameAddress_Addr5=:OtherNameAddress_Addr5"
            End If

            If otherName.OtherNameAddress_City <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OtherNameAddress_City", otherName.OtherNameAddress_City))
              tempQuery2 &= ",OtherNameAddress_City=:OtherNameAddress_City"
            End If

            If otherName.OtherNameAddress_State <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OtherNameAddress_State", otherName.OtherNameAddress_State))
              tempQuery2 &= ",OtherNameAddress_State=:OtherNameAddress_State"
            End If

            If otherName.OtherNameAddress_PostalCode <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OtherNameAddress_PostalCode", otherName.OtherNameAddress_PostalCode))
              tempQuery2 &= ",OtherNameAddress_PostalCode=:OtherNameAddress_PostalCode"
            End If

            If otherName.OtherNameAddress_Country <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OtherNameAddress_Country", otherName.OtherNameAddress_Country))
              tempQuery2 &= ",OtherNameAddress_Country=:OtherNameAddress_Country"
            End If

            If otherName.OtherNameAddress_Note <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OtherNameAddress_Note", otherName.OtherNameAddress_Note))
              tempQuery2 &= ",OtherNameAddress_Note=:OtherNameAddress_Note"
            End If

            If otherName.Phone <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Phone", otherName.Phone))
              tempQuery2 &= ",Phone=:Phone"
            End If

            If otherName.Mobile <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Mobile", otherName.Mobile))
              tempQuery2 &= ",Mobile=:Mobile"
            End If

            If otherName.Pager <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Pager", otherName.Pager))
              tempQuery2 &= ",Pager=:Pager"
            End If

            If otherName.AltPhone <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("AltPhone", otherName.AltPhone))
              tempQuery2 &= ",AltPhone=:AltPhone"
            End If

            If otherName.Fax <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Fax", otherName.Fax))
              tempQuery2 &= ",Fax=:Fax"
            End If

            If otherName.Email <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Email", otherName.Email))
              tempQuery2 &= ",Email=:Email"
            End If

            If otherName.Contact <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Contact", otherName.Contact))
              tempQuery2 &= ",Contact=:Contact"
            End If

            If otherName.AltContact <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("AltContact", otherName.AltContact))
              tempQuery2 &= ",AltContact=:AltContact"
            End If

            If otherName.AccountNumber <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("AccountNumber", otherName.AccountNumber))
              tempQuery2 &= ",AccountNumber=:AccountNumber"
            End If

            If otherName.Notes <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Notes", otherName.Notes))
              tempQuery2 &= ",Notes=:Notes"
            End If

            If otherName.ExternalGUID <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExternalGUID", otherName.ExternalGUID))
              tempQuery2 &= ",ExternalGUID=:ExternalGUID"
            End If

            ' Always present, so the SET list is never empty and the parameter order stays fixed
            ' at this point.
            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LSData", ""))
            tempQuery2 &= ",LSData=:LSData"
            If otherName.UserData <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", otherName.UserData))
              tempQuery2 &= ",UserData=:UserData"
            End If


            ' ListID is the last parameter and matches the WHERE placeholder that ends the
            ' statement; with positional binding, moving this line would pair ListID with a
            ' different placeholder.
            .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", If(otherName.ListID, "")))
            tempQuery2 &= " WHERE ListID=:ListID"
            ' Removes the comma after Set when TimeCreated was empty, e.g. Set ,Name=:Name becomes
            ' Set Name=:Name.
            tempQuery2 = tempQuery2.Replace("UPDATE othername Set ,", "UPDATE othername Set ")


            .Connection = oConnOracle
            .CommandType = CommandType.Text
            .CommandText = tempQuery2
          End With

          commandOracle.ExecuteNonQuery()
          commandOracle.Dispose()
          gRowsUpdated = gRowsUpdated + 1

        Else

          tempQuery3 = ""
          tempQuery4 = ""

          tempQuery2 = "INSERT INTO othername ( "

          commandOracle = New Oracle.ManagedDataAccess.Client.OracleCommand
          With commandOracle
            .Parameters.Clear()

            ' ListID opens both lists, so it is both the first column and the first bound
            ' parameter.
            If otherName.ListID <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ListID", otherName.ListID))
              tempQuery3 &= "ListID"
              tempQuery4 &= ":ListID"
            End If

            If otherName.TimeCreated <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeCreated", Convert.ToDateTime(otherName.TimeCreated)))
              tempQuery3 &= ",TimeCreated"
              tempQuery4 &= ",:TimeCreated"
            End If

            If otherName.TimeModified <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("TimeModified", Convert.ToDateTime(otherName.TimeModified)))
              tempQuery3 &= ",TimeModified"
              tempQuery4 &= ",:TimeModified"
            End If

            If otherName.EditSequence <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("EditSequence", otherName.EditSequence))
              tempQuery3 &= ",EditSequence"
              tempQuery4 &= ",:EditSequence"
            End If

            If otherName.Name <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Name", otherName.Name))
              tempQuery3 &= ",Name"
              tempQuery4 &= ",:Name"
            End If

            If otherName.IsActive <> "" Then
              ' Like the UPDATE, the INSERT passes IsActive as text.
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("IsActive", otherName.IsActive))
              tempQuery3 &= ",IsActive"
              tempQuery4 &= ",:IsActive"
            End If

            If otherName.CompanyName <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("CompanyName", otherName.CompanyName))
              tempQuery3 &= ",CompanyName"
              tempQuery4 &= ",:CompanyName"
            End If

            If otherName.Salutation <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Salutation", otherName.Salutation))
              tempQuery3 &= ",Salutation"
              tempQuery4 &= ",:Salutation"
            End If

            If otherName.FirstName <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("FirstName", otherName.FirstName))
              tempQuery3 &= ",FirstName"
              tempQuery4 &= ",:FirstName"
            End If

            If otherName.MiddleName <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("MiddleName", otherName.MiddleName))
              tempQuery3 &= ",MiddleName"
              tempQuery4 &= ",:MiddleName"
            End If

            If otherName.LastName <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("LastName", otherName.LastName))
              tempQuery3 &= ",LastName"
              tempQuery4 &= ",:LastName"
            End If

            If otherName.Suffix <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Suffix", otherName.Suffix))
              tempQuery3 &= ",Suffix"
              tempQuery4 &= ",:Suffix"
            End If

            If otherName.OtherNameAddress_Addr1 <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OtherNameAddress_Addr1", otherName.OtherNameAddress_Addr1))
              tempQuery3 &= ",OtherNameAddress_Addr1"
              tempQuery4 &= ",:OtherNameAddress_Addr1"
            End If

            If otherName.OtherNameAddress_Addr2 <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OtherNameAddress_Addr2", otherName.OtherNameAddress_Addr2))
              tempQuery3 &= ",OtherNameAddress_Addr2"
              tempQuery4 &= ",:OtherNameAddress_Addr2"
            End If

            If otherName.OtherNameAddress_Addr3 <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OtherNameAddress_Addr3", otherName.OtherNameAddress_Addr3))
              tempQuery3 &= ",OtherNameAddress_Addr3"
              tempQuery4 &= ",:OtherNameAddress_Addr3"
            End If

            If otherName.OtherNameAddress_Addr4 <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OtherNameAddress_Addr4", otherName.OtherNameAddress_Addr4))
              tempQuery3 &= ",OtherNameAddress_Addr4"
              tempQuery4 &= ",:OtherNameAddress_Addr4"
            End If

            If otherName.OtherNameAddress_Addr5 <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OtherNameAddress_Addr5", otherName.OtherNameAddress_Addr5))
              tempQuery3 &= ",OtherNameAddress_Addr5"
              tempQuery4 &= ",:OtherNameAddress_Addr5"
            End If

            If otherName.OtherNameAddress_City <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OtherNameAddress_City", otherName.OtherNameAddress_City))
              tempQuery3 &= ",OtherNameAddress_City"
              tempQuery4 &= ",:OtherNameAddress_City"
            End If

            If otherName.OtherNameAddress_State <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OtherNameAddress_State", otherName.OtherNameAddress_State))
              tempQuery3 &= ",OtherNameAddress_State"
              tempQuery4 &= ",:OtherNameAddress_State"
            End If

            If otherName.OtherNameAddress_PostalCode <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OtherNameAddress_PostalCode", otherName.OtherNameAddress_PostalCode))
              tempQuery3 &= ",OtherNameAddress_PostalCode"
              tempQuery4 &= ",:OtherNameAddress_PostalCode"
            End If

            If otherName.OtherNameAddress_Country <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OtherNameAddress_Country", otherName.OtherNameAddress_Country))
              tempQuery3 &= ",OtherNameAddress_Country"
              tempQuery4 &= ",:OtherNameAddress_Country"
            End If

            If otherName.OtherNameAddress_Note <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("OtherNameAddress_Note", otherName.OtherNameAddress_Note))
              tempQuery3 &= ",OtherNameAddress_Note"
              tempQuery4 &= ",:OtherNameAddress_Note"
            End If

            If otherName.Phone <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Phone", otherName.Phone))
              tempQuery3 &= ",Phone"
              tempQuery4 &= ",:Phone"
            End If

            If otherName.Mobile <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Mobile", otherName.Mobile))
              tempQuery3 &= ",Mobile"
              tempQuery4 &= ",:Mobile"
            End If

            If otherName.Pager <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Pager", otherName.Pager))
              tempQuery3 &= ",Pager"
              tempQuery4 &= ",:Pager"
            End If

            If otherName.AltPhone <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("AltPhone", otherName.AltPhone))
              tempQuery3 &= ",AltPhone"
              tempQuery4 &= ",:AltPhone"
            End If

            If otherName.Fax <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Fax", otherName.Fax))
              tempQuery3 &= ",Fax"
              tempQuery4 &= ",:Fax"
            End If

            If otherName.Email <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Email", otherName.Email))
              tempQuery3 &= ",Email"
              tempQuery4 &= ",:Email"
            End If

            If otherName.Contact <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Contact", otherName.Contact))
              tempQuery3 &= ",Contact"
              tempQuery4 &= ",:Contact"
            End If

            If otherName.AltContact <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("AltContact", otherName.AltContact))
              tempQuery3 &= ",AltContact"
              tempQuery4 &= ",:AltContact"
            End If

            If otherName.AccountNumber <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("AccountNumber", otherName.AccountNumber))
              tempQuery3 &= ",AccountNumber"
              tempQuery4 &= ",:AccountNumber"
            End If

            If otherName.Notes <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("Notes", otherName.Notes))
              tempQuery3 &= ",Notes"
              tempQuery4 &= ",:Notes"
            End If

            If otherName.ExternalGUID <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("ExternalGUID", otherName.ExternalGUID))
              tempQuery3 &= ",ExternalGUID"
              tempQuery4 &= ",:ExternalGUID"
            End If

            If otherName.UserData <> "" Then
              .Parameters.Add(New Oracle.ManagedDataAccess.Client.OracleParameter("UserData", otherName.UserData))
              tempQuery3 &= ",UserData"
              tempQuery4 &= ",:UserData"
            End If

            ' Placeholders in tempQuery4 follow the parameter order exactly, so the positional
            ' binding lines up column for column.
            tempQuery2 &= tempQuery3 & " ) VALUES ( " & tempQuery4 & " )"

            .Connection = oConnOracle
            .CommandType = CommandType.Text
            .CommandText = tempQuery2

          End With

          commandOracle.ExecuteNonQuery()
          commandOracle.Dispose()
          gRowsAdded = gRowsAdded + 1

        End If

      Catch ex As Exception
        ' Disposes the command that failed and logs the statement text with the ListID; the loop
        ' continues with the next record.
        If commandOracle IsNot Nothing Then commandOracle.Dispose()
        glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & otherName.ListID & ". " & tempQuery2 & " " & ex.Message, gMyName, False)
        NewError(TableNameQB, "Populating Oracle  db", ex.Message, otherName.ListID, Nothing)
      End Try

    Next
  End Sub
#End Region

#Region "Xml Reader"
  ''' <summary>
  ''' Parses a QuickBooks reply into OtherName objects and appends them to _otherNameList. The XML
  ''' comes from _Response when it is given and from gResponse otherwise. _AddRs selects
  ''' OtherNameAddRs, _ModRs selects OtherNameModRs, AddRs wins when both are set, and the default
  ''' is OtherNameQueryRs. The list is appended to, not cleared, so callers pass a new list.
  ''' </summary>
  Private Sub WalkOtherNameQueryRs(ByVal _otherNameList As List(Of OtherName), Optional ByVal _Response As String = "", Optional ByVal _AddRs As Boolean = False, Optional ByVal _ModRs As Boolean = False)
    Try

      Dim xmlDoc As New XmlDocument
      If _Response <> "" Then
        ' Invalid XML throws in LoadXml; the Catch logs it and the list is left unchanged.
        xmlDoc.LoadXml(_Response)
      Else
        xmlDoc.LoadXml(gResponse)
      End If

      Dim responseNodeList As XmlNodeList
      If _AddRs Then
        responseNodeList = xmlDoc.GetElementsByTagName("OtherNameAddRs")
      ElseIf _ModRs Then
        responseNodeList = xmlDoc.GetElementsByTagName("OtherNameModRs")
      Else
        responseNodeList = xmlDoc.GetElementsByTagName("OtherNameQueryRs")
      End If


      ' Only the first matching response element is kept, in the shared gResponseNode. With no
      ' match, the list is left unchanged and nothing is logged.
      If responseNodeList.Count > 0 Then
        gResponseNode = responseNodeList.Item(0)

        ' gStatusCode comes from the last status read, not from this XML. Text that is not a
        ' number throws and is logged by the Catch. Any code of 0 or above passes, including 3200
        ' in the ModRecords retry.
        If (Convert.ToInt32(gStatusCode) >= 0) Then
          'OtherNameRet
          Dim nodeList As XmlNodeList
          Dim thisNode As XmlNode
          ' The // prefix makes the XPath search the whole document from its root, not only under
          ' gResponseNode, so every OtherNameRet in the reply is parsed. A reply with one ModRs
          ' holding one OtherNameRet yields one object.
          nodeList = gResponseNode.SelectNodes("//OtherNameRet")
          For c = 0 To nodeList.Count - 1 Step 1
            thisNode = nodeList.Item(c)
            ' Each record is parsed in its own Try inside WalkOtherNameRet, so one bad record does
            ' not stop the rest.
            WalkOtherNameRet(thisNode, _otherNameList)
          Next
        End If
      End If

    Catch ex As Exception
      glog.LogEntry(gError, "Error Parsing OtherName Table." & ex.Message, gMyName, False)
      NewError(TableNameQB, "WalkItemServiceQueryRs", ex.Message, "", Nothing)
    End Try

  End Sub

  ''' <summary>
  ''' Copies each child element of one OtherNameRet into a new OtherName through its InnerText, then
  ''' adds the object to the list. Absent elements leave the property at its initial value; VB
  ''' compares Nothing equal to an empty string, so the writers skip such fields either way.
  ''' UserData is never read here, and callers that need it copy gUserData on afterwards. An
  ''' exception drops this record and the caller goes on with the next.
  ''' </summary>
  Private Sub WalkOtherNameRet(ByVal OtherNameRet As XmlNode, ByVal _otherNameList As List(Of OtherName))
    Try
      ' Exit Try jumps past the Add, so a missing node adds nothing to the list.
      If OtherNameRet Is Nothing Then Exit Try
      Dim oOtherName As New OtherName
      With oOtherName

        ' Each element is looked up twice, once to test and once to read. The ./ path limits the
        ' search to direct children of this OtherNameRet, so elements of other records are never
        ' picked up.
        If Not OtherNameRet.SelectSingleNode("./ListID") Is Nothing Then
          .ListID = OtherNameRet.SelectSingleNode("./ListID").InnerText
        End If

        If Not OtherNameRet.SelectSingleNode("./TimeCreated") Is Nothing Then
          .TimeCreated = OtherNameRet.SelectSingleNode("./TimeCreated").InnerText
        End If

        If Not OtherNameRet.SelectSingleNode("./TimeModified") Is Nothing Then
          .TimeModified = OtherNameRet.SelectSingleNode("./TimeModified").InnerText
        End If

        If Not OtherNameRet.SelectSingleNode("./EditSequence") Is Nothing Then
          .EditSequence = OtherNameRet.SelectSingleNode("./EditSequence").InnerText
        End If

        If Not OtherNameRet.SelectSingleNode("./Name") Is Nothing Then
          .Name = OtherNameRet.SelectSingleNode("./Name").InnerText
        End If

        If Not OtherNameRet.SelectSingleNode("./IsActive") Is Nothing Then
          ' Kept as the text QuickBooks sent; the writers convert it when they send it to the
          ' database.
          .IsActive = OtherNameRet.SelectSingleNode("./IsActive").InnerText
        End If

        If Not OtherNameRet.SelectSingleNode("./CompanyName") Is Nothing Then
          .CompanyName = OtherNameRet.SelectSingleNode("./CompanyName").InnerText
        End If

        If Not OtherNameRet.SelectSingleNode("./Salutation") Is Nothing Then
          .Salutation = OtherNameRet.SelectSingleNode("./Salutation").InnerText
        End If

        If Not OtherNameRet.SelectSingleNode("./FirstName") Is Nothing Then
          .FirstName = OtherNameRet.SelectSingleNode("./FirstName").InnerText
        End If

        If Not OtherNameRet.SelectSingleNode("./MiddleName") Is Nothing Then
          .MiddleName = OtherNameRet.SelectSingleNode("./MiddleName").InnerText
        End If

        If Not OtherNameRet.SelectSingleNode("./LastName") Is Nothing Then
          .LastName = OtherNameRet.SelectSingleNode("./LastName").InnerText
        End If

        If Not OtherNameRet.SelectSingleNode("./Suffix") Is Nothing Then
          .Suffix = OtherNameRet.SelectSingleNode("./Suffix").InnerText
        End If

        ' Address parts are read only when OtherNameAddress exists. They are flattened into
        ' OtherNameAddress_ properties that match the table's column names.
        If Not OtherNameRet.SelectSingleNode("./OtherNameAddress") Is Nothing Then
          If Not OtherNameRet.SelectSingleNode("./OtherNameAddress/Addr1") Is Nothing Then
            .OtherNameAddress_Addr1 = OtherNameRet.SelectSingleNode("./OtherNameAddress/Addr1").InnerText
          End If

          If Not OtherNameRet.SelectSingleNode("./OtherNameAddress/Addr2") Is Nothing Then
            .OtherNameAddress_Addr2 = OtherNameRet.SelectSingleNode("./OtherNameAddress/Addr2").InnerText
          End If

          If Not OtherNameRet.SelectSingleNode("./OtherNameAddress/Addr3") Is Nothing Then
            .OtherNameAddress_Addr3 = OtherNameRet.SelectSingleNode("./OtherNameAddress/Addr3").InnerText
          End If

          If Not OtherNameRet.SelectSingleNode("./OtherNameAddress/Addr4") Is Nothing Then
            .OtherNameAddress_Addr4 = OtherNameRet.SelectSingleNode("./OtherNameAddress/Addr4").InnerText
          End If

          If Not OtherNameRet.SelectSingleNode("./OtherNameAddress/Addr5") Is Nothing Then
            .OtherNameAddress_Addr5 = OtherNameRet.SelectSingleNode("./OtherNameAddress/Addr5").InnerText
          End If

          If Not OtherNameRet.SelectSingleNode("./OtherNameAddress/City") Is Nothing Then
            .OtherNameAddress_City = OtherNameRet.SelectSingleNode("./OtherNameAddress/City").InnerText
          End If

          If Not OtherNameRet.SelectSingleNode("./OtherNameAddress/State") Is Nothing Then
            .OtherNameAddress_State = OtherNameRet.SelectSingleNode("./OtherNameAddress/State").InnerText
          End If

          If Not OtherNameRet.SelectSingleNode("./OtherNameAddress/PostalCode") Is Nothing Then
            .OtherNameAddress_PostalCode = OtherNameRet.SelectSingleNode("./OtherNameAddress/PostalCode").InnerText
          End If

          If Not OtherNameRet.SelectSingleNode("./OtherNameAddress/Country") Is Nothing Then
            .OtherNameAddress_Country = OtherNameRet.SelectSingleNode("./OtherNameAddress/Country").InnerText
          End If

          If Not OtherNameRet.SelectSingleNode("./OtherNameAddress/Note") Is Nothing Then
            .OtherNameAddress_Note = OtherNameRet.SelectSingleNode("./OtherNameAddress/Note").InnerText
          End If
        End If	'end OtherNameAddress

        If Not OtherNameRet.SelectSingleNode("./Phone") Is Nothing Then
          .Phone = OtherNameRet.SelectSingleNode("./Phone").InnerText
        End If

        If Not OtherNameRet.SelectSingleNode("./Mobile") Is Nothing Then
          .Mobile = OtherNameRet.SelectSingleNode("./Mobile").InnerText
        End If

        If Not OtherNameRet.SelectSingleNode("./Pager") Is Nothing Then
          .Pager = OtherNameRet.SelectSingleNode("./Pager").InnerText
        End If

        If Not OtherNameRet.SelectSingleNode("./AltPhone") Is Nothing Then
          .AltPhone = OtherNameRet.SelectSingleNode("./AltPhone").InnerText
        End If

        If Not OtherNameRet.SelectSingleNode("./Fax") Is Nothing Then
          .Fax = OtherNameRet.SelectSingleNode("./Fax").InnerText
        End If

        If Not OtherNameRet.SelectSingleNode("./Email") Is Nothing Then
          .Email = OtherNameRet.SelectSingleNode("./Email").InnerText
        End If

        If Not OtherNameRet.SelectSingleNode("./Contact") Is Nothing Then
          .Contact = OtherNameRet.SelectSingleNode("./Contact").InnerText
        End If

        If Not OtherNameRet.SelectSingleNode("./AltContact") Is Nothing Then
          .AltContact = OtherNameRet.SelectSingleNode("./AltContact").InnerText
        End If

        If Not OtherNameRet.SelectSingleNode("./AccountNumber") Is Nothing Then
          .AccountNumber = OtherNameRet.SelectSingleNode("./AccountNumber").InnerText
        End If

        If Not OtherNameRet.SelectSingleNode("./Notes") Is Nothing Then
          .Notes = OtherNameRet.SelectSingleNode("./Notes").InnerText
        End If

        If Not OtherNameRet.SelectSingleNode("./ExternalGUID") Is Nothing Then
          .ExternalGUID = OtherNameRet.SelectSingleNode("./ExternalGUID").InnerText
        End If


      End With
      ' Reached only when every lookup succeeded; the new object goes after any records already in
      ' the list.
      _otherNameList.Add(oOtherName)

    Catch ex As Exception
      glog.LogEntry(gError, ex.Message, gAppName, False)
      NewError(TableNameQB, "WalkItemServiceRet", ex.Message, "", Nothing)
    End Try
  End Sub
#End Region
End Class
