' Pushes vendor adds, modifications and deletions to QuickBooks, and reads vendors back out to
' fill a database table. The code talks through shared globals: each request is built in
' gXmlBuilder, sent, and the reply is left in gResponse, gStatusCode, gStatusSeverity,
' gStatusMessage and gResponseQBError. Every step reads those globals right after the call that
' sets them, so the order of calls matters. Paged reads must start with StartRecordAndDataBlock
' before any ContinueRecordAndDataBlock call, because the iterator ID, remaining count and running
' totals live in globals between calls.
Imports Enumerations

Partial Public Class Vendors


#Region "Update in QuickBooks"

    ''' <summary>
    ''' Sends each vendor in _VendorList, plus _Vendor if given, as its own request and returns the
    ''' vendors QuickBooks sent back, each with the caller's UserData put back on it. A vendor that
    ''' fails is written to errorList and left out of the result, so the result can be shorter than
    ''' the input. It returns an empty list if there is no connection or a cancel is pending.
    ''' </summary>
    Public Function UpdateQuickBooks(_Vendor As Vendor, Optional _VendorList As List(Of Vendor) = Nothing) As List(Of Vendor)
        Try
            If Not gConnected Then
                RaiseEvent ErrorEvent("Vendor table: Error: No QuickBooks connection was found")
                Return New List(Of Vendor)
            End If
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Vendor)
            End If

            ''mark With modified status
            Dim _vendorListWithStatus As New List(Of Vendor)
            ' Goes up by one for every vendor, whatever the outcome, so each request in the run
            ' gets its own ID.
            Dim _requestId As Integer = 1
            Dim _tempVendorList As New List(Of Vendor)
            ' The caller's list is copied, so a vendor passed in _Vendor is not appended to the
            ' caller's list.
            If Not IsNothing(_VendorList) Then
                _tempVendorList = New List(Of Vendor)(_VendorList)
            End If

            If Not IsNothing(_Vendor) Then
                _tempVendorList.Add(_Vendor)
            End If

            For Each _tempVendor In _tempVendorList
                Try
                    ' These replies are cleared for each vendor so an earlier vendor's reply can't
                    ' be read as this vendor's result. If Operation is none of add, update or
                    ' delete, gResponse stays empty and the check below records an error.
                    gError = ""
                    gResponse = ""
                    gResponseQBError = ""
                    gUserData = _tempVendor.UserData

                    Dim _sentVendorList As New List(Of Vendor)
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return New List(Of Vendor)
                    End If

                    ' Operation is matched without regard to case. A delete skips the reply check
                    ' and the parsing, so deleted vendors never show up in the returned list.
                    If LCase(_tempVendor.Operation) = "delete" Then
                        DeleteListRecordFromQB(_tempVendor.ListID, TableNameQB)
                        _requestId += 1
                        Continue For
                    Else
                        If LCase(_tempVendor.Operation) = "add" Then
                            AddSetRecords(_tempVendor, _requestId)
                        End If

                        If LCase(_tempVendor.Operation) = "update" Then
                            UpdateRecords(_tempVendor, _requestId)
                        End If
                    End If

                    ' An empty reply, a QuickBooks error text or any nonzero status counts as
                    ' failure. If AddSetRecords or UpdateRecords fails validation, it logs its own
                    ' entry and gResponse stays empty, so this check adds one more entry for the
                    ' same vendor.
                    If gResponse = "" Or gResponseQBError <> "" Or gStatusCode <> "0" Then
                        NewError(TableNameQB, "UpdateQuickBooks", gResponseQBError, _tempVendor.ListID, errorList)
                        _requestId += 1

                        Continue For
                    End If

                    If Not gStatusSeverity = "Error" And gResponse <> "" Then
                        ' The parsing flags say whether the reply is an add or a modify response.
                        ' If parsing yields no vendor, First throws and the inner Catch records
                        ' the error for this vendor only.
                        WalkVendorQueryRs(_sentVendorList, gResponse, LCase(_tempVendor.Operation) = "add", LCase(_tempVendor.Operation) = "update")

                        ' Custom fields are sent only after the main record exists, because they
                        ' need the ListID that QuickBooks returned. If any field request went out,
                        ' the vendor is queried again by ListID, so the returned copy includes the
                        ' new field values.
                        If UpdateCustomFields(_tempVendor, _sentVendorList.First) Then
                            SendRequestToQB_ListID(TableNameQB, qbTableName.Vendor, _sentVendorList.First.ListID)
                            If gResponse = "" Or gResponseQBError <> "" Or gStatusCode <> "0" Then
                                NewError(TableNameQB, "UpdateQuickBooks", gResponseQBError, _sentVendorList.First.ListID, errorList)
                                _requestId += 1
                                Continue For
                            End If
                            If Not gStatusSeverity = "Error" And gResponse <> "" Then
                                ' The list is cleared before the re-query reply is parsed, so
                                ' First refers to the refreshed vendor and not the earlier add or
                                ' modify reply.
                                _sentVendorList.Clear() : WalkVendorQueryRs(_sentVendorList, gResponse, False, False)
                            End If
                        End If 'end customfields

                        ' The parsed vendor is a new object, so the caller's UserData, saved in
                        ' gUserData at the start of the loop, is copied back onto it.
                        _sentVendorList.First.UserData = gUserData
                        _vendorListWithStatus.Add(_sentVendorList.First)
                    End If

                    _requestId += 1
                Catch ex As Exception
                    NewError(TableNameQB, "UpdateQuickBooks", ex.Message, _tempVendor.ListID, errorList)
                    _requestId += 1
                End Try
            Next

            Return _vendorListWithStatus
        Catch ex As Exception
            NewError(TableNameQB, "UpdateQuickBooks", ex.Message, "", errorList)
            RaiseEvent ErrorEvent("Vendor table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Vendor)
        End Try
    End Function

    ''' <summary>
    ''' Builds and sends a single add request. Results go into the globals, where UpdateQuickBooks
    ''' reads them.
    ''' </summary>
    Private Sub AddSetRecords(_tempVendor As Vendor, _requestId As Integer)
        Try
            Dim _resp As String = ""

            ' A non-empty result is a validation message. In that case nothing is sent and the
            ' message is logged.
            _resp = _tempVendor.CheckBeforeSend_AddRq

            If _resp = "" Then
                ' The header has to come before the vendor body and the footer after it. All three
                ' are appended to gXmlBuilder, which NewSendRequest then sends.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestId)
                Dim _xmlContent As String = _tempVendor.BuildXml_AddRq
                ' A non-empty return from the body builder is an error text. Putting it in
                ' gResponseQBError makes the caller's failure check record it.
                If _xmlContent <> "" Then
                    gResponseQBError = _xmlContent
                    Exit Sub
                End If
                BuildXmlTableFooterAddRq(TableNameQB)

                gResponse = gXmlBuilder.NewSendRequest
                GetAttributesFromAddRs(TableNameQB)

                ' Copies the reply status onto this object so callers can read it without going
                ' through the globals.
                Me.StatusCode = gStatusCode
                Me.StatusSeverity = gStatusSeverity
                Me.StatusMessage = gStatusMessage
            Else
                NewError(TableNameQB, "AddRecords", _resp, _tempVendor.ListID, errorList)
            End If
        Catch ex As Exception
            NewError(TableNameQB, "AddRecords", ex.Message, _tempVendor.ListID, errorList)
        End Try

    End Sub

    ''' <summary>
    ''' Builds and sends a single modify request, in the same way AddSetRecords sends an add.
    ''' </summary>
    Private Sub UpdateRecords(_tempVendor As Vendor, _requestId As Integer)
        Try
            Dim _resp As String = ""
            _resp = _tempVendor.CheckBeforeSend_ModRq

            If _resp = "" Then
Start:          BuildXmlTableHeaderModRq(TableNameQB, _requestId)
                Dim _xmlContent As String = _tempVendor.BuildXml_ModRq
                If _xmlContent <> "" Then
                    gResponseQBError = _xmlContent
                    Exit Sub
                End If
                BuildXmlTableFooterModRq(TableNameQB)

                gResponse = gXmlBuilder.NewSendRequest
                GetAttributesFromModRs(TableNameQB)

                ' When the reply status is 3200, the EditSequence from the returned vendor is
                ' copied onto _tempVendor and the whole request is rebuilt and sent again from
                ' Start. This repeats until the status is no longer 3200.
                If gStatusCode = "3200" Then
                    Dim _r As New List(Of Vendor)
                    WalkVendorQueryRs(_r, gResponse, False, True)
                    _tempVendor.EditSequence = _r.First.EditSequence
                    GoTo Start
                End If

                Me.StatusCode = gStatusCode
                Me.StatusSeverity = gStatusSeverity
                Me.StatusMessage = gStatusMessage
            Else
                NewError(TableNameQB, "UpdateRecords", _resp, _tempVendor.ListID, errorList)
            End If
        Catch ex As Exception
            NewError(TableNameQB, "UpdateRecords", ex.Message, _tempVendor.ListID, errorList)
        End Try
    End Sub

    ''' <summary>
    ''' Sends one DataExt modify request for each entry in gCustomFieldList, which the loop reads
    ''' after CustomFieldsListMaker is given the vendor's fifteen custom fields. Returns True once
    ''' at least one request has been sent, even if QuickBooks reported an error for it. That error
    ''' goes to errorList.
    ''' </summary>
    Private Function UpdateCustomFields(_sendVendor As Vendor, _sentVendor As Vendor) As Boolean
        Try
            Dim _wasUpdated As Boolean = False

            CustomFieldsListMaker(_sendVendor.CustomField1, _sendVendor.CustomField2, _sendVendor.CustomField3, _sendVendor.CustomField4, _sendVendor.CustomField5, _sendVendor.CustomField6, _sendVendor.CustomField7, _sendVendor.CustomField8, _sendVendor.CustomField9, _sendVendor.CustomField10, _sendVendor.CustomField11, _sendVendor.CustomField12, _sendVendor.CustomField13, _sendVendor.CustomField14, _sendVendor.CustomField15)
            ' These request IDs begin at 0 on each call and are separate from the vendor request
            ' IDs in UpdateQuickBooks.
            Dim _requestId As Integer = 0
            For Each customField As String In gCustomFieldList
                Try
                    BuildXmlTableHeaderModRq("DataExt", _requestId)
                    ' The header is built before this check. When BuildDataExtMod returns False,
                    ' the field is skipped: nothing is sent and _requestId stays the same.
                    If Not BuildDataExtMod(customField, TableNameQB, _sentVendor.ListID, "", "", "", "", "") Then Continue For
                    BuildXmlTableFooterModRq("DataExt")

                    gResponse = gXmlBuilder.NewSendRequest
                    GetAttributesFromModRs("DataExt")

                    If gStatusSeverity = "Error" Then
                        NewError(TableNameQB, "UpdateCustomFields", gStatusMessage, _sendVendor.ListID, errorList)
                    End If
                    _wasUpdated = True

                    _requestId += 1
                Catch ex As Exception
                    NewError(TableNameQB, "UpdateCustomFields", ex.Message, _sentVendor.ListID, errorList)
                    _requestId += 1
                End Try
            Next
            Return _wasUpdated
        Catch ex As Exception
            NewError(TableNameQB, "UpdateCustomFields", ex.Message, _sendVendor.ListID, errorList)
            Return False
        End Try
    End Function

#End Region

#Region "Populate Database"

    ''' <summary>
    ''' Begins a paged read of vendors. It sets the page size and returns the first page as a queue,
    ''' in the order the records were parsed. The ByRef counts tell the caller how far the read has
    ''' got. For example, 100 returned with 350 remaining gives a TotalRecordNumber of 450, a
    ''' ReturnedRecordNumber of 100 and a RemainingRecordNumber of 350.
    ''' </summary>
    Public Function StartRecordAndDataBlock(
        MaxReturnedPerRequest As Integer,
        Optional ByRef errorMsg As String = "",
        Optional ByRef TotalRecordNumber As Integer = 0,
        Optional ByRef ReturnedRecordNumber As Integer = 0,
        Optional ByRef RemainingRecordNumber As Integer = 0) As Queue(Of Vendor)

        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Vendor table: Error: No QuickBooks connection was found")
                Return New Queue(Of Vendor)
            End If

            Dim _VendorList As New List(Of Vendor)
            Dim _tempVendorList As New Queue(Of Vendor)
            gTask.AmountRecordsPerQuery = MaxReturnedPerRequest

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New Queue(Of Vendor)
            End If

            ' True with an empty iterator ID starts a new iteration. The call leaves gRetCount,
            ' gIteratorRemainingCount, gIteratorID and gResponse for the lines below.
            ' Integer.Parse throws if either count is not numeric, and the Catch then returns an
            ' empty queue.
            GetRecordAndDataStart(TableNameQB, qbTableName.Vendor, True, "")
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            TotalRecordNumber = gtotalRecord
            RemainingRecordNumber = Integer.Parse(gIteratorRemainingCount)
            ' mRecordCount is reset here to the first page's size. ContinueRecordAndDataBlock adds
            ' to it.
            mRecordCount = Integer.Parse(gRetCount)
            ReturnedRecordNumber = mRecordCount

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New Queue(Of Vendor)
            End If

            WalkVendorQueryRs(_VendorList, gResponse, False, False)

            For Each _tempVendor In _VendorList
                _tempVendorList.Enqueue(_tempVendor)
            Next

            Return _tempVendorList
        Catch ex As Exception
            errorMsg = "Vendor table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Vendor table. ErrorExceptionMessage: " & ex.Message)
            Return New Queue(Of Vendor)
        End Try
    End Function

    ''' <summary>
    ''' Gets the next page, using the iterator state that StartRecordAndDataBlock or an earlier call
    ''' of this method left behind. When nothing remains, it returns an empty queue with errorMsg
    ''' set to "Completed". Callers can therefore loop until they get an empty queue, then check
    ''' errorMsg to see whether the read ended or failed.
    ''' </summary>
    Public Function ContinueRecordAndDataBlock(
        Optional ByRef errorMsg As String = "",
        Optional ByRef TotalRecordNumber As Integer = 0,
        Optional ByRef ReturnedRecordNumber As Integer = 0,
        Optional ByRef RemainingRecordNumber As Integer = 0) As Queue(Of Vendor)

        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Vendor table: Error: No QuickBooks connection was found")
                Return New Queue(Of Vendor)
            End If

            If Integer.Parse(gIteratorRemainingCount) <= 0 Then
                errorMsg = "Completed"
                RaiseEvent StatusEvent("Completed")
                Return New Queue(Of Vendor)
            End If

            Dim _VendorList As New List(Of Vendor)
            Dim _tempVendorList As New Queue(Of Vendor)
            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New Queue(Of Vendor)
            End If

            ' False together with the stored gIteratorID continues the iteration that is already
            ' running. TotalRecordNumber keeps the total worked out at the start.
            GetRecordAndDataStart(TableNameQB, qbTableName.Vendor, False, gIteratorID)
            TotalRecordNumber = gtotalRecord
            RemainingRecordNumber = Integer.Parse(gIteratorRemainingCount)
            ' The returned count adds up across pages. For example, with pages of 100, the second
            ' call reports 200 returned and 250 remaining, out of 450.
            mRecordCount += Integer.Parse(gRetCount)
            ReturnedRecordNumber = mRecordCount

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New Queue(Of Vendor)
            End If

            WalkVendorQueryRs(_VendorList, gResponse, False, False)

            For Each _tempVendor In _VendorList
                _tempVendorList.Enqueue(_tempVendor)
            Next

            Return _tempVendorList
        Catch ex As Exception
            errorMsg = "Vendor table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Vendor table. ErrorExceptionMessage: " & ex.Message)
            Return New Queue(Of Vendor)
        End Try
    End Function



    ''' <summary>
    ''' Reads only the Name element of each vendor into the shared vendorList and returns that list.
    ''' On an empty table, an error or a cancel, it returns the list empty and writes a log entry in
    ''' place of raising an error.
    ''' </summary>
    Public Function GetVendorsNameFromQB() As List(Of Vendor)
        Dim aFieldList As New List(Of String)
        Try
            vendorList = New List(Of Vendor)
            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return vendorList
            End If

            GetRecordCountFullPopulateTables(TableNameQB, qbTableName.Vendor)
            ' A count of zero sends no query and falls through to the status message checks below.
            If gRetCount = "0" Then

            Else
                RaiseEvent StatusEvent("Querying QuickBooks: Retrieving Vendors name...")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return vendorList
                End If

                aFieldList.Add("Name")
                ' The IncludeRetElement tag limits the reply to the listed fields, so the vendors
                ' that are returned have only Name filled in.
                SendRequestToQB_WithTag(TableNameQB, "IncludeRetElement", aFieldList)
                RaiseEvent StatusEvent("QuickBooks Queried: Vendors name retrieved")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return vendorList
                End If

                If gResponse = "" Then
                    glog.LogEntry(gError, "Vendor: " & gStatusMessage, gMyName, False)
                    Return vendorList
                End If

                GetAttributes(TableNameQB)

                If gStatusCode = "0" Then
                    WalkVendorQueryRs(vendorList, "", False, False)
                    Return vendorList
                End If
            End If

            ' This exact status text is logged as a warning, not as an error, and the result is an
            ' empty list.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "Vendor is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return vendorList
            End If

            glog.LogEntry(gError, "Error GetVendorsNameFromQB  Vendor   Table. " & gStatusMessage, gMyName, False)

            Return vendorList
        Catch ex As Exception
            glog.LogEntry(gError, "Error GetVendorsNameFromQB Vendor  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "GetVendorsNameFromQB", ex.Message, "")
            Return vendorList
        End Try
    End Function


    ''' <summary>
    ''' Fills the vendor database table from QuickBooks and returns True only when every record has
    ''' been sent. When the count is larger than the page size, the work is handed to the block
    ''' methods. For example, 1200 vendors with AmountRecordsPerQuery set to 500 goes to
    ''' PopulateBlock or PopulateBlockMultiThreat. Smaller tables are read with one request.
    ''' </summary>
    Public Function Populate() As Boolean
        Try
            glog.LogEntry(gInfo, "Populating Vendor Table.", gMyName, False)
            RaiseEvent StatusEvent("Populating Vendor Table.")

            gRecordSent = 0
            vendorList = New List(Of Vendor)

            RaiseEvent StatusEvent("Querying Record count from QuickBooks.")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return False
            End If

            GetRecordCount(TableNameQB, qbTableName.Vendor)

            If gRetCount = "0" Then

            Else
                ' If gRetCount does not parse, or the count is no larger than the page size, the
                ' code goes on with the single request below.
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

                SendRequestToQB(TableNameQB, qbTableName.Vendor)
                RaiseEvent StatusEvent("QuickBooks Queried")

                If gCancel Then
                    RaiseEvent CancelEvent()
                    Return False
                End If

                If gResponse = "" Then
                    glog.LogEntry(gError, "Vendor: " & gStatusMessage, gMyName, False)
                    Return False
                End If

                GetAttributes(TableNameQB)

                If gStatusCode = "0" Then
                    TracePopulateSave(TableNameQB, "")
                    WalkVendorQueryRs(vendorList, "", False, False)
                    RaiseEvent StatusEvent("Sending records to database")

                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return False
                    End If

                    If Not OpenDatabaseConnection() Then
                        glog.LogEntry(gError, "Error Populating Vendor Table. NO database connection.", gMyName, False)
                        RaiseEvent CancelEvent()
                        Return False
                    End If
                    AppendStartQuery(TableNameDB)
                    ' With the "del" mode, old rows are removed before the insert: the table is
                    ' created again if tables are built from scratch, and otherwise its records
                    ' are deleted. Any other mode adds to the existing rows.
                    If gAppendData = "del" And gCreateTablesFromScratch Then
                        gDatabaseDLL.CreateTable(gDatabaseSchema.DbType, True, True, TableNameDB, gConnectionString)
                    ElseIf gAppendData = "del" And Not gCreateTablesFromScratch Then
                        DeleteRecordFromDB(TableNameDB, True)
                    End If


                    ' The total is reset to the number of records actually parsed, so progress is
                    ' measured against what will really be sent.
                    gtotalRecord = vendorList.Count()
                    gRecordSent = 0

                    SendResponseToDatabase(vendorList)
                    ' A cancel during the send returns False without calling AppendEndQuery, so
                    ' the append sequence started above is not closed.
                    If gCancel Then
                        Return False
                    End If
                    AppendEndQuery(TableNameDB)

                    Return True
                End If

            End If
            ' Both a zero record count and a nonzero status end up here. The no-match message is
            ' logged as a warning, and any other message as an error. Either way the result is
            ' False.
            If gStatusMessage = "A query request did not find a matching object in QuickBooks" Then
                glog.LogEntry(gWarning, "Vendor is empty or not supported for your version of QuickBooks. " & gStatusMessage, gMyName, False)
                Return False
            End If

            glog.LogEntry(gError, "Error Populating  Vendor   Table. " & gStatusMessage, gMyName, False)
            Return False
        Catch ex As Exception
            glog.LogEntry(gError, "Error Populating Vendor  Table. " & ex.Message, gMyName, False)
            NewError(TableNameQB, "Populate", ex.Message, "")
            Return False
        End Try
    End Function

#End Region

End Class
