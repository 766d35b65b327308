' Moves item subtotal records between QuickBooks and a database table in both directions. A read
' builds a qbXML request through the shared gXmlBuilder and leaves the reply in gResponse and its
' status in gStatusCode. WalkItemSubtotalQueryRs then turns each ItemSubtotalRet node into an
' ItemSubtotal, and SendResponseToDatabase upserts the list through one routine per database type,
' which also rewrites the matching rows of the items table. Populate loads everything and switches
' to paged readers when the count is large; RefreshFromQB first drops deleted lists and then
' upserts changed ones. UpdateQB and UpdateQuickBooks send add, mod and delete requests. Nearly
' all state passes through globals, so each send must be followed by its status read before
' anything is checked.
Imports System.Xml
Imports System.Data.OleDb
Imports MySql.Data
Imports Enumerations
Imports SDKDatabase
Imports System.Data.SqlClient
Imports Oracle.ManagedDataAccess.Client
Imports System.Threading
Imports System.Threading.Thread

''' <summary>
''' Each instance keeps its own lists, status fields, error list and block counter, but every
''' request reads and writes module-level globals such as gResponse, gStatusCode, gIteratorID and
''' gCancel. Calls on two instances at the same time are therefore not independent of each other.
''' </summary>
Public Class ItemSubtotals

    ''' <summary>
    ''' The collection of the Item Subtotal objects, used to return multiples records.
    ''' </summary>
    Public itemSubtotalList As List(Of ItemSubtotal) = New List(Of ItemSubtotal)
    ''' <summary>
    ''' The collection of the Item Subtotal objects, used to load the items to update from the database.
    ''' </summary>
    Public itemSubtotalListToUpd As List(Of ItemSubtotal) = New List(Of ItemSubtotal)
    ''' <summary>
    ''' The StatusCode of the block operation.
    ''' </summary>
    Public StatusCode As String = ""
    ''' <summary>
    ''' The StatusSeverity of the block operation.
    ''' </summary>
    Public StatusSeverity As String = ""
    ''' <summary>
    ''' The StatusMessage of the block operation.
    ''' </summary>
    Public StatusMessage As String = ""

    ' Set while RefreshFromQB writes rows, so the ListID lookup runs even in append mode.
    Private mRefreshing As Boolean = False
    ''' <summary>
    ''' TableNameQB names the QuickBooks object in requests, error records and response handling,
    ''' and TableNameDB is used for table creation, deletion and the items TableName column. The SQL
    ''' text in the populate routines spells itemsubtotal out itself, so changing TableNameDB alone
    ''' does not move those upserts.
    ''' </summary>
    Public Const TableNameQB As String = "ItemSubtotal"
    Public Const TableNameDB As String = "itemsubtotal"
    Public Const EnumTableName As qbTableName = qbTableName.ItemSubtotal
    Public Const InsertAllows As Boolean = True
    Public Const UpdateAllows As Boolean = True
    Public Const DeleteAllows As Boolean = True
    Public Const FullPopulate As Boolean = True

    ''' <summary>
    ''' Running count of records received in the current block run. StartRecordAndDataBlock sets it
    ''' to the first block's count and ContinueRecordAndDataBlock adds each further block. The
    ''' populate paths compare it with gtotalRecord to know when to stop. For example, 250 records
    ''' in blocks of 100 give 100, 200 and then 250, and the loop ends at 250 &gt;= 250.
    ''' </summary>
    Private mRecordCount As Integer = 0

    ''' <summary>
    ''' StatusEvent carries progress text, RecordEvent carries the running count and the total,
    ''' CancelEvent is raised where gCancel is seen, and ErrorEvent carries the message of a failed
    ''' public call. Events raised inside GetRecordsFromQb run on the reader thread, not on the
    ''' caller's thread.
    ''' </summary>
    Public Event StatusEvent(_Status As String)
    Public Event RecordEvent(_CountSent As Integer, _CountTotal As Integer)
    Public Event CancelEvent()
    Public Event ErrorEvent(_Message As String)

    ''' <summary>
    ''' Errors from UpdateQuickBooks and its two helpers are added here by passing this list to
    ''' NewError. The other methods call NewError without it. ClearErrorList swaps in a new list, so
    ''' a list obtained earlier from GetErrorList keeps its entries.
    ''' </summary>
    Private errorList As List(Of ErrorClass) = New List(Of ErrorClass)

    ''' <summary>
    ''' GetRecordsFromQb passes each raw reply through this queue. Each reply is enqueued and then
    ''' dequeued on the same thread before the next request, so the queue never holds more than one
    ''' reply.
    ''' </summary>
    Private mResponseQueue As Queue(Of String) = New Queue(Of String)
    ''' <summary>
    ''' Hands parsed blocks from the reader thread to the writer loop in PopulateBlockMultiThreat.
    ''' Enqueue and Dequeue run inside SyncLock on the queue itself, while Count is read without the
    ''' lock for polling and for the reader's back-pressure wait.
    ''' </summary>
    Private mItemSubtotalParsedQueue As Queue(Of List(Of ItemSubtotal)) = New Queue(Of List(Of ItemSubtotal))

#Region "ErrorList"
    Public Sub ClearErrorList()
        errorList = New List(Of ErrorClass)
    End Sub

    ''' <summary>
    ''' Returns the live list, not a copy. Errors that UpdateQuickBooks records later therefore
    ''' appear in a list already handed out, until ClearErrorList replaces the field.
    ''' </summary>
    Public ReadOnly Property GetErrorList As List(Of ErrorClass)
        Get
            Return errorList
        End Get
    End Property

#End Region

#Region "Methods: Public"

    ''' <summary>
    ''' Sends one ItemSubtotalQueryRq with no iterator and returns what that single reply holds. A
    ''' missing connection, an empty reply, a non-zero status or an exception each return a new
    ''' empty list and set errorMsg, so the list alone does not tell an empty table from a failure.
    ''' A cancel also returns an empty list but leaves errorMsg unset. A MaxReturned of 0 or less
    ''' leaves the cap element out.
    ''' </summary>
    Public Function GetAllItemSubtotal(Optional ByVal ActiveStatus As qbActiveStatus = qbActiveStatus.All, Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of ItemSubtotal)
        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ItemSubtotal table: Error: No QuickBooks connection was found")
                Return New List(Of ItemSubtotal)
            End If

            ' The field is replaced before anything is sent. Even a failing call therefore leaves
            ' itemSubtotalList empty rather than holding the previous result.
            itemSubtotalList = New List(Of ItemSubtotal)

            Dim includeRetElementList As List(Of String) = New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemSubtotal)
            End If

            ' A fresh builder is created for this request, and another one right after the send.
            ' Later users of gXmlBuilder therefore do not start from this query's XML.
            gXmlBuilder = New XMLBLDR

            With gXmlBuilder
                .NewClear() 'clear
                .OpenAggregateOnly("ItemSubtotalQueryRq") ' open the query aggregate
                ' qbXML checks request elements in schema order. MaxReturned is written before
                ' ActiveStatus and OwnerID, so any new element has to be placed where the
                ' ItemSubtotalQueryRq schema expects it.
                If MaxReturned > 0 Then .CreateElement("MaxReturned", CStr(MaxReturned))
                ' ActiveStatus goes for All too: left out, QuickBooks answers active records only.
                .CreateElement("ActiveStatus", gEnum.GetQBEnumByEnumType(EnumType.qbActiveStatus).GetEnumXMLtagByCode(ActiveStatus))
                .CreateElement("OwnerID", "0")
                .EndAggregate("ItemSubtotalQueryRq")
                ' The reply text is kept in the global gResponse. WalkItemSubtotalQueryRs, when
                ' called without a response argument as it is below, parses gResponse.
                gResponse = .NewSendRequest

            End With

            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemSubtotal)
            End If

            ' An empty reply is caught before the status is parsed, so GetAttributes never
            ' receives empty text. The message is built from gError and gStatusMessage as the send
            ' left them.
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ItemSubtotal table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ItemSubtotal)
            End If

            ' The branch below reads gStatusCode, gStatusSeverity and gStatusMessage after this
            ' call, so nothing may run in between that sends another request.
            GetAttributes(TableNameQB)

            ' Only status 0 yields records. Any other code becomes an error with an empty list,
            ' including the no-match answer that Populate logs as a warning.
            If gStatusCode = "0" Then
                Me.StatusCode = gStatusCode
                Me.StatusSeverity = gStatusSeverity
                Me.StatusMessage = gStatusMessage
                ' The reply is walked into the field list, and that same object is returned. The
                ' caller's result and itemSubtotalList are therefore one list.
                WalkItemSubtotalQueryRs(itemSubtotalList)
                Return itemSubtotalList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ItemSubtotal table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ItemSubtotal)
            End If

        Catch ex As Exception
            errorMsg = "ItemSubtotal table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("ItemSubtotal table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ItemSubtotal)
        End Try

    End Function

    ''' <summary>
    ''' Sends each record of _ItemSubtotalList and then _ItemSubtotal last, choosing the request by
    ''' Operation compared without case. It returns the records as QuickBooks sent them back for
    ''' successful adds and updates, each with the UserData it was given; deletes add nothing to the
    ''' result. A failure for one record goes to errorList and the loop continues. requestID rises
    ''' by one per record whatever the outcome, so record n is sent with requestID n. A cancel
    ''' inside the loop returns an empty list and discards the results gathered so far.
    ''' </summary>
    Public Function UpdateQuickBooks(ByVal _ItemSubtotal As ItemSubtotal, Optional ByVal _ItemSubtotalList As List(Of ItemSubtotal) = Nothing) As List(Of ItemSubtotal)
        Try
            Dim tempItemSubtotalList As List(Of ItemSubtotal)
            Dim UpdatedItemSubtotalList As List(Of ItemSubtotal)
            Dim requestID As Integer
            Dim TempItemSubtotal As ItemSubtotal


            If Not gConnected Then
                RaiseEvent ErrorEvent("ItemSubtotal table: Error: No QuickBooks connection was found")
                Return New List(Of ItemSubtotal)
            End If

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemSubtotal)
            End If

            UpdatedItemSubtotalList = New List(Of ItemSubtotal)

            requestID = 1

            tempItemSubtotalList = New List(Of ItemSubtotal)

            ' The caller's list is copied so that appending _ItemSubtotal does not change it.
            ' Passing neither argument sends nothing and returns an empty list.
            If Not IsNothing(_ItemSubtotalList) Then
                tempItemSubtotalList = New List(Of ItemSubtotal)(_ItemSubtotalList)
            End If

            If Not IsNothing(_ItemSubtotal) Then
                tempItemSubtotalList.Add(_ItemSubtotal)
            End If

            For Each TempItemSubtotal In tempItemSubtotalList
                Try
                    gError = ""  ' reset prior to sending an update
                    gResponse = ""  ' message from QB will come here
                    gResponseQBError = ""
                    ' gUserData carries the record's UserData across the send, because parsing the
                    ' reply does not fill UserData. It is written back onto the returned record
                    ' below.
                    gUserData = TempItemSubtotal.UserData
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return New List(Of ItemSubtotal)
                    End If
                    ' A delete sends only the ListID. Its reply is not inspected here, it adds
                    ' nothing to the returned list, and it still takes a requestID number.
                    If LCase(TempItemSubtotal.Operation) = "delete" Then
                        DeleteListRecordFromQB(TempItemSubtotal.ListID, TableNameQB)
                        requestID = requestID + 1
                        Continue For
                    End If
                    ' AddSetRecords and UpdateRecords report through globals, not return values.
                    ' Nothing may run between them and the checks below that could change
                    ' gResponse, gResponseQBError or gStatusCode.
                    If LCase(TempItemSubtotal.Operation) = "add" Then AddSetRecords(TempItemSubtotal, requestID)
                    If LCase(TempItemSubtotal.Operation) = "update" Then UpdateRecords(TempItemSubtotal, requestID)
                    ' An empty response, a package error or a non-zero status is recorded, and the
                    ' record is skipped. If CheckBeforeSend rejected the record, the helper has
                    ' already recorded one error and gResponse is still empty, so no second entry
                    ' is recorded here. An Operation other than add, update or delete also lands
                    ' here.
                    If gResponse = "" Or gResponseQBError <> "" Or gStatusCode <> "0" Then
                        If gResponse <> "" Or gResponseQBError <> "" Then NewError(TableNameQB, "UpdateQuickBooks", gResponseQBError, TempItemSubtotal.ListID, errorList)
                        requestID = requestID + 1
                        Continue For
                    End If
                    ' For an add the reply is walked under ItemSubtotalAddRs, and for an update
                    ' under ItemSubtotalModRs. Parsed records are appended to the shared result
                    ' list, and the last entry then receives the caller's UserData, since the walk
                    ' has just appended it.
                    If gStatusSeverity <> "Error" And gResponse <> "" Then
                        WalkItemSubtotalQueryRs(UpdatedItemSubtotalList, gResponse, LCase(TempItemSubtotal.Operation) = "add", LCase(TempItemSubtotal.Operation) = "update")
                        UpdatedItemSubtotalList(UpdatedItemSubtotalList.Count - 1).UserData = gUserData
                    End If
                    requestID = requestID + 1
                    Continue For
                Catch ex As Exception
                    ' An exception for one record is recorded against that record's ListID. The
                    ' loop then moves on to the next record with the next requestID.
                    NewError(TableNameQB, "UpdateQuickBooks", ex.Message, TempItemSubtotal.ListID, errorList)
                    requestID = requestID + 1
                End Try
            Next

            Return UpdatedItemSubtotalList

        Catch ex As Exception
            ' Reached only for failures outside the per-record Try, such as copying the input
            ' list. It is recorded with an empty ListID and also raised as ErrorEvent.
            NewError(TableNameQB, "UpdateQuickBooks", ex.Message, "", errorList)
            RaiseEvent ErrorEvent("ItemSubtotal table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ItemSubtotal)
        End Try

    End Function
    ''' <summary>
    ''' Builds and sends one ItemSubtotalAddRq for UpdateQuickBooks. Validation comes first: a
    ''' message from CheckBeforeSend_AddRq is recorded in errorList and nothing is sent. The request
    ''' is built in three parts, header with the requestID, body from the record, then footer. A
    ''' body error returns after the header is already written and puts its text in gResponseQBError
    ''' rather than errorList, so UpdateQuickBooks records it once.
    ''' </summary>
    Private Sub AddSetRecords(ByVal _tempItemSubtotal As ItemSubtotal, ByVal _requestID As Integer)

        Try
            Dim msg As String = ""
            Dim err As String = ""

            msg = _tempItemSubtotal.CheckBeforeSend_AddRq()
            If msg = "" Then
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                err = _tempItemSubtotal.BuildXml_AddRq()
                If err <> "" Then
                    gResponseQBError = err
                    Return
                End If
                BuildXmlTableFooterAddRq(TableNameQB)
                ' The reply is stored in gResponse before GetAttributesFromAddRs runs, so the
                ' caller can both check the status and walk the same text for the created record.
                gResponse = gXmlBuilder.NewSendRequest
                GetAttributesFromAddRs(TableNameQB)
                ' The status fields are copied for every add that was sent, whether it succeeded
                ' or not. They therefore describe the last record sent.
                Me.StatusCode = gStatusCode
                Me.StatusSeverity = gStatusSeverity
                Me.StatusMessage = gStatusMessage
                Return
            Else
                NewError(TableNameQB, "AddRecords", msg, _tempItemSubtotal.ListID, errorList)
                Return
            End If

        Catch ex As Exception
            NewError(TableNameQB, "AddRecords", ex.Message, _tempItemSubtotal.ListID, errorList)
            Return
        End Try
    End Sub


    ''' <summary>
    ''' Sends one ItemSubtotalModRq for UpdateQuickBooks with the same validate, header, body and
    ''' footer sequence as AddSetRecords. When the reply status is 3200, the code reads EditSequence
    ''' from the reply's ItemSubtotalRet, puts it on the record and sends the whole request again.
    ''' </summary>
    Private Sub UpdateRecords(ByVal _tempItemSubtotal As ItemSubtotal, ByVal _requestID As Integer)

        Try
            Dim msg As String = ""
            Dim err As String = ""

            msg = _tempItemSubtotal.CheckBeforeSend_ModRq()

            If msg = "" Then

' The jump target sits before the header, so each retry builds a complete new request with the
' same requestID. The loop has no count of its own: it stops only when the status is not 3200 or
' when an exception reaches the catch.
TryToSendAgain:

                BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                err = _tempItemSubtotal.BuildXml_ModRq()
                If err <> "" Then
                    gResponseQBError = err
                    Return
                End If
                BuildXmlTableFooterModRq(TableNameQB)
                gResponse = gXmlBuilder.NewSendRequest
                GetAttributesFromModRs(TableNameQB)
                Select Case gStatusCode
                    Case "3200"
                        ' The reply is parsed as a ModRs. First throws when no ItemSubtotalRet was
                        ' found, which ends the retry in the catch and records the error under the
                        ' record's ListID.
                        Dim refreshedList As New List(Of ItemSubtotal)
                        WalkItemSubtotalQueryRs(refreshedList, gResponse, False, True)
                        _tempItemSubtotal.EditSequence = refreshedList.First.EditSequence
                        GoTo TryToSendAgain
                End Select
                ' These fields are copied after the final attempt only, so they hold the status of
                ' the send that ended the retry loop.
                Me.StatusCode = gStatusCode
                Me.StatusSeverity = gStatusSeverity
                Me.StatusMessage = gStatusMessage

                Return
            Else
                NewError(TableNameQB, "UpdateRecords", msg, _tempItemSubtotal.ListID, errorList)
                Return
            End If

        Catch ex As Exception
            NewError(TableNameQB, "UpdateRecords", ex.Message, _tempItemSubtotal.ListID, errorList)
            Return
        End Try
    End Sub
    ''' <summary>
    ''' Deletes the item subtotal with the given ListID from QuickBooks. Returns true if it was deleted and false otherwise.
    ''' </summary>
    ''' <param name="ListID">The ListID of the item subtotal to delete.</param>
    ''' <param name="errorMsg">Returns the description error in case of exists.</param>
    ''' <returns></returns>
    Public Function DeleteItemSubtotalFromQuickBooksByListID(ByVal ListID As String, Optional ByRef errorMsg As String = "") As Boolean
        ' Returns True only when the send left no gError, no package error in gResponseQBError,
        ' and status 0. Every failure sets errorMsg and raises ErrorEvent before it returns False.
        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ItemSubtotal table: Error: No QuickBooks connection was found")
                Return False
            End If
            ' gError is cleared so that a value left by an earlier call is not read as a failure
            ' of this delete.
            gError = ""
            DeleteListRecordFromQB(ListID, TableNameQB)
            ' The three checks run in order: send error first, then package error, then status
            ' code. The first one that fails decides the message.
            If gError <> "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ItemSubtotal table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return False
            End If

            If gResponseQBError <> "" Then
                errorMsg = "Error: " & gResponseQBError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ItemSubtotal table: Error: " & gResponseQBError & ". StatusMessage: " & gStatusMessage)
                Return False
            End If

            If gStatusCode = "0" Then
                RaiseEvent StatusEvent("Record deleted.ListID: " & ListID)
                Return True
            Else
                ' This branch runs only with gError empty, since a non-empty value returned
                ' earlier. The message's content therefore comes from gStatusMessage.
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ItemSubtotal table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return False
            End If


        Catch ex As Exception
            errorMsg = "ItemSubtotal table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("ItemSubtotal table. ErrorExceptionMessage: " & ex.Message)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Allows to return a queue of ItemSubtotal (records), the number of records for blocks are declared for each table in the Tasks table, column: AmountRecordsPerQuery. The queue is filled by a previous query with QB. Then each object can be dequeued and used for external tasks, for manipulating the record received from QB. The method RefreshFromQB() uses this method, the used should not use both (to avoid a mess of execute both at a time).
    ''' </summary>
    ''' <param name="MaxReturnedPerRequest">Useful number of records to be obtained per block.</param>
    ''' <param name="errorMsg">Description error in case of exists.</param>
    ''' <returns></returns>
    Public Function StartRecordAndDataBlock(ByVal MaxReturnedPerRequest As Integer, Optional ByRef errorMsg As String = "", Optional ByRef TotalRecordNumber As Integer = 0, Optional ByRef ReturnedRecordNumber As Integer = 0, Optional ByRef RemainingRecordNumber As Integer = 0) As Queue(Of ItemSubtotal)
        ' Each call returns one block; ContinueRecordAndDataBlock fetches the rest. Failures and
        ' cancels return an empty queue, with errorMsg set on failures only.
        Try

            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ItemSubtotal table: Error: No QuickBooks connection was found")
                Return New Queue(Of ItemSubtotal)
            End If

            Dim tempItemSubtotalList As List(Of ItemSubtotal) = New List(Of ItemSubtotal)
            Dim temp As Queue(Of ItemSubtotal) = New Queue(Of ItemSubtotal)

            ' The block size is stored in the shared gTask. Populate compares its record count
            ' with that same setting, so the value stays in effect for later calls on this task.
            gTask.AmountRecordsPerQuery = MaxReturnedPerRequest

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New Queue(Of ItemSubtotal)
            End If

            ' True starts a new iterator. The call leaves gRetCount, gIteratorRemainingCount,
            ' gIteratorID and gResponse for the lines below and for ContinueRecordAndDataBlock.
            GetRecordAndDataStart(TableNameQB, EnumTableName, True, "")

            ' The total is this block plus what the iterator still holds; for example, 100
            ' returned and 150 remaining gives 250. Integer.Parse throws on an empty or
            ' non-numeric count, which lands in the catch and returns an empty queue.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            TotalRecordNumber = gtotalRecord
            RemainingRecordNumber = Integer.Parse(gIteratorRemainingCount)
            mRecordCount = Integer.Parse(gRetCount)
            ReturnedRecordNumber = mRecordCount

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New Queue(Of ItemSubtotal)
            End If

            ' The reply is walked into a list and then copied into the queue in the same order, so
            ' dequeuing yields records in reply order.
            WalkItemSubtotalQueryRs(tempItemSubtotalList, gResponse)

            For Each queuedItemSubtotal As ItemSubtotal In tempItemSubtotalList
                temp.Enqueue(queuedItemSubtotal)
            Next

            Return temp

        Catch ex As Exception
            errorMsg = "ItemSubtotal table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("ItemSubtotal table. ErrorExceptionMessage: " & ex.Message)
            Return New Queue(Of ItemSubtotal)
        End Try
    End Function


    ''' <summary>
    ''' Allows to return a queue of ItemSubtotal (records), the number of records for blocks are declared for each table in the Tasks table, column: AmountRecordsPerQuery. The queue is filled by a previous query with QB. Then each object can be dequeued and used for external tasks, for manipulating the record received from QB. The method RefreshFromQB() uses this method, the used should not use both (to avoid a mess of execute both at a time).
    ''' </summary>
    ''' <param name="errorMsg">Description error in case of exists.</param>
    ''' <returns></returns>
    Public Function ContinueRecordAndDataBlock(Optional ByRef errorMsg As String = "", Optional ByRef TotalRecordNumber As Integer = 0, Optional ByRef ReturnedRecordNumber As Integer = 0, Optional ByRef RemainingRecordNumber As Integer = 0) As Queue(Of ItemSubtotal)
        ' Must follow StartRecordAndDataBlock, because it reads gIteratorRemainingCount and
        ' gIteratorID from the previous block call. Integer.Parse throws if no block was started,
        ' and the catch then returns an empty queue.
        Try

            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ItemSubtotal table: Error: No QuickBooks connection was found")
                Return New Queue(Of ItemSubtotal)
            End If

            ' The errorMsg value Completed marks the normal end of iteration. Failures also return
            ' an empty queue, so the message is what tells the two apart.
            If Integer.Parse(gIteratorRemainingCount) <= 0 Then
                errorMsg = "Completed"
                RaiseEvent StatusEvent("Completed")
                Return New Queue(Of ItemSubtotal)
            End If

            Dim tempItemSubtotalList As List(Of ItemSubtotal) = New List(Of ItemSubtotal)
            Dim temp As Queue(Of ItemSubtotal) = New Queue(Of ItemSubtotal)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New Queue(Of ItemSubtotal)
            End If

            ' False continues the iterator named by gIteratorID from the previous reply instead of
            ' starting a new one.
            GetRecordAndDataStart(TableNameQB, EnumTableName, False, gIteratorID)

            ' TotalRecordNumber repeats the total fixed by the first block. The returned count
            ' grows by this block's gRetCount, for example 100, then 200, then 250.
            TotalRecordNumber = gtotalRecord
            RemainingRecordNumber = Integer.Parse(gIteratorRemainingCount)
            mRecordCount += Integer.Parse(gRetCount)
            ReturnedRecordNumber = mRecordCount

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New Queue(Of ItemSubtotal)
            End If

            WalkItemSubtotalQueryRs(tempItemSubtotalList, gResponse)

            For Each queuedItemSubtotal As ItemSubtotal In tempItemSubtotalList
                temp.Enqueue(queuedItemSubtotal)
            Next

            Return temp

        Catch ex As Exception
            errorMsg = "ItemSubtotal table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("ItemSubtotal table. ErrorExceptionMessage: " & ex.Message)
            Return New Queue(Of ItemSubtotal)
        End Try
    End Function


    ''' <summary>
    ''' This function queries the Item Subtotals name.
    ''' </summary>
    ''' <returns></returns>
    Public Function GetItemSubTotalsNameFromQB() As List(Of ItemSubtotal)
        ' Lists names only; every failure path returns the field list, which is empty at that
        ' point, and logs instead of raising ErrorEvent.
        Dim includeRetElement As New List(Of String)
        Try
            itemSubtotalList = New List(Of ItemSubtotal)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return itemSubtotalList
            End If

            ' A count of 0 skips the name query and goes straight to the message checks below. An
            ' empty table therefore ends with either the warning or the error log entry, depending
            ' on gStatusMessage.
            GetRecordCountFullPopulateTables(TableNameQB, EnumTableName)

            If gRetCount <> "0" Then

                RaiseEvent StatusEvent("Querying QuickBooks: Retrieving Item SubTotals name...")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return itemSubtotalList
                End If

                ' IncludeRetElement Name tells QuickBooks to return only each record's Name. Every
                ' other property of the returned objects, ListID included, stays at its default.
                includeRetElement.Add("Name")

                SendRequestToQB_WithTag(TableNameQB, "IncludeRetElement", includeRetElement)

                RaiseEvent StatusEvent("QuickBooks Queried: Item SubTotals name retrieved")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return itemSubtotalList
                End If

                ' Failures here are only logged. The method returns the empty field list in each
                ' failure case, so a caller sees no difference between an empty table and an
                ' error.
                If gResponse = "" Then
                    glog.LogEntry(gError, "ItemSubtotal: " & gStatusMessage, gMyName)
                    Return itemSubtotalList
                End If

                GetAttributes(TableNameQB)

                If gStatusCode = "0" Then
                    WalkItemSubtotalQueryRs(itemSubtotalList)
                    Return itemSubtotalList
                End If
            End If

            ' The message text is matched exactly. Other wording, such as the table-prefixed form
            ' that RefreshFromQB also checks for, falls through to the error log.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "ItemSubtotal is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
                Return itemSubtotalList
            End If

            glog.LogEntry(gError, "Error GetItemSubTotalsNameFromQB  ItemSubtotal   Table. " & gStatusMessage, gMyName)
            Return itemSubtotalList

        Catch ex As Exception
            glog.LogEntry(gError, "Error GetItemSubTotalsNameFromQB ItemSubtotal  Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error GetItemSubTotalsNameFromQB ", ex.Message)
            Return itemSubtotalList
        End Try

    End Function
    ''' <summary>
    ''' Loads every ItemSubtotal into the database table. It first asks for the record count; if
    ''' that parses and exceeds gTask.AmountRecordsPerQuery, it hands the whole job to
    ''' PopulateBlockMultiThreat or PopulateBlock according to gPopulateMultiThreading. Otherwise it
    ''' sends one request and writes the single reply. For example, 250 records at 100 per query
    ''' take the block path, while 80 records do not. Returns True only after the end query ran; a
    ''' count of 0, a no-match answer and any error all return False.
    ''' </summary>
    Public Function Populate() As Boolean

        Try

            glog.LogEntry(gInfo, "Populating ItemSubtotal Table.", gMyName)
            RaiseEvent StatusEvent("Populating ItemSubtotal Table.")
            gRecordSent = 0
            itemSubtotalList = New List(Of ItemSubtotal)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            GetRecordCount(TableNameQB, EnumTableName)

            If gRetCount <> "0" Then

                ' When gRetCount does not parse, TryParse sets gtotalRecord to 0 and the
                ' single-request path below is used.
                If Integer.TryParse(gRetCount, gtotalRecord) Then
                    If gtotalRecord > gTask.AmountRecordsPerQuery Then
                        If gPopulateMultiThreading Then
                            Return PopulateBlockMultiThreat()
                        Else
                            Return PopulateBlock()
                        End If
                    End If
                End If

                RaiseEvent StatusEvent("Querying QuickBooks")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                SendRequestToQB(TableNameQB, EnumTableName)

                RaiseEvent StatusEvent("QuickBooks Queried")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                If gResponse = "" Then
                    glog.LogEntry(gError, "ItemSubtotal: " & gStatusMessage, gMyName)
                    Return False
                End If

                GetAttributes(TableNameQB)

                ' Table changes wait until the reply is known good and parsed, so a failed query
                ' leaves the existing rows untouched.
                If gStatusCode = "0" Then
                    TracePopulateSave(TableNameQB)
                    WalkItemSubtotalQueryRs(itemSubtotalList)
                    RaiseEvent StatusEvent("Sending records to database")

                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    ' The database connection is opened only after QuickBooks has answered, so a
                    ' QuickBooks failure never touches the database.
                    If Not OpenDatabaseConnection() Then
                        glog.LogEntry(gError, "Error Populating ItemSubtotal Table. NO database connection.", gMyName)
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    AppendStartQuery(TableNameDB)
                    ' gAppendData del replaces the table's contents: the table is recreated when
                    ' gCreateTablesFromScratch is set, and emptied by DeleteRecordFromDB
                    ' otherwise. Any other value keeps the existing rows and writes into them.
                    If gAppendData = "del" And gCreateTablesFromScratch Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And Not gCreateTablesFromScratch Then
                        DeleteRecordFromDB(TableNameDB, True)
                    End If


                    ' gtotalRecord is reset to the parsed count, so RecordEvent reports progress
                    ' against the rows actually written, from 1 of 80 up to 80 of 80.
                    gtotalRecord = itemSubtotalList.Count
                    gRecordSent = 0

                    SendResponseToDatabase(itemSubtotalList)

                    ' A cancel during the write returns False without AppendEndQuery, leaving the
                    ' start query without its matching end.
                    If gCancel Then Return False
                    AppendEndQuery(TableNameDB)

                    Return True
                End If
            End If

            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "ItemSubtotal is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName)
                Return False
            End If

            glog.LogEntry(gError, "Error Populating  ItemSubtotal   Table. " & gStatusMessage, gMyName)
            Return False

        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating ItemSubtotal  Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error Populating ", ex.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Reads blocks on a second thread while this thread writes them. GetRecordsFromQb parses each
    ''' block into its own list and queues it, and the loop below takes one list at a time and sends
    ''' it to the database. The table is cleared only after FirstBlockParsed reports a first block.
    ''' counterTemp starts at gtotalRecord from Populate's count and drops by one block size per
    ''' list written, so 250 records at 100 per block stop after three lists.
    ''' </summary>
    Private Function PopulateBlockMultiThreat()
        Dim msg As String = ""
        Dim counterTemp As Integer = gtotalRecord
        Dim getRecordsFromQbThread As System.Threading.Thread = Nothing

        Try
            mResponseQueue = New Queue(Of String)
            mItemSubtotalParsedQueue = New Queue(Of List(Of ItemSubtotal))
            mRecordCount = 0
            itemSubtotalList = New List(Of ItemSubtotal)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The reader thread sets the same globals this class uses for every request, such as
            ' gResponse, gStatusCode and gIteratorID. While it runs, this thread only writes to
            ' the database and sends no QuickBooks request of its own.
            getRecordsFromQbThread = New System.Threading.Thread(AddressOf GetRecordsFromQb)
            getRecordsFromQbThread.Start()
            ' The table is cleared only once the reader has parsed its first block.
            If Not FirstBlockParsed(getRecordsFromQbThread, Function() mItemSubtotalParsedQueue.Count, TableNameQB) Then
                If gCancel Then RaiseEvent CancelEvent()
                Return False
            End If

            If Not OpenDatabaseConnection() Then
                ' The reader is aborted when the database cannot be opened, so it stops fetching
                ' blocks that would never be written.
                getRecordsFromQbThread.Abort()
                glog.LogEntry(gError, "Error Populating ItemSubtotal Table. NO database connection.", gMyName)
                RaiseEvent CancelEvent()
                Return False
            End If
            ' Parsed blocks wait in mItemSubtotalParsedQueue until the loop below takes them.
            If gAppendData = "del" And gCreateTablesFromScratch Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And Not gCreateTablesFromScratch Then
                DeleteRecordFromDB(TableNameDB, True)
            End If


            AppendStartQuery(TableNameDB)

            Do
                If gCancel Then
                    getRecordsFromQbThread.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' Continue Do jumps to the Loop While test, which still holds. This polls with a
                ' short pause until the reader thread enqueues a block. Once the reader has ended
                ' with nothing left to write, the loop ends; a reader that failed before reading
                ' every record ends the load without the end query.
                If mItemSubtotalParsedQueue.Count = 0 Then
                    If Not getRecordsFromQbThread.IsAlive AndAlso mItemSubtotalParsedQueue.Count = 0 Then
                        If mRecordCount >= gtotalRecord Then Exit Do
                        glog.LogEntry(gError, "Populate Block MultiThreat ItemSubtotal  Table. Reader stopped before all records were read.", gMyName)
                        Return False
                    End If
                    System.Threading.Thread.Sleep(10)
                    Continue Do
                End If

                RaiseEvent StatusEvent("Sending records to database")

                If gCancel Then
                    getRecordsFromQbThread.Abort()
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' The counter drops by the configured block size, not by the list's real length,
                ' so a short last block counts as a full one. For 250 records at 100 per block it
                ' goes 150, 50, -50, and the loop ends after the third list.
                counterTemp -= gTask.AmountRecordsPerQuery

                ' Dequeue runs under the same lock the reader takes for Enqueue. The list taken
                ' then belongs to this thread alone, because the reader starts a new list for each
                ' block.
                SyncLock mItemSubtotalParsedQueue
                    itemSubtotalList = mItemSubtotalParsedQueue.Dequeue
                End SyncLock
                SendResponseToDatabase(itemSubtotalList)
                ' The field is reset after each write so it does not keep a block that was already
                ' sent.
                itemSubtotalList = New List(Of ItemSubtotal)

            Loop While counterTemp > 0

            ' A cancel seen after the last block skips AppendEndQuery and reports failure.
            If gCancel Then Return False
            AppendEndQuery(TableNameDB)

            Return True
        Catch ex As Exception
            ' Any exception aborts the reader first, so no more blocks are fetched after a failed
            ' write. It is then logged, recorded, and saved with TraceErrorSave.
            If getRecordsFromQbThread IsNot Nothing Then
                getRecordsFromQbThread.Abort()
            End If
            glog.LogEntry(gError, "Populate Block MultiThreat ItemSubtotal  Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "PopulateBlockMultiThreat", ex.Message)
            TraceErrorSave(TableNameQB)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs on the reader thread started by PopulateBlockMultiThreat. It starts the iterator, sets
    ''' gtotalRecord and mRecordCount from the first reply, then fetches further blocks through
    ''' gIteratorID until mRecordCount reaches the total, parsing each block into a new list before
    ''' queuing it. An empty first reply ends the thread after a log entry, leaving no block in the
    ''' queue.
    ''' </summary>
    Private Sub GetRecordsFromQb()
        Dim tempItemSubtotalList As New List(Of ItemSubtotal)

        Try
            GetRecordAndDataStart(TableNameQB, EnumTableName, True)
            If gResponse = "" Then
                glog.LogEntry(gError, "ErrorGetRecordsFromQb ItemSubtotal  Table. " & gStatusMessage, gMyName)
                Exit Sub
            End If
            mResponseQueue.Enqueue(gResponse)
            ' gtotalRecord is overwritten from the iterator's own counts, and the writer's end
            ' check uses this figure. CInt throws on a non-numeric count, which ends the thread
            ' through the catch.
            gtotalRecord = CInt(gRetCount) + CInt(gIteratorRemainingCount)
            mRecordCount = CInt(gRetCount)

            TracePopulateSave(TableNameQB)

            WalkItemSubtotalQueryRs(tempItemSubtotalList, mResponseQueue.Dequeue)
            SyncLock mItemSubtotalParsedQueue
                mItemSubtotalParsedQueue.Enqueue(tempItemSubtotalList)
            End SyncLock
            tempItemSubtotalList = New List(Of ItemSubtotal)

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then Exit Sub

            ' mRecordCount rises after each block is queued, so exactly enough further calls are
            ' made: with 250 records at 100 per block, the first reply gives 100 and two more
            ' calls give 200 and 250.
            Do Until mRecordCount >= gtotalRecord
                If gCancel Then Exit Sub

                ' Waits in 100 ms steps while more than 10 parsed blocks are held, so reading
                ' cannot run far ahead of writing.
                Do While mItemSubtotalParsedQueue.Count > 10
                    System.Threading.Thread.Sleep(100)
                Loop

                ' Each call continues from the gIteratorID left by the previous reply. An empty
                ' reply still reaches the walk, which swallows the parse failure, so an empty list
                ' is queued.
                GetRecordAndDataStart(TableNameQB, EnumTableName, False, gIteratorID)
                mResponseQueue.Enqueue(gResponse)
                tempItemSubtotalList = New List(Of ItemSubtotal)

                TracePopulateSave(TableNameQB)

                WalkItemSubtotalQueryRs(tempItemSubtotalList, mResponseQueue.Dequeue)
                SyncLock mItemSubtotalParsedQueue
                    mItemSubtotalParsedQueue.Enqueue(tempItemSubtotalList)
                End SyncLock
                mRecordCount += CInt(gRetCount)
            Loop
        Catch ex As Exception
            ' Aborting the thread raises an exception whose message is matched here. That case and
            ' a cancel both end the thread without a log entry, while other errors are logged and
            ' recorded.
            If ex.Message.Contains("Thread was being aborted") Or gCancel Then Exit Sub
            glog.LogEntry(gError, "ErrorGetRecordsFromQb ItemSubtotal  Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "GetRecordsFromQb", ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' The single-thread form of the block load: read a block, write it, then read the next, until
    ''' mRecordCount reaches the iterator total. The first block is parsed and checked with
    ''' FirstReplyIsGood before the table is cleared, so a bad first reply leaves the table as it
    ''' was. After each block, TracePopulateSave receives the running count as text.
    ''' </summary>
    Private Function PopulateBlock() As Boolean
        Dim msg As String = ""
        gRecordSent = 0
        mRecordCount = 0

        Try

            itemSubtotalList = New List(Of ItemSubtotal)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            GetRecordAndDataStart(TableNameQB, EnumTableName, True)

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' Called without a response argument, so it parses the reply that
            ' GetRecordAndDataStart left in gResponse.
            WalkItemSubtotalQueryRs(itemSubtotalList)

            RaiseEvent StatusEvent("Sending records to database")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The table is cleared only once the first reply is known good.
            If Not FirstReplyIsGood(TableNameQB) Then Return False
            If Not OpenDatabaseConnection() Then
                glog.LogEntry(gError, "Error Populating ItemSubtotal Table. NO database connection.", gMyName)
                RaiseEvent CancelEvent()
                Return False
            End If
            If gAppendData = "del" And gCreateTablesFromScratch Then
                gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
            ElseIf gAppendData = "del" And Not gCreateTablesFromScratch Then
                DeleteRecordFromDB(TableNameDB, True)
            End If



            AppendStartQuery(TableNameDB)

            SendResponseToDatabase(itemSubtotalList)

            ' The total comes from the first reply's counts and is set after the first block is
            ' written. For example, 100 returned and 150 remaining gives 250, so two more passes
            ' follow.
            gtotalRecord = CInt(gRetCount) + CInt(gIteratorRemainingCount)
            mRecordCount += CInt(gRetCount)

            TracePopulateSave(TableNameQB, mRecordCount.ToString)

            Do Until mRecordCount >= gtotalRecord

                itemSubtotalList = New List(Of ItemSubtotal)

                RaiseEvent StatusEvent("Querying QuickBooks")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                GetRecordAndDataStart(TableNameQB, EnumTableName, False, gIteratorID)

                RaiseEvent StatusEvent("QuickBooks Queried")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                ' The count rises before the block is parsed and written. A cancel after this
                ' point returns False with mRecordCount already including that block.
                mRecordCount += CInt(gRetCount)
                WalkItemSubtotalQueryRs(itemSubtotalList)
                RaiseEvent StatusEvent("Sending records to database")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                SendResponseToDatabase(itemSubtotalList)

                TracePopulateSave(TableNameQB, mRecordCount.ToString)

            Loop

            If gCancel Then Return False
            AppendEndQuery(TableNameDB)
            Return True

        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Block ItemSubtotal  Table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error Populating Block ", ex.Message)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Applies QuickBooks changes to the existing table instead of reloading it. Deleted lists are
    ''' removed first; then one refresh request is sent and the returned records are upserted with
    ''' mRefreshing set, which forces the per-row ListID lookup so existing rows are updated rather
    ''' than inserted again. Returns True only after the rows were sent. A no-change answer returns
    ''' False with an info log, as do failures with an error log.
    ''' </summary>
    Public Function RefreshFromQB() As Boolean
        Try
            glog.LogEntry(gInfo, "Refreshing ItemSubtotal Table.", gMyName)
            RaiseEvent StatusEvent("Refreshing ItemSubtotal Table.")

            gRecordSent = 0
            itemSubtotalList = New List(Of ItemSubtotal)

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

            ' Deletions are applied before the changed records are fetched.
            ' HandlesDeletedListFromQB catches its own errors, so a failure there does not stop
            ' the refresh.
            HandlesDeletedListFromQB()

            SendRequestToQB_RefreshOperation(TableNameQB, EnumTableName)

            RaiseEvent StatusEvent("QuickBooks Queried")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            If gResponse = "" Then
                glog.LogEntry(gError, "ItemSubtotal: " & gStatusMessage, gMyName)
                Return False
            End If

            GetAttributes(TableNameQB)

            If gStatusCode = "0" Then
                TraceRefreshSave(TableNameQB)
                WalkItemSubtotalQueryRs(itemSubtotalList)

                RaiseEvent StatusEvent("Sending records to database")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                gtotalRecord = itemSubtotalList.Count
                gRecordSent = 0
                ' SendResponseToDatabase catches its own exceptions, so an error while writing
                ' still returns here, and the flag is cleared on the next line.
                mRefreshing = True
                SendResponseToDatabase(itemSubtotalList)
                mRefreshing = False
                If gCancel Then Return False
                Return True
            End If

            ' Both no-match texts are matched exactly. The second, carrying the table-name prefix,
            ' is logged as it stands.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, "ItemSubtotal table records haven't changed since the last populate or refresh ran to the database.", gMyName)
                Return False
            End If

            If gStatusMessage = "ItemSubtotal table. A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gInfo, gStatusMessage, gMyName)
                Return False
            End If
            glog.LogEntry(gError, "Error Refreshing ItemSubtotal table. " & gStatusMessage, gMyName)
            Return False

        Catch ex As Exception
            glog.LogEntry(gError, "Error Refreshing ItemSubtotal table. " & ex.Message, gMyName)
            NewError(TableNameQB, "Error Refreshing ", ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Asks QuickBooks for deleted lists of this type. For each one it removes the row from items
    ''' and from the itemsubtotal table, and writes a ListDeleted log entry when success comes back
    ''' True. Errors are logged and recorded but not raised, so RefreshFromQB carries on.
    ''' </summary>
    Private Sub HandlesDeletedListFromQB()
        Dim success As Boolean

        Try
            SendRequestToQB_ListDeletedQuery(TableNameQB, EnumTableName)
            GetAttributesListDeleted()
            If gStatusCode = "0" Then
                WalkListDeletedRetQueryRs()
                success = False
                For Each listdeletedret As ListDeletedRet In gListDeletedRetList
                    ' Both rows are keyed by the same ListID, matching how the populate routines
                    ' write a record to itemsubtotal and to items.
                    DeleteChildRecordFromDB("items", listdeletedret.ListID)
                    DeleteListRecordFromDB(TableNameDB, listdeletedret.ListID, success)
                    If success Then
                        glog.LogEntry(gInfo, listdeletedret.PrintData, "ListDeleted")
                    End If
                Next
            End If
        Catch ex As Exception
            glog.LogEntry(gError, "Error HandlesDeletedListFromQB ItemSubtotal table. " & ex.Message, gMyName)
            NewError(TableNameQB, "HandlesDeletedListFromQB", ex.Message)

        End Try
    End Sub


    ''' <summary>
    ''' Pushes pending database changes to QuickBooks. Rows to update, add and delete are read
    ''' through data readers and turned into ItemSubtotal objects by SetDataFromDB, then each is
    ''' sent by ModRecords, AddRecords or DeleteRecords according to its Operation, which is
    ''' compared with case here, unlike in UpdateQuickBooks. Returns True once every record has been
    ''' tried, even if some failed; only a cancel or an outer exception returns False.
    ''' </summary>
    Public Function UpdateQB() As Boolean

        Try

            glog.LogEntry(gInfo, "Updating to QuickBooks. ItemSubtotal table.", gMyName)
            RaiseEvent StatusEvent("Updating to QuickBooks. ItemSubtotal table.")
            gRecordSent = 0

            Dim requestID As Integer = 1

            ' Both XML logs are replaced at the start, so they hold only this run's request and
            ' reply pairs, each tagged with its ListID.
            gResponseXmlList = New List(Of Tuple(Of String, String))
            gRequestXmlList = New List(Of Tuple(Of String, String))

            itemSubtotalListToUpd = New List(Of ItemSubtotal)


            ' The three readers share dataReaderObject, and each one is closed before the next is
            ' opened. A reader that comes back as Nothing is skipped.
            dataReaderObject = GetDataRecordsToUpdateByTableName(TableNameDB)

            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read
                    Dim tempItemSubtotal As New ItemSubtotal
                    tempItemSubtotal.SetDataFromDB(dataReaderObject)
                    itemSubtotalListToUpd.Add(tempItemSubtotal)
                Loop
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToAddByTableName(TableNameDB)

            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read
                    Dim tempItemSubtotal As New ItemSubtotal
                    tempItemSubtotal.SetDataFromDB(dataReaderObject)
                    itemSubtotalListToUpd.Add(tempItemSubtotal)
                Loop
                dataReaderObject.Close()
            End If

            dataReaderObject = GetDataRecordsToDeleteByTableName(TableNameDB)

            If dataReaderObject IsNot Nothing Then
                Do While dataReaderObject.Read
                    Dim tempItemSubtotal As New ItemSubtotal
                    tempItemSubtotal.SetDataFromDB(dataReaderObject)
                    itemSubtotalListToUpd.Add(tempItemSubtotal)
                Loop
                dataReaderObject.Close()
            End If

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            ' The expected counts for RecordEvent come from the gTableList entry found by
            ' gCurrentTableNameDB, not by TableNameDB.
            gRecordDeleteCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).DeleteCount
            gRecordAddCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).InsertCount
            gRecordUpdateCount = gTableList.GetTableByTableNameDB(gCurrentTableNameDB).UpdateCount

            For Each tempItemSubtotal As ItemSubtotal In itemSubtotalListToUpd
                Try
                    ' Both globals are set per record because the helpers read them: errors are
                    ' recorded under gIDKEYUpdating, and gUserData is put back on the record
                    ' written after a successful add or mod.
                    gIDKEYUpdating = tempItemSubtotal.ListID
                    gUserData = tempItemSubtotal.UserData
                    If tempItemSubtotal.Operation = "delete" Then DeleteRecords(tempItemSubtotal)
                    If tempItemSubtotal.Operation = "add" Then AddRecords(tempItemSubtotal, requestID)
                    If tempItemSubtotal.Operation = "update" Then ModRecords(tempItemSubtotal, requestID)
                    ' requestID rises for each record whatever its operation, so the nth record is
                    ' sent with requestID n, and a delete takes a number even though it does not
                    ' send one.
                    requestID = requestID + 1
                Catch ex As Exception
                    requestID = requestID + 1
                    glog.LogEntry(gError, "Error Updating QuickBooks ItemSubtotal table. ListID:" & tempItemSubtotal.ListID & ". " & ex.Message, gMyName)
                    NewError(TableNameQB, "UpdateQB", ex.Message, gIDKEYUpdating)
                    Continue For
                End Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If
            Next

            TraceUpdateSave(TableNameQB)
            Return True

        Catch ex As Exception
            If dataReaderObject IsNot Nothing AndAlso Not dataReaderObject.IsClosed Then dataReaderObject.Close()
            glog.LogEntry(gError, "Error Updating QuickBooks ItemSubtotal table. " & ex.Message, gMyName)
            NewError(TableNameQB, "UpdateQB", ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Deletes one record in QuickBooks for UpdateQB and logs the request and reply text. On status
    ''' 0, the row is also removed from the table when gRefreshDatabase is set. Any other status
    ''' records the error and calls SetOperationFieldListID for the row.
    ''' </summary>
    Private Sub DeleteRecords(ByVal _tempItemSubtotal As ItemSubtotal)

        Try
            RaiseEvent StatusEvent("Deleting records from QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            DeleteListRecordFromQB(_tempItemSubtotal.ListID, TableNameQB)
            ' The reply log joins gResponseQBError to gResponse, so a package error is kept even
            ' when no reply text came back.
            gRequestXmlList.Add(Tuple.Create(_tempItemSubtotal.ListID, gXmlBuilder.GetXmlRequest))
            gResponseXmlList.Add(Tuple.Create(_tempItemSubtotal.ListID, gResponse & gResponseQBError))

            If gStatusCode = "0" Then
                ' RecordEvent reports deletes done against gRecordDeleteCount taken from
                ' gTableList, for example 3 of 5.
                gRecordDeleted += 1
                RaiseEvent RecordEvent(gRecordDeleted, gRecordDeleteCount)
                glog.LogEntry(gInfo, "Record deleted on QuickBooks: " & _tempItemSubtotal.ListID, gMyName)
                If gRefreshDatabase Then
                    DeleteListRecordFromDB(TableNameDB, _tempItemSubtotal.ListID)
                    glog.LogEntry(gInfo, "Record deleted on the database: " & _tempItemSubtotal.ListID, gMyName)
                    RaiseEvent StatusEvent("Record deleted on the database...")
                Else
                    glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                End If
            Else
                NewError(TableNameQB, "DeleteRecords", gStatusMessage, gIDKEYUpdating)
                glog.LogEntry(gError, "Error deleting record. Table: ItemSubtotal. Record: " & _tempItemSubtotal.ListID & ". " & gStatusMessage, gMyName)
                SetOperationFieldListID(TableNameDB, _tempItemSubtotal.ListID)
                RaiseEvent StatusEvent("Error deleting record from QuickBooks...")
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error deleting record from QuickBooks. ItemSubtotal table. " & "ListID:" & _tempItemSubtotal.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "DeleteRecords", ex.Message, gIDKEYUpdating)
        End Try

    End Sub
    ''' <summary>
    ''' Adds the item subtotal to QuickBooks and, when the task refreshes the database, stores the result there.
    ''' </summary>
    ''' <param name="_tempItemSubtotal">The item subtotal object to create on QB.</param>
    ''' <param name="_requestID">The request ID of the add request.</param>
    Private Sub AddRecords(ByVal _tempItemSubtotal As ItemSubtotal, ByVal _requestID As Integer)

        ' Fails quietly when the record body cannot be built; every other outcome is logged to
        ' gRequestXmlList and gResponseXmlList.
        Dim msg As String

        Try
            RaiseEvent StatusEvent("Adding records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            msg = ""
            msg = _tempItemSubtotal.CheckBeforeSend_AddRq()
            If msg = "" Then
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                ' A body error returns after the header was written and before anything is logged.
                ' That record therefore leaves no entry in the XML logs and no error record.
                If _tempItemSubtotal.BuildXml_AddRq() <> "" Then Exit Sub
                BuildXmlTableFooterAddRq(TableNameQB)
                gResponse = gXmlBuilder.NewSendRequest
                GetAttributesFromAddRs(TableNameQB)
                ' gOperationResult holds the package error text if there is one, and the status
                ' severity otherwise. A successful refresh below replaces it with Added.
                If gResponseQBError <> "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If
                gRequestXmlList.Add(Tuple.Create(_tempItemSubtotal.ListID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_tempItemSubtotal.ListID, gResponse))

                ' Success means a non-empty reply whose severity is not Error, so a Warning
                ' severity counts as success.
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordAdded += 1
                    RaiseEvent RecordEvent(gRecordAdded, gRecordAddCount)
                    ' QuickBooks assigns the new record's ListID, EditSequence and times, so with
                    ' gRefreshDatabase the record is read back from the ItemSubtotalAddRs reply
                    ' before it is stored.
                    If gRefreshDatabase Then
                        itemSubtotalList = New List(Of ItemSubtotal)
                        WalkItemSubtotalQueryRs(itemSubtotalList, gResponse, True)
                        ' The item is in QuickBooks now; when the reply held no record, the row kept
                        ' under the local ListID is marked so that it is not added again.
                        If itemSubtotalList.Count = 0 Then SetOperationFieldListID(TableNameDB, _tempItemSubtotal.ListID)
                        itemSubtotalList.First.UserData = gUserData
                        ' Only once the reply has given the record is the local row deleted by the
                        ' ListID it had in the database. It is then replaced by the record as the
                        ' package returned it, which carries the package's ListID.
                        DeleteListRecordFromDB(TableNameDB, _tempItemSubtotal.ListID)
                        RaiseEvent StatusEvent("Record deleted on the database...")
                        ' The record is written through the same upsert a populate uses, so its
                        ' items row is rewritten as well.
                        SendResponseToDatabase(itemSubtotalList)
                        gOperationResult = "Added"
                        ' The row is addressed by the ListID that QuickBooks returned, since the
                        ' row under the local ListID was deleted above.
                        SetOperationFieldListID(TableNameDB, itemSubtotalList.First.ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                    End If
                Else
                    NewError(TableNameQB, "AddRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error adding record. Table: ItemSubtotal. " & gStatusMessage, gMyName)
                    SetOperationFieldListID(TableNameDB, _tempItemSubtotal.ListID)
                    RaiseEvent StatusEvent("Error adding record from QuickBooks...")
                End If
            Else
                ' A validation failure is logged with empty request text and with the validation
                ' message in place of a reply.
                gRequestXmlList.Add(Tuple.Create(_tempItemSubtotal.ListID, ""))
                gResponseXmlList.Add(Tuple.Create(_tempItemSubtotal.ListID, msg))
                glog.LogEntry(gError, "ItemSubtotal table. " & "ListID: " & _tempItemSubtotal.ListID & ". " & "Error . " & msg, gMyName)
                NewError(TableNameQB, "AddRecords", msg, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
                Exit Sub
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error adding record to QuickBooks from database. ItemSubtotal table. " & "ListID:" & _tempItemSubtotal.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "AddRecords", ex.Message, gIDKEYUpdating)
        End Try

    End Sub
    ''' <summary>
    ''' Modifies one record in QuickBooks for UpdateQB, resending with the reply's EditSequence
    ''' while the status is 3200, as UpdateRecords does. Success is judged as in AddRecords. With
    ''' gRefreshDatabase, the returned record is upserted over the existing row, which keeps its
    ''' ListID, so no delete comes first.
    ''' </summary>
    Private Sub ModRecords(ByVal _tempItemSubtotal As ItemSubtotal, ByVal _requestID As Integer)

        Dim msg As String

        Try
            RaiseEvent StatusEvent("Modifying records to QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Exit Sub
            End If

            msg = ""
            msg = _tempItemSubtotal.CheckBeforeSend_ModRq()
            If msg = "" Then
TryToSendAgain:
                BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                If _tempItemSubtotal.BuildXml_ModRq() <> "" Then Exit Sub
                BuildXmlTableFooterModRq(TableNameQB)
                gResponse = gXmlBuilder.NewSendRequest
                GetAttributesFromModRs(TableNameQB)
                Select Case gStatusCode
                    Case "3200"
                        ' This local list hides the itemSubtotalList field inside the Case block,
                        ' so the retry does not disturb the field.
                        Dim itemSubtotalList As New List(Of ItemSubtotal)
                        WalkItemSubtotalQueryRs(itemSubtotalList, gResponse, False, True)
                        _tempItemSubtotal.EditSequence = itemSubtotalList.First.EditSequence
                        GoTo TryToSendAgain
                End Select

                If gResponseQBError <> "" Then
                    gOperationResult = gResponseQBError
                Else
                    gOperationResult = gStatusSeverity
                End If
                gRequestXmlList.Add(Tuple.Create(_tempItemSubtotal.ListID, gXmlBuilder.GetXmlRequest))
                gResponseXmlList.Add(Tuple.Create(_tempItemSubtotal.ListID, gResponse))
                If gStatusSeverity <> "Error" And gResponse <> "" Then
                    gRecordUpdated += 1
                    RaiseEvent RecordEvent(gRecordUpdated, gRecordUpdateCount)
                    ' Updated replaces the value set just above, so after a success
                    ' gOperationResult reads Updated even when the severity was Warning.
                    gOperationResult = "Updated"
                    If gRefreshDatabase Then
                        itemSubtotalList = New List(Of ItemSubtotal)
                        WalkItemSubtotalQueryRs(itemSubtotalList, gResponse, False, True)
                        itemSubtotalList.First.UserData = gUserData
                        ' The reply is walked as a ModRs and its record gets the caller's
                        ' UserData. It is then upserted and its items row rewritten.
                        SendResponseToDatabase(itemSubtotalList)
                        SetOperationFieldListID(TableNameDB, itemSubtotalList.First.ListID)
                        RaiseEvent StatusEvent("Record refreshed on the database...")
                    Else
                        glog.LogEntry(gWarning, "This task only updates to QuickBooks. Database won't be refreshed", gMyName)
                    End If
                Else
                    NewError(TableNameQB, "ModRecords", gStatusMessage, gIDKEYUpdating)
                    glog.LogEntry(gError, "Error modifying record. Table: ItemSubtotal. " & gStatusMessage, gMyName)
                    SetOperationFieldListID(TableNameDB, _tempItemSubtotal.ListID)
                    RaiseEvent StatusEvent("Error modifying record from QuickBooks...")
                End If

            Else
                gRequestXmlList.Add(Tuple.Create(_tempItemSubtotal.ListID, ""))
                gResponseXmlList.Add(Tuple.Create(_tempItemSubtotal.ListID, msg))
                glog.LogEntry(gError, "ItemSubtotal table. " & "ListID: " & _tempItemSubtotal.ListID & ". " & "Error . " & msg, gMyName)
                NewError(TableNameQB, "ModRecords", msg, gIDKEYUpdating)
                RaiseEvent StatusEvent("Error parsing record from database...")
                Exit Sub
            End If

        Catch ex As Exception
            glog.LogEntry(gError, "Error modifying record to QuickBooks from database. ItemSubtotal table. " & "ListID:" & _tempItemSubtotal.ListID & ". " & ex.Message, gMyName)
            NewError(TableNameQB, "ModRecords", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

#End Region

#Region "Methods: Private"

    ''' <summary>
    ''' Picks the writer for the configured database type, and Azure uses the SQL Server routine.
    ''' Any other type writes nothing. Exceptions are logged and recorded with a Nothing error list,
    ''' so they do not reach the caller.
    ''' </summary>
    Private Sub SendResponseToDatabase(ByVal _itemSubtotalList As List(Of ItemSubtotal))

        Try
            Select Case gDatabaseSchema.DbType
                Case DatabaseType.Access
                    AccessPopulate(_itemSubtotalList)
                Case DatabaseType.SQLServer
                    SQLServerPopulate(_itemSubtotalList)
                Case DatabaseType.Azure
                    SQLServerPopulate(_itemSubtotalList)
                Case DatabaseType.MySQL
                    MySQLServerPopulate(_itemSubtotalList)
                Case DatabaseType.Oracle
                    OraclePopulate(_itemSubtotalList)
            End Select
        Catch ex As Exception
            glog.LogEntry(gError, "Error Sending ItemSubtotal Response to database. " & ex.Message, gMyName)
            NewError(TableNameQB, "SendResponseToDatabase", ex.Message, "", Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Upserts each record into itemsubtotal over oConnAccess, then rewrites its items row. The
    ''' ListID lookup runs only when gSupportUserDataField is set, gAppendData is empty or a refresh
    ''' is running; otherwise count stays 0 and every record takes the INSERT branch. Each record
    ''' has its own Try, so a failing row is logged and the rest still go. All table rows are
    ''' written before any items row.
    ''' </summary>
    Private Sub AccessPopulate(ByVal _itemSubtotalList As List(Of ItemSubtotal))

        Dim SQLInsert As String = ""
        Dim SQLStatement As String = ""
        Dim SQLInto As String = ""
        Dim SQLInsertValue As String = ""

        ' Declared as Object so it can take ExecuteScalar's result directly; the comparison with 0
        ' below is late-bound.
        Dim count As Object = 0

        For Each ItemSubtotal As ItemSubtotal In _itemSubtotalList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' gRecordSent is not reset here. The caller resets it, so RecordEvent shows
                ' progress over the whole load, for example 101 of 250 at the start of a second
                ' block.
                gRecordSent += 1
                SQLStatement = ""
                RaiseEvent StatusEvent("Sending to database: ItemSubtotal")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    SQLInsert = "SELECT COUNT(*) FROM itemsubtotal WHERE ListID = @ListID"
                    commandAccess = New OleDbCommand(SQLInsert, oConnAccess)
                    ' Appending an empty string turns a Nothing ListID into an empty string, so
                    ' the parameter always carries a value.
                    commandAccess.Parameters.AddWithValue("@ListID", ItemSubtotal.ListID & "")
                    count = commandAccess.ExecuteScalar
                    commandAccess.Dispose()
                End If

                If count > 0 Then
                    ' The SET list takes non-empty fields only, so an empty value never overwrites
                    ' what the row holds. TimeCreated is added without a leading comma and every
                    ' other field with one, and the Replace below removes the comma left when
                    ' TimeCreated is empty. With only Name set, "Set ,Name=@Name,LSData=@LSData"
                    ' becomes "Set Name=@Name,LSData=@LSData".
                    SQLStatement = "UPDATE itemsubtotal Set "

                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()
                        ' Convert.ToDateTime parses the timestamp text. Text it cannot parse
                        ' throws, and the catch then skips this record's table write.
                        If ItemSubtotal.TimeCreated <> "" Then .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(ItemSubtotal.TimeCreated)) : SQLStatement = SQLStatement & "TimeCreated=@TimeCreated"
                        If ItemSubtotal.TimeModified <> "" Then .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(ItemSubtotal.TimeModified)) : SQLStatement = SQLStatement & ",TimeModified=@TimeModified"
                        If ItemSubtotal.EditSequence <> "" Then .Parameters.AddWithValue("@EditSequence", ItemSubtotal.EditSequence) : SQLStatement = SQLStatement & ",EditSequence=@EditSequence"
                        If ItemSubtotal.Name <> "" Then .Parameters.AddWithValue("@Name", ItemSubtotal.Name) : SQLStatement = SQLStatement & ",Name=@Name"
                        If ItemSubtotal.BarCodeValue <> "" Then .Parameters.AddWithValue("@BarCodeValue", ItemSubtotal.BarCodeValue) : SQLStatement = SQLStatement & ",BarCodeValue=@BarCodeValue"
                        ' Convert.ToBoolean accepts only true or false in any case. Other text
                        ' throws and skips the record.
                        If ItemSubtotal.IsActive <> "" Then .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(ItemSubtotal.IsActive)) : SQLStatement = SQLStatement & ",IsActive=@IsActive"
                        If ItemSubtotal.ItemDesc <> "" Then .Parameters.AddWithValue("@ItemDesc", ItemSubtotal.ItemDesc) : SQLStatement = SQLStatement & ",ItemDesc=@ItemDesc"
                        If ItemSubtotal.SpecialItemType <> "" Then .Parameters.AddWithValue("@SpecialItemType", ItemSubtotal.SpecialItemType) : SQLStatement = SQLStatement & ",SpecialItemType=@SpecialItemType"
                        If ItemSubtotal.ExternalGUID <> "" Then .Parameters.AddWithValue("@ExternalGUID", ItemSubtotal.ExternalGUID) : SQLStatement = SQLStatement & ",ExternalGUID=@ExternalGUID"
                        ' LSData is set to an empty string on every update, clearing whatever the
                        ' column held.
                        .Parameters.AddWithValue("@LSData", "") : SQLStatement = SQLStatement & ",LSData=@LSData"
                        SQLStatement = SQLStatement.Replace("UPDATE itemsubtotal Set ,", "UPDATE itemsubtotal Set ")
                        ' UserData is added after the Replace and always follows LSData, so it can
                        ' never be the first item of the SET list.
                        If ItemSubtotal.UserData <> "" Then .Parameters.AddWithValue("@UserData", ItemSubtotal.UserData) : SQLStatement = SQLStatement & ",UserData=@UserData"
                        ' OleDb binds parameters by position, not by name. The AddWithValue calls
                        ' must follow the order of the placeholders in the text, which is why
                        ' ListID is added last to match the WHERE clause.
                        .Parameters.AddWithValue("@ListID", If(ItemSubtotal.ListID, "")) : SQLStatement = SQLStatement & " WHERE ListID=@ListID"

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = SQLStatement
                    End With

                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsUpdated += 1

                Else
                    ' Columns and placeholders are built in step, and every field after ListID
                    ' carries a leading comma that TrimStart removes when ListID is empty. ListID
                    ' and Name alone give "( ListID,Name ) VALUES ( @ListID,@Name )".
                    SQLInto = ""
                    SQLInsertValue = ""
                    SQLStatement = "INSERT INTO itemsubtotal ( "

                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()
                        If ItemSubtotal.ListID <> "" Then .Parameters.AddWithValue("@ListID", ItemSubtotal.ListID) : SQLInto = SQLInto & "ListID" : SQLInsertValue = SQLInsertValue & "@ListID"
                        If ItemSubtotal.TimeCreated <> "" Then .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(ItemSubtotal.TimeCreated)) : SQLInto = SQLInto & ",TimeCreated" : SQLInsertValue = SQLInsertValue & ",@TimeCreated"
                        If ItemSubtotal.TimeModified <> "" Then .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(ItemSubtotal.TimeModified)) : SQLInto = SQLInto & ",TimeModified" : SQLInsertValue = SQLInsertValue & ",@TimeModified"
                        If ItemSubtotal.EditSequence <> "" Then .Parameters.AddWithValue("@EditSequence", ItemSubtotal.EditSequence) : SQLInto = SQLInto & ",EditSequence" : SQLInsertValue = SQLInsertValue & ",@EditSequence"
                        If ItemSubtotal.Name <> "" Then .Parameters.AddWithValue("@Name", ItemSubtotal.Name) : SQLInto = SQLInto & ",Name" : SQLInsertValue = SQLInsertValue & ",@Name"
                        If ItemSubtotal.BarCodeValue <> "" Then .Parameters.AddWithValue("@BarCodeValue", ItemSubtotal.BarCodeValue) : SQLInto = SQLInto & ",BarCodeValue" : SQLInsertValue = SQLInsertValue & ",@BarCodeValue"
                        If ItemSubtotal.IsActive <> "" Then .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(ItemSubtotal.IsActive)) : SQLInto = SQLInto & ",IsActive" : SQLInsertValue = SQLInsertValue & ",@IsActive"
                        If ItemSubtotal.ItemDesc <> "" Then .Parameters.AddWithValue("@ItemDesc", ItemSubtotal.ItemDesc) : SQLInto = SQLInto & ",ItemDesc" : SQLInsertValue = SQLInsertValue & ",@ItemDesc"
                        If ItemSubtotal.SpecialItemType <> "" Then .Parameters.AddWithValue("@SpecialItemType", ItemSubtotal.SpecialItemType) : SQLInto = SQLInto & ",SpecialItemType" : SQLInsertValue = SQLInsertValue & ",@SpecialItemType"
                        If ItemSubtotal.ExternalGUID <> "" Then .Parameters.AddWithValue("@ExternalGUID", ItemSubtotal.ExternalGUID) : SQLInto = SQLInto & ",ExternalGUID" : SQLInsertValue = SQLInsertValue & ",@ExternalGUID"
                        If ItemSubtotal.UserData <> "" Then .Parameters.AddWithValue("@UserData", ItemSubtotal.UserData) : SQLInto = SQLInto & ",UserData" : SQLInsertValue = SQLInsertValue & ",@UserData"

                        SQLStatement = SQLStatement & SQLInto.TrimStart(","c) & " ) VALUES ( " & SQLInsertValue.TrimStart(","c) & " )"

                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = SQLStatement
                    End With

                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    gRowsAdded += 1
                End If

            Catch ex As Exception
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                glog.LogEntry(gError, "Error Populating Access db. ListID:" & ItemSubtotal.ListID & ". " & SQLStatement & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Access", ex.Message, "")
            End Try
        Next

        ' Second pass: for every record, whether or not its table write succeeded, the items row
        ' for its ListID is deleted and inserted again, with Name in FullName, itemsubtotal in
        ' TableName, and the bar code and external GUID when present.
        For Each item In _itemSubtotalList
            Try
                RaiseEvent StatusEvent("Sending to database: Item")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' The row is removed before the insert, so writing the same ListID again replaces
                ' its items row rather than adding a second one.
                DeleteListRecordFromDB("items", item.ListID)


                SQLInto = ""
                SQLInsertValue = ""
                SQLStatement = "INSERT INTO items ( "

                commandAccess = New OleDbCommand
                With commandAccess
                    .Parameters.Clear()
                    If item.ListID <> "" Then
                        .Parameters.AddWithValue("@ListID", item.ListID)
                        SQLInto = SQLInto & "ListID"
                        SQLInsertValue = SQLInsertValue & "@ListID"
                    End If

                    If item.Name <> "" Then
                        .Parameters.AddWithValue("@FullName", item.Name)
                        SQLInto = SQLInto & ",FullName"
                        SQLInsertValue = SQLInsertValue & ",@FullName"
                    End If

                    .Parameters.AddWithValue("@TableName", TableNameDB)
                    SQLInto = SQLInto & ",TableName"
                    SQLInsertValue = SQLInsertValue & ",@TableName"

                    If item.BarCodeValue <> "" Then
                        .Parameters.AddWithValue("@BarCodeValue", item.BarCodeValue)
                        SQLInto = SQLInto & ",BarCodeValue"
                        SQLInsertValue = SQLInsertValue & ",@BarCodeValue"
                    End If

                    If item.ExternalGUID <> "" Then
                        .Parameters.AddWithValue("@ExternalGUID", item.ExternalGUID)
                        SQLInto = SQLInto & ",ExternalGUID"
                        SQLInsertValue = SQLInsertValue & ",@ExternalGUID"
                    End If

                    SQLStatement = SQLStatement & SQLInto.TrimStart(","c) & " ) VALUES ( " & SQLInsertValue.TrimStart(","c) & " )"
                    .Connection = oConnAccess
                    .CommandType = CommandType.Text
                    .CommandText = SQLStatement
                End With
                commandAccess.ExecuteNonQuery()
                commandAccess.Dispose()
            Catch ex As Exception
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & item.ListID & ". " & SQLStatement & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
            End Try
        Next

    End Sub

    ''' <summary>
    ''' SQL section
    ''' </summary>
    ''' <param name="_itemSubtotalList"></param>
    ''' <remarks></remarks>
    Private Sub SQLServerPopulate(ByVal _itemSubtotalList As List(Of ItemSubtotal))

        ' Same two passes as AccessPopulate, over oConnSQL, and used for Azure too. SqlClient
        ' binds @ parameters by name, so the Add order need not follow the text, but each name
        ' must match its placeholder exactly.
        Dim SQLInsert As String = ""
        Dim SQLStatement As String = ""
        Dim SQLInto As String = ""
        Dim SQLInsertValue As String = ""

        Dim count As Object = 0

        For Each ItemSubtotal As ItemSubtotal In _itemSubtotalList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                gRecordSent += 1
                SQLStatement = ""
                RaiseEvent StatusEvent("Sending to database: ItemSubtotal")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The lookup decides between UPDATE and INSERT. When the condition is false it is
                ' skipped for the whole call, and count stays 0.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    SQLInsert = "SELECT COUNT(*) FROM itemsubtotal WHERE ListID = @ListID"
                    commandSQL = New SqlCommand(SQLInsert, oConnSQL)
                    commandSQL.Parameters.AddWithValue("@ListID", ItemSubtotal.ListID & "")
                    count = commandSQL.ExecuteScalar
                    commandSQL.Dispose()
                End If

                If count > 0 Then
                    SQLStatement = "UPDATE itemsubtotal Set "

                    commandSQL = New SqlCommand
                    With commandSQL
                        .Parameters.Clear()
                        If ItemSubtotal.TimeCreated <> "" Then .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(ItemSubtotal.TimeCreated)) : SQLStatement = SQLStatement & "TimeCreated=@TimeCreated"
                        If ItemSubtotal.TimeModified <> "" Then .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(ItemSubtotal.TimeModified)) : SQLStatement = SQLStatement & ",TimeModified=@TimeModified"
                        If ItemSubtotal.EditSequence <> "" Then .Parameters.AddWithValue("@EditSequence", ItemSubtotal.EditSequence) : SQLStatement = SQLStatement & ",EditSequence=@EditSequence"
                        If ItemSubtotal.Name <> "" Then .Parameters.AddWithValue("@Name", ItemSubtotal.Name) : SQLStatement = SQLStatement & ",Name=@Name"
                        If ItemSubtotal.BarCodeValue <> "" Then .Parameters.AddWithValue("@BarCodeValue", ItemSubtotal.BarCodeValue) : SQLStatement = SQLStatement & ",BarCodeValue=@BarCodeValue"
                        If ItemSubtotal.IsActive <> "" Then .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(ItemSubtotal.IsActive)) : SQLStatement = SQLStatement & ",IsActive=@IsActive"
                        If ItemSubtotal.ItemDesc <> "" Then .Parameters.AddWithValue("@ItemDesc", ItemSubtotal.ItemDesc) : SQLStatement = SQLStatement & ",ItemDesc=@ItemDesc"
                        If ItemSubtotal.SpecialItemType <> "" Then .Parameters.AddWithValue("@SpecialItemType", ItemSubtotal.SpecialItemType) : SQLStatement = SQLStatement & ",SpecialItemType=@SpecialItemType"
                        If ItemSubtotal.ExternalGUID <> "" Then .Parameters.AddWithValue("@ExternalGUID", ItemSubtotal.ExternalGUID) : SQLStatement = SQLStatement & ",ExternalGUID=@ExternalGUID"
                        .Parameters.AddWithValue("@LSData", "") : SQLStatement = SQLStatement & ",LSData=@LSData"
                        SQLStatement = SQLStatement.Replace("UPDATE itemsubtotal Set ,", "UPDATE itemsubtotal Set ")
                        If ItemSubtotal.UserData <> "" Then .Parameters.AddWithValue("@UserData", ItemSubtotal.UserData) : SQLStatement = SQLStatement & ",UserData=@UserData"
                        ' If() turns a Nothing ListID into an empty string, so the WHERE parameter
                        ' always has a value.
                        .Parameters.AddWithValue("@ListID", If(ItemSubtotal.ListID, "")) : SQLStatement = SQLStatement & " WHERE ListID=@ListID"

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = SQLStatement
                    End With

                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsUpdated += 1

                Else
                    SQLInto = ""
                    SQLInsertValue = ""
                    SQLStatement = "INSERT INTO itemsubtotal ( "

                    commandSQL = New SqlCommand
                    With commandSQL
                        .Parameters.Clear()
                        If ItemSubtotal.ListID <> "" Then .Parameters.AddWithValue("@ListID", ItemSubtotal.ListID) : SQLInto = SQLInto & "ListID" : SQLInsertValue = SQLInsertValue & "@ListID"
                        If ItemSubtotal.TimeCreated <> "" Then .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(ItemSubtotal.TimeCreated)) : SQLInto = SQLInto & ",TimeCreated" : SQLInsertValue = SQLInsertValue & ",@TimeCreated"
                        If ItemSubtotal.TimeModified <> "" Then .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(ItemSubtotal.TimeModified)) : SQLInto = SQLInto & ",TimeModified" : SQLInsertValue = SQLInsertValue & ",@TimeModified"
                        If ItemSubtotal.EditSequence <> "" Then .Parameters.AddWithValue("@EditSequence", ItemSubtotal.EditSequence) : SQLInto = SQLInto & ",EditSequence" : SQLInsertValue = SQLInsertValue & ",@EditSequence"
                        If ItemSubtotal.Name <> "" Then .Parameters.AddWithValue("@Name", ItemSubtotal.Name) : SQLInto = SQLInto & ",Name" : SQLInsertValue = SQLInsertValue & ",@Name"
                        If ItemSubtotal.BarCodeValue <> "" Then .Parameters.AddWithValue("@BarCodeValue", ItemSubtotal.BarCodeValue) : SQLInto = SQLInto & ",BarCodeValue" : SQLInsertValue = SQLInsertValue & ",@BarCodeValue"
                        If ItemSubtotal.IsActive <> "" Then .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(ItemSubtotal.IsActive)) : SQLInto = SQLInto & ",IsActive" : SQLInsertValue = SQLInsertValue & ",@IsActive"
                        If ItemSubtotal.ItemDesc <> "" Then .Parameters.AddWithValue("@ItemDesc", ItemSubtotal.ItemDesc) : SQLInto = SQLInto & ",ItemDesc" : SQLInsertValue = SQLInsertValue & ",@ItemDesc"
                        If ItemSubtotal.SpecialItemType <> "" Then .Parameters.AddWithValue("@SpecialItemType", ItemSubtotal.SpecialItemType) : SQLInto = SQLInto & ",SpecialItemType" : SQLInsertValue = SQLInsertValue & ",@SpecialItemType"
                        If ItemSubtotal.ExternalGUID <> "" Then .Parameters.AddWithValue("@ExternalGUID", ItemSubtotal.ExternalGUID) : SQLInto = SQLInto & ",ExternalGUID" : SQLInsertValue = SQLInsertValue & ",@ExternalGUID"
                        If ItemSubtotal.UserData <> "" Then .Parameters.AddWithValue("@UserData", ItemSubtotal.UserData) : SQLInto = SQLInto & ",UserData" : SQLInsertValue = SQLInsertValue & ",@UserData"

                        SQLStatement = SQLStatement & SQLInto.TrimStart(","c) & " ) VALUES ( " & SQLInsertValue.TrimStart(","c) & " )"

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = SQLStatement
                    End With

                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsAdded += 1
                End If

            Catch ex As Exception
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & ItemSubtotal.ListID & ". " & SQLStatement & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
            End Try
        Next

        ' Rewrites the items row for every record, as AccessPopulate's second pass does, after all
        ' itemsubtotal rows have been written.
        For Each item In _itemSubtotalList
            Try
                RaiseEvent StatusEvent("Sending to database: Item")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                DeleteListRecordFromDB("items", item.ListID)


                SQLInto = ""
                SQLInsertValue = ""
                SQLStatement = "INSERT INTO items ( "

                commandSQL = New SqlCommand
                With commandSQL
                    .Parameters.Clear()
                    If item.ListID <> "" Then
                        .Parameters.AddWithValue("@ListID", item.ListID)
                        SQLInto = SQLInto & "ListID"
                        SQLInsertValue = SQLInsertValue & "@ListID"
                    End If

                    If item.Name <> "" Then
                        .Parameters.AddWithValue("@FullName", item.Name)
                        SQLInto = SQLInto & ",FullName"
                        SQLInsertValue = SQLInsertValue & ",@FullName"
                    End If

                    .Parameters.AddWithValue("@TableName", TableNameDB)
                    SQLInto = SQLInto & ",TableName"
                    SQLInsertValue = SQLInsertValue & ",@TableName"

                    If item.BarCodeValue <> "" Then
                        .Parameters.AddWithValue("@BarCodeValue", item.BarCodeValue)
                        SQLInto = SQLInto & ",BarCodeValue"
                        SQLInsertValue = SQLInsertValue & ",@BarCodeValue"
                    End If

                    If item.ExternalGUID <> "" Then
                        .Parameters.AddWithValue("@ExternalGUID", item.ExternalGUID)
                        SQLInto = SQLInto & ",ExternalGUID"
                        SQLInsertValue = SQLInsertValue & ",@ExternalGUID"
                    End If

                    SQLStatement = SQLStatement & SQLInto.TrimStart(","c) & " ) VALUES ( " & SQLInsertValue.TrimStart(","c) & " )"
                    .Connection = oConnSQL
                    .CommandType = CommandType.Text
                    .CommandText = SQLStatement
                End With
                commandSQL.ExecuteNonQuery()
                commandSQL.Dispose()
            Catch ex As Exception
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & item.ListID & ". " & SQLStatement & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
            End Try
        Next

    End Sub

    ''' <summary>
    ''' MySQL Section
    ''' </summary>
    ''' <param name="_itemSubtotalList"></param>
    ''' <remarks></remarks>
    Private Sub MySQLServerPopulate(ByVal _itemSubtotalList As List(Of ItemSubtotal))

        ' Same two passes over oConnMySQL. MySqlCommand binds the @ placeholders by name, so
        ' parameter order does not matter here.
        Dim SQLInsert As String = ""
        Dim SQLStatement As String = ""
        Dim SQLInto As String = ""
        Dim SQLInsertValue As String = ""

        Dim count As Object = 0

        For Each ItemSubtotal As ItemSubtotal In _itemSubtotalList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                gRecordSent += 1
                SQLStatement = ""
                RaiseEvent StatusEvent("Sending to database: ItemSubtotal")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    SQLInsert = "SELECT COUNT(*) FROM itemsubtotal WHERE ListID = @ListID"
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(SQLInsert, oConnMySQL)
                    commandMySQL.Parameters.AddWithValue("@ListID", ItemSubtotal.ListID & "")
                    ' COUNT(*) comes back as a 64-bit integer, which the late-bound comparison
                    ' with 0 below handles.
                    count = commandMySQL.ExecuteScalar()
                    commandMySQL.Dispose()
                End If

                If count > 0 Then
                    SQLStatement = "UPDATE itemsubtotal Set "

                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        If ItemSubtotal.TimeCreated <> "" Then .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(ItemSubtotal.TimeCreated)) : SQLStatement = SQLStatement & "TimeCreated=@TimeCreated"
                        If ItemSubtotal.TimeModified <> "" Then .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(ItemSubtotal.TimeModified)) : SQLStatement = SQLStatement & ",TimeModified=@TimeModified"
                        If ItemSubtotal.EditSequence <> "" Then .Parameters.AddWithValue("@EditSequence", ItemSubtotal.EditSequence) : SQLStatement = SQLStatement & ",EditSequence=@EditSequence"
                        If ItemSubtotal.Name <> "" Then .Parameters.AddWithValue("@Name", ItemSubtotal.Name) : SQLStatement = SQLStatement & ",Name=@Name"
                        If ItemSubtotal.BarCodeValue <> "" Then .Parameters.AddWithValue("@BarCodeValue", ItemSubtotal.BarCodeValue) : SQLStatement = SQLStatement & ",BarCodeValue=@BarCodeValue"
                        If ItemSubtotal.IsActive <> "" Then .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(ItemSubtotal.IsActive)) : SQLStatement = SQLStatement & ",IsActive=@IsActive"
                        If ItemSubtotal.ItemDesc <> "" Then .Parameters.AddWithValue("@ItemDesc", ItemSubtotal.ItemDesc) : SQLStatement = SQLStatement & ",ItemDesc=@ItemDesc"
                        If ItemSubtotal.SpecialItemType <> "" Then .Parameters.AddWithValue("@SpecialItemType", ItemSubtotal.SpecialItemType) : SQLStatement = SQLStatement & ",SpecialItemType=@SpecialItemType"
                        If ItemSubtotal.ExternalGUID <> "" Then .Parameters.AddWithValue("@ExternalGUID", ItemSubtotal.ExternalGUID) : SQLStatement = SQLStatement & ",ExternalGUID=@ExternalGUID"
                        .Parameters.AddWithValue("@LSData", "") : SQLStatement = SQLStatement & ",LSData=@LSData"
                        SQLStatement = SQLStatement.Replace("UPDATE itemsubtotal Set ,", "UPDATE itemsubtotal Set ")
                        If ItemSubtotal.UserData <> "" Then .Parameters.AddWithValue("@UserData", ItemSubtotal.UserData) : SQLStatement = SQLStatement & ",UserData=@UserData"
                        .Parameters.AddWithValue("@ListID", If(ItemSubtotal.ListID, "")) : SQLStatement = SQLStatement & " WHERE ListID=@ListID"

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = SQLStatement
                    End With

                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsUpdated += 1

                Else
                    SQLInto = ""
                    SQLInsertValue = ""
                    SQLStatement = "INSERT INTO itemsubtotal ( "

                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        If ItemSubtotal.ListID <> "" Then .Parameters.AddWithValue("@ListID", ItemSubtotal.ListID) : SQLInto = SQLInto & "ListID" : SQLInsertValue = SQLInsertValue & "@ListID"
                        If ItemSubtotal.TimeCreated <> "" Then .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(ItemSubtotal.TimeCreated)) : SQLInto = SQLInto & ",TimeCreated" : SQLInsertValue = SQLInsertValue & ",@TimeCreated"
                        If ItemSubtotal.TimeModified <> "" Then .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(ItemSubtotal.TimeModified)) : SQLInto = SQLInto & ",TimeModified" : SQLInsertValue = SQLInsertValue & ",@TimeModified"
                        If ItemSubtotal.EditSequence <> "" Then .Parameters.AddWithValue("@EditSequence", ItemSubtotal.EditSequence) : SQLInto = SQLInto & ",EditSequence" : SQLInsertValue = SQLInsertValue & ",@EditSequence"
                        If ItemSubtotal.Name <> "" Then .Parameters.AddWithValue("@Name", ItemSubtotal.Name) : SQLInto = SQLInto & ",Name" : SQLInsertValue = SQLInsertValue & ",@Name"
                        If ItemSubtotal.BarCodeValue <> "" Then .Parameters.AddWithValue("@BarCodeValue", ItemSubtotal.BarCodeValue) : SQLInto = SQLInto & ",BarCodeValue" : SQLInsertValue = SQLInsertValue & ",@BarCodeValue"
                        If ItemSubtotal.IsActive <> "" Then .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(ItemSubtotal.IsActive)) : SQLInto = SQLInto & ",IsActive" : SQLInsertValue = SQLInsertValue & ",@IsActive"
                        If ItemSubtotal.ItemDesc <> "" Then .Parameters.AddWithValue("@ItemDesc", ItemSubtotal.ItemDesc) : SQLInto = SQLInto & ",ItemDesc" : SQLInsertValue = SQLInsertValue & ",@ItemDesc"
                        If ItemSubtotal.SpecialItemType <> "" Then .Parameters.AddWithValue("@SpecialItemType", ItemSubtotal.SpecialItemType) : SQLInto = SQLInto & ",SpecialItemType" : SQLInsertValue = SQLInsertValue & ",@SpecialItemType"
                        If ItemSubtotal.ExternalGUID <> "" Then .Parameters.AddWithValue("@ExternalGUID", ItemSubtotal.ExternalGUID) : SQLInto = SQLInto & ",ExternalGUID" : SQLInsertValue = SQLInsertValue & ",@ExternalGUID"
                        If ItemSubtotal.UserData <> "" Then .Parameters.AddWithValue("@UserData", ItemSubtotal.UserData) : SQLInto = SQLInto & ",UserData" : SQLInsertValue = SQLInsertValue & ",@UserData"

                        SQLStatement = SQLStatement & SQLInto.TrimStart(","c) & " ) VALUES ( " & SQLInsertValue.TrimStart(","c) & " )"

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = SQLStatement
                    End With

                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    gRowsAdded += 1
                End If

            Catch ex As Exception
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & ItemSubtotal.ListID & ". " & SQLStatement & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
            End Try
        Next

        For Each item In _itemSubtotalList
            Try
                RaiseEvent StatusEvent("Sending to database: Item")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                DeleteListRecordFromDB("items", item.ListID)


                SQLInto = ""
                SQLInsertValue = ""
                SQLStatement = "INSERT INTO items ( "

                commandMySQL = New MySql.Data.MySqlClient.MySqlCommand
                With commandMySQL
                    .Parameters.Clear()
                    If item.ListID <> "" Then
                        .Parameters.AddWithValue("@ListID", item.ListID)
                        SQLInto = SQLInto & "ListID"
                        SQLInsertValue = SQLInsertValue & "@ListID"
                    End If

                    If item.Name <> "" Then
                        .Parameters.AddWithValue("@FullName", item.Name)
                        SQLInto = SQLInto & ",FullName"
                        SQLInsertValue = SQLInsertValue & ",@FullName"
                    End If

                    .Parameters.AddWithValue("@TableName", TableNameDB)
                    SQLInto = SQLInto & ",TableName"
                    SQLInsertValue = SQLInsertValue & ",@TableName"

                    If item.BarCodeValue <> "" Then
                        .Parameters.AddWithValue("@BarCodeValue", item.BarCodeValue)
                        SQLInto = SQLInto & ",BarCodeValue"
                        SQLInsertValue = SQLInsertValue & ",@BarCodeValue"
                    End If

                    If item.ExternalGUID <> "" Then
                        .Parameters.AddWithValue("@ExternalGUID", item.ExternalGUID)
                        SQLInto = SQLInto & ",ExternalGUID"
                        SQLInsertValue = SQLInsertValue & ",@ExternalGUID"
                    End If

                    SQLStatement = SQLStatement & SQLInto.TrimStart(","c) & " ) VALUES ( " & SQLInsertValue.TrimStart(","c) & " )"
                    .Connection = oConnMySQL
                    .CommandType = CommandType.Text
                    .CommandText = SQLStatement
                End With
                commandMySQL.ExecuteNonQuery()
                commandMySQL.Dispose()
            Catch ex As Exception
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & item.ListID & ". " & SQLStatement & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
            End Try
        Next

    End Sub

    ''' <summary>
    ''' Oracle section
    ''' </summary>
    ''' <param name="_itemSubtotalList"></param>
    ''' <remarks></remarks>
    Private Sub OraclePopulate(ByVal _itemSubtotalList As List(Of ItemSubtotal))

        ' Same two passes over oConnOracle, using :name placeholders. OracleCommand binds by
        ' position unless BindByName is set, and it is not set here, so each Add must follow
        ' placeholder order, with ListID last in the UPDATE.
        Dim SQLInsert As String = ""
        Dim SQLStatement As String = ""
        Dim SQLInto As String = ""
        Dim SQLInsertValue As String = ""

        Dim count As Object = 0

        For Each ItemSubtotal As ItemSubtotal In _itemSubtotalList
            Try
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                gRecordSent += 1
                SQLStatement = ""
                RaiseEvent StatusEvent("Sending to database: ItemSubtotal")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    ' The lookup has a single placeholder, so positional binding matches it
                    ' trivially.
                    SQLInsert = "SELECT COUNT(*) FROM itemsubtotal WHERE ListID = :ListID"
                    commandOracle = New OracleCommand(SQLInsert, oConnOracle)
                    commandOracle.Parameters.Add(New OracleParameter("ListID", ItemSubtotal.ListID & ""))
                    count = commandOracle.ExecuteScalar()
                    commandOracle.Dispose()
                End If

                If count > 0 Then
                    SQLStatement = "UPDATE itemsubtotal Set "

                    commandOracle = New OracleCommand
                    With commandOracle
                        .Parameters.Clear()
                        If ItemSubtotal.TimeCreated <> "" Then .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(ItemSubtotal.TimeCreated))) : SQLStatement = SQLStatement & "TimeCreated=:TimeCreated"
                        If ItemSubtotal.TimeModified <> "" Then .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(ItemSubtotal.TimeModified))) : SQLStatement = SQLStatement & ",TimeModified=:TimeModified"
                        If ItemSubtotal.EditSequence <> "" Then .Parameters.Add(New OracleParameter("EditSequence", ItemSubtotal.EditSequence)) : SQLStatement = SQLStatement & ",EditSequence=:EditSequence"
                        If ItemSubtotal.Name <> "" Then .Parameters.Add(New OracleParameter("Name", ItemSubtotal.Name)) : SQLStatement = SQLStatement & ",Name=:Name"
                        If ItemSubtotal.BarCodeValue <> "" Then .Parameters.Add(New OracleParameter("BarCodeValue", ItemSubtotal.BarCodeValue)) : SQLStatement = SQLStatement & ",BarCodeValue=:BarCodeValue"
                        ' IsActive is passed as the reply text, not converted to Boolean as in the
                        ' other three writers, so the column receives the text itself.
                        If ItemSubtotal.IsActive <> "" Then .Parameters.Add(New OracleParameter("IsActive", ItemSubtotal.IsActive)) : SQLStatement = SQLStatement & ",IsActive=:IsActive"
                        If ItemSubtotal.ItemDesc <> "" Then .Parameters.Add(New OracleParameter("ItemDesc", ItemSubtotal.ItemDesc)) : SQLStatement = SQLStatement & ",ItemDesc=:ItemDesc"
                        If ItemSubtotal.SpecialItemType <> "" Then .Parameters.Add(New OracleParameter("SpecialItemType", ItemSubtotal.SpecialItemType)) : SQLStatement = SQLStatement & ",SpecialItemType=:SpecialItemType"
                        If ItemSubtotal.ExternalGUID <> "" Then .Parameters.Add(New OracleParameter("ExternalGUID", ItemSubtotal.ExternalGUID)) : SQLStatement = SQLStatement & ",ExternalGUID=:ExternalGUID"
                        .Parameters.Add(New OracleParameter("LSData", "")) : SQLStatement = SQLStatement & ",LSData=:LSData"
                        SQLStatement = SQLStatement.Replace("UPDATE itemsubtotal Set ,", "UPDATE itemsubtotal Set ")
                        If ItemSubtotal.UserData <> "" Then .Parameters.Add(New OracleParameter("UserData", ItemSubtotal.UserData)) : SQLStatement = SQLStatement & ",UserData=:UserData"
                        ' ListID is added last because the WHERE placeholder is the last one in
                        ' the statement text.
                        .Parameters.Add(New OracleParameter("ListID", If(ItemSubtotal.ListID, ""))) : SQLStatement = SQLStatement & " WHERE ListID=:ListID"

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = SQLStatement
                    End With

                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsUpdated += 1

                Else
                    SQLInto = ""
                    SQLInsertValue = ""
                    SQLStatement = "INSERT INTO itemsubtotal ( "

                    commandOracle = New OracleCommand
                    With commandOracle
                        .Parameters.Clear()
                        If ItemSubtotal.ListID <> "" Then .Parameters.Add(New OracleParameter("ListID", ItemSubtotal.ListID)) : SQLInto = SQLInto & "ListID" : SQLInsertValue = SQLInsertValue & ":ListID"
                        If ItemSubtotal.TimeCreated <> "" Then .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(ItemSubtotal.TimeCreated))) : SQLInto = SQLInto & ",TimeCreated" : SQLInsertValue = SQLInsertValue & ",:TimeCreated"
                        If ItemSubtotal.TimeModified <> "" Then .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(ItemSubtotal.TimeModified))) : SQLInto = SQLInto & ",TimeModified" : SQLInsertValue = SQLInsertValue & ",:TimeModified"
                        If ItemSubtotal.EditSequence <> "" Then .Parameters.Add(New OracleParameter("EditSequence", ItemSubtotal.EditSequence)) : SQLInto = SQLInto & ",EditSequence" : SQLInsertValue = SQLInsertValue & ",:EditSequence"
                        If ItemSubtotal.Name <> "" Then .Parameters.Add(New OracleParameter("Name", ItemSubtotal.Name)) : SQLInto = SQLInto & ",Name" : SQLInsertValue = SQLInsertValue & ",:Name"
                        If ItemSubtotal.BarCodeValue <> "" Then .Parameters.Add(New OracleParameter("BarCodeValue", ItemSubtotal.BarCodeValue)) : SQLInto = SQLInto & ",BarCodeValue" : SQLInsertValue = SQLInsertValue & ",:BarCodeValue"
                        If ItemSubtotal.IsActive <> "" Then .Parameters.Add(New OracleParameter("IsActive", ItemSubtotal.IsActive)) : SQLInto = SQLInto & ",IsActive" : SQLInsertValue = SQLInsertValue & ",:IsActive"
                        If ItemSubtotal.ItemDesc <> "" Then .Parameters.Add(New OracleParameter("ItemDesc", ItemSubtotal.ItemDesc)) : SQLInto = SQLInto & ",ItemDesc" : SQLInsertValue = SQLInsertValue & ",:ItemDesc"
                        If ItemSubtotal.SpecialItemType <> "" Then .Parameters.Add(New OracleParameter("SpecialItemType", ItemSubtotal.SpecialItemType)) : SQLInto = SQLInto & ",SpecialItemType" : SQLInsertValue = SQLInsertValue & ",:SpecialItemType"
                        If ItemSubtotal.ExternalGUID <> "" Then .Parameters.Add(New OracleParameter("ExternalGUID", ItemSubtotal.ExternalGUID)) : SQLInto = SQLInto & ",ExternalGUID" : SQLInsertValue = SQLInsertValue & ",:ExternalGUID"
                        If ItemSubtotal.UserData <> "" Then .Parameters.Add(New OracleParameter("UserData", ItemSubtotal.UserData)) : SQLInto = SQLInto & ",UserData" : SQLInsertValue = SQLInsertValue & ",:UserData"

                        SQLStatement = SQLStatement & SQLInto.TrimStart(","c) & " ) VALUES ( " & SQLInsertValue.TrimStart(","c) & " )"

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = SQLStatement
                    End With

                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    gRowsAdded += 1
                End If

            Catch ex As Exception
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
                glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & ItemSubtotal.ListID & ". " & SQLStatement & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
            End Try
        Next

        ' Items rows are written in the same positional order as their placeholders: ListID,
        ' FullName, TableName, BarCodeValue, ExternalGUID.
        For Each item In _itemSubtotalList
            Try
                RaiseEvent StatusEvent("Sending to database: Item")
                If gCancel Then
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                DeleteListRecordFromDB("items", item.ListID)


                SQLInto = ""
                SQLInsertValue = ""
                SQLStatement = "INSERT INTO items ( "

                commandOracle = New OracleCommand
                With commandOracle
                    .Parameters.Clear()
                    If item.ListID <> "" Then
                        .Parameters.Add(New OracleParameter("ListID", item.ListID))
                        SQLInto = SQLInto & "ListID"
                        SQLInsertValue = SQLInsertValue & ":ListID"
                    End If

                    If item.Name <> "" Then
                        .Parameters.Add(New OracleParameter("FullName", item.Name))
                        SQLInto = SQLInto & ",FullName"
                        SQLInsertValue = SQLInsertValue & ",:FullName"
                    End If

                    .Parameters.Add(New OracleParameter("TableName", TableNameDB))
                    SQLInto = SQLInto & ",TableName"
                    SQLInsertValue = SQLInsertValue & ",:TableName"

                    If item.BarCodeValue <> "" Then
                        .Parameters.Add(New OracleParameter("BarCodeValue", item.BarCodeValue))
                        SQLInto = SQLInto & ",BarCodeValue"
                        SQLInsertValue = SQLInsertValue & ",:BarCodeValue"
                    End If

                    If item.ExternalGUID <> "" Then
                        .Parameters.Add(New OracleParameter("ExternalGUID", item.ExternalGUID))
                        SQLInto = SQLInto & ",ExternalGUID"
                        SQLInsertValue = SQLInsertValue & ",:ExternalGUID"
                    End If

                    SQLStatement = SQLStatement & SQLInto.TrimStart(","c) & " ) VALUES ( " & SQLInsertValue.TrimStart(","c) & " )"
                    .Connection = oConnOracle
                    .CommandType = CommandType.Text
                    .CommandText = SQLStatement
                End With
                commandOracle.ExecuteNonQuery()
                commandOracle.Dispose()
            Catch ex As Exception
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & item.ListID & ". " & SQLStatement & " " & ex.Message, gMyName)
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "")
            End Try
        Next

    End Sub

    ''' <summary>
    ''' Parses one reply into ItemSubtotal objects appended to the given list. The text is _Response
    ''' when given and gResponse otherwise, and the flags choose which response tag must be present,
    ''' checking AddRs first, then ModRs, then QueryRs. Nothing is added when the tag is missing,
    ''' when gStatusCode is negative, or on any exception, since the catch is empty; callers see a
    ''' failure only through the list's size.
    ''' </summary>
    Private Sub WalkItemSubtotalQueryRs(ByVal _itemSubtotalList As List(Of ItemSubtotal), Optional ByVal _Response As String = "", Optional ByVal _AddRs As Boolean = False, Optional ByVal _ModRs As Boolean = False)

        Try

            If gCancel Then Exit Sub

            Dim xmlItemSubtotalQueryRs As XmlDocument = New XmlDocument
            If _Response <> "" Then
                xmlItemSubtotalQueryRs.LoadXml(_Response)
            Else
                xmlItemSubtotalQueryRs.LoadXml(gResponse)
            End If

            Dim xmlItemSubtotalRets As XmlNodeList

            ' A single-line If with Else If, so exactly one tag name is searched for each call.
            If _AddRs Then xmlItemSubtotalRets = xmlItemSubtotalQueryRs.GetElementsByTagName("ItemSubtotalAddRs") Else If _ModRs Then xmlItemSubtotalRets = xmlItemSubtotalQueryRs.GetElementsByTagName("ItemSubtotalModRs") Else xmlItemSubtotalRets = xmlItemSubtotalQueryRs.GetElementsByTagName("ItemSubtotalQueryRs")

            If xmlItemSubtotalRets.Count > 0 Then
                gResponseNode = xmlItemSubtotalRets.Item(0)
                ' The status comes from the global gStatusCode, not from this reply, so it must
                ' already describe this reply. An empty gStatusCode makes Convert.ToInt32 throw,
                ' and nothing is parsed.
                If Not (Convert.ToInt32(gStatusCode) < 0) Then

                    ' A path that starts with // is evaluated from the document root. Every
                    ' ItemSubtotalRet in the reply is taken, not only those inside gResponseNode.
                    Dim xmlItemSubtotalRetList As XmlNodeList = gResponseNode.SelectNodes("//ItemSubtotalRet")
                    Dim itm As Integer
                    Dim xmlItemSubtotalRet As XmlNode

                    For itm = 0 To xmlItemSubtotalRetList.Count - 1

                        If gCancel Then Exit Sub

                        xmlItemSubtotalRet = xmlItemSubtotalRetList.Item(itm)
                        WalkItemSubtotalRet(xmlItemSubtotalRet, _itemSubtotalList)

                    Next
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Copies each direct child element that is present into a new ItemSubtotal and appends it,
    ''' leaving absent properties at their defaults. A null node or a cancel adds nothing. Any
    ''' exception is swallowed, so a bad node is skipped and the caller goes on with the next one.
    ''' </summary>
    Public Sub WalkItemSubtotalRet(ByVal ItemSubtotalRet As XmlNode, ByRef _itemSubtotalList As List(Of ItemSubtotal))

        Try

            If gCancel Then Exit Sub

            If ItemSubtotalRet Is Nothing Then Exit Sub

            Dim tempItemSubtotal As ItemSubtotal = New ItemSubtotal
            With tempItemSubtotal

                ' The ./ prefix selects direct children only, so elements of the same name nested
                ' deeper in the node are not read.
                If Not ItemSubtotalRet.SelectSingleNode("./ListID") Is Nothing Then .ListID = ItemSubtotalRet.SelectSingleNode("./ListID").InnerText
                If Not ItemSubtotalRet.SelectSingleNode("./TimeCreated") Is Nothing Then .TimeCreated = ItemSubtotalRet.SelectSingleNode("./TimeCreated").InnerText
                If Not ItemSubtotalRet.SelectSingleNode("./TimeModified") Is Nothing Then .TimeModified = ItemSubtotalRet.SelectSingleNode("./TimeModified").InnerText
                If Not ItemSubtotalRet.SelectSingleNode("./EditSequence") Is Nothing Then .EditSequence = ItemSubtotalRet.SelectSingleNode("./EditSequence").InnerText
                If Not ItemSubtotalRet.SelectSingleNode("./Name") Is Nothing Then .Name = ItemSubtotalRet.SelectSingleNode("./Name").InnerText
                If Not ItemSubtotalRet.SelectSingleNode("./BarCodeValue") Is Nothing Then .BarCodeValue = ItemSubtotalRet.SelectSingleNode("./BarCodeValue").InnerText
                If Not ItemSubtotalRet.SelectSingleNode("./IsActive") Is Nothing Then .IsActive = ItemSubtotalRet.SelectSingleNode("./IsActive").InnerText
                If Not ItemSubtotalRet.SelectSingleNode("./ItemDesc") Is Nothing Then .ItemDesc = ItemSubtotalRet.SelectSingleNode("./ItemDesc").InnerText
                If Not ItemSubtotalRet.SelectSingleNode("./SpecialItemType") Is Nothing Then .SpecialItemType = ItemSubtotalRet.SelectSingleNode("./SpecialItemType").InnerText
                If Not ItemSubtotalRet.SelectSingleNode("./ExternalGUID") Is Nothing Then .ExternalGUID = ItemSubtotalRet.SelectSingleNode("./ExternalGUID").InnerText

                ' Every parsed record is marked update. Passed back to UpdateQuickBooks unchanged,
                ' it would be sent as a ModRq.
                .Operation = "update"

            End With

            ' The record is appended only after every field is read, so a failing read leaves no
            ' half-filled entry in the list.
            _itemSubtotalList.Add(tempItemSubtotal)

        Catch ex As Exception

        End Try

    End Sub

#End Region

End Class
