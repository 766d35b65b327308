' Runs sales tax item work against QuickBooks through qbXML requests: a class-filtered query,
' deletes, a batch of adds, updates and deletes, and a paged read of all records. Every method
' works through shared g-prefixed state. gConnected and gCancel gate the work, gXmlBuilder
' assembles each request, and the sending helpers leave the reply in gResponse and its outcome in
' gStatusCode, gStatusSeverity, gStatusMessage, gError and gResponseQBError, which callers read
' straight after each call. Replies become ItemSalesTax objects through WalkItemSalesTaxQueryRs.
' StartRecordAndDataBlock must run before ContinueRecordAndDataBlock, which reuses the iterator
' ID, running count and total left behind by the start call.
Imports Enumerations

Partial Public Class ItemSalesTaxes
    'Event-s return status and other notifications: 
    '16.11 onwards

    '<summary>
    '   Get Table by Class Full Name With Children.
    '   The result is a List Of &lt;ItemSalesTax objects.
    '
    '</summary>
    Public Function GetItemSalesTaxByClassFullNameWithChildren(FullNameWithChildren As String,
                                            Optional MaxReturned As Integer = 0,
                                            Optional ByRef errorMsg As String = "") As List(Of ItemSalesTax)
        ' Each exit path below returns explicitly, and every failure returns an empty list, so
        ' callers never get Nothing; an empty result alone does not tell a failure from no
        ' matches, but errorMsg does.
        GetItemSalesTaxByClassFullNameWithChildren = Nothing
        Try


            ' Checked before anything is built or sent; a missing connection fills errorMsg and
            ' raises ErrorEvent, and nothing else changes.
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ItemSalesTax table: Error: No QuickBooks connection was found")
                Return New List(Of ItemSalesTax)
            End If
            'v1.6 change
            itemSalesTaxList = New List(Of ItemSalesTax)
            Dim _listClassFilter As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")
            ' gCancel is tested before and after the round trip, so a cancel raised while the
            ' request is in flight discards the reply.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemSalesTax)
            End If

            ' A new builder per query keeps elements from an earlier request out of this one.
            gXmlBuilder = New XMLBLDR

            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("ItemSalesTaxQueryRq", "", "", "")
                ' The element is only written for a positive value, so the default of 0 leaves the
                ' count unlimited; for example MaxReturned = 25 adds MaxReturned 25 to the
                ' request.
                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", CStr(MaxReturned))
                End If

                ' FullNameWithChildren matches items in the named class and in every class below
                ' it in the class hierarchy.
                .OpenAggregateOnly("ClassFilter", "", "", "")
                .CreateElement("FullNameWithChildren", FullNameWithChildren)
                .EndAggregate("ClassFilter")
                ' OwnerID 0 asks QuickBooks to include the public custom field values with each
                ' item.
                .CreateElement("OwnerID", "0")

                .EndAggregate("ItemSalesTaxQueryRq")
                gResponse = .NewSendRequest()
            End With
            ' The builder is replaced again after sending, so the next request made through
            ' gXmlBuilder starts empty.
            gXmlBuilder = New XMLBLDR
            RaiseEvent StatusEvent("QuickBooks Queried")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemSalesTax)
            End If

            ' An empty reply means the request never completed, so there are no status attributes
            ' to read; gError and gStatusMessage carry the reason.
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ItemSalesTax table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ItemSalesTax)
            End If
            ' The status test below depends on this call having set gStatusCode and its companions
            ' from this reply.
            GetAttributes(TableNameQB)

            ' Status "0" means success; only then are the status values copied to the instance and
            ' the reply parsed into itemSalesTaxList, which was reset above, so the returned list
            ' also stays on the instance.
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                WalkItemSalesTaxQueryRs(itemSalesTaxList, "", False, False)
                Return itemSalesTaxList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ItemSalesTax table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ItemSalesTax)
            End If


        Catch ex As Exception
            errorMsg = "ItemSalesTax table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("ItemSalesTax table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ItemSalesTax)
        End Try


    End Function
    '<summary>
    '   Delete ItemSalesTax from QuickBooks
    '
    '</summary>
    Public Function DeleteItemSalesTaxFromQuickBooksByListID(ListID As String,
                                                  Optional ByRef errorMsg As String = "") As Boolean
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ItemSalesTax table: Error: No QuickBooks connection was found")
                Return False
            End If
            ' gError is cleared first so the test after the call sees only errors raised by this
            ' delete.
            gError = ""
            'Add request to Request Set: 
            DeleteListRecordFromQB(ListID, TableNameQB)
            ' gError covers failures to send the request, gResponseQBError covers an error
            ' QuickBooks reported, and a non-zero gStatusCode covers any other refusal; all three
            ' return False.
            If gError <> "" Then
                RaiseEvent ErrorEvent("ItemSalesTax table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return False
            End If
            If gResponseQBError <> "" Then
                RaiseEvent ErrorEvent("ItemSalesTax table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return False
            End If
            'response is OK: 
            If gStatusCode = "0" Then
                RaiseEvent StatusEvent("Record deleted.ListID: " & ListID)
                Return True
            Else
                RaiseEvent ErrorEvent("ItemSalesTax table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return False
            End If
        Catch ex As Exception
            ' errorMsg is only filled when there is no connection; other failures surface through
            ' ErrorEvent, and an exception here returns False with neither.
            Return False
        End Try

    End Function
    '<summary>
    '   Adds a record to the end of the List Of &lt.ItemSalesTax ...=" " objects
    '   The result is True Or False.
    '
    '</summary>
    Public Function AddToItemSalesTaxList(_ListID As String, _Name As String, Optional _TimeCreated As String = "", Optional _TimeModified As String = "", Optional _EditSequence As String = "", Optional _BarCodeValue As String = "", Optional _IsActive As String = "", Optional _ClassRef_ListID As String = "", Optional _ClassRef_FullName As String = "", Optional _ItemDesc As String = "", Optional _IsUsedOnPurchaseTransaction As String = "", Optional _TaxRate As String = "", Optional _TaxVendorRef_ListID As String = "", Optional _TaxVendorRef_FullName As String = "", Optional _SalesTaxReturnLineRef_ListID As String = "", Optional _SalesTaxReturnLineRef_FullName As String = "", Optional _ExternalGUID As String = "", Optional _UserData As String = "", Optional _Operation As String = "", Optional ByRef errorMsg As String = "") As ItemSalesTax
        ' Every value is stored as given with no checks; validation happens later in
        ' CheckBeforeSend_AddRq or CheckBeforeSend_ModRq, once UpdateQuickBooks sends the record.
        Try
            Dim _tempItemSalesTax As New ItemSalesTax
            With _tempItemSalesTax
                .ListID = _ListID
                .Name = _Name
                .TimeCreated = _TimeCreated
                .TimeModified = _TimeModified
                .EditSequence = _EditSequence
                .BarCodeValue = _BarCodeValue
                .IsActive = _IsActive
                .ClassRef_ListID = _ClassRef_ListID
                .ClassRef_FullName = _ClassRef_FullName
                .ItemDesc = _ItemDesc
                .IsUsedOnPurchaseTransaction = _IsUsedOnPurchaseTransaction
                .TaxRate = _TaxRate
                .TaxVendorRef_ListID = _TaxVendorRef_ListID
                .TaxVendorRef_FullName = _TaxVendorRef_FullName
                .SalesTaxReturnLineRef_ListID = _SalesTaxReturnLineRef_ListID
                .SalesTaxReturnLineRef_FullName = _SalesTaxReturnLineRef_FullName
                .ExternalGUID = _ExternalGUID
                .UserData = _UserData
                .Operation = _Operation
            End With
            ' The new record is appended to itemSalesTaxList, the same list the query method
            ' fills, so a batch can be built here and then passed to UpdateQuickBooks as its list
            ' argument.
            itemSalesTaxList.Add(_tempItemSalesTax)
            Return _tempItemSalesTax
        Catch ex As Exception
            errorMsg = ex.Message
            RaiseEvent ErrorEvent("ItemSalesTax table. ErrorExceptionMessage: " & ex.Message)
            ' On an exception the blank object returned here is not added to itemSalesTaxList.
            Return New ItemSalesTax
        End Try

    End Function

    '<summary>
    '   Update one or more ItemSalesTax in QuickBooks
    '
    '</summary>
    Public Function UpdateQuickBooks(_ItemSalesTax As ItemSalesTax, Optional _ItemSalesTaxList As List(Of ItemSalesTax) = Nothing) As List(Of ItemSalesTax)
        Dim _listItemSalesTax As List(Of ItemSalesTax)
        Try
            If gConnected = False Then
                RaiseEvent ErrorEvent("ItemSalesTax table: Error: No QuickBooks connection was found")
                Return New List(Of ItemSalesTax)
            End If
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemSalesTax)
            End If
            ' The result holds only records QuickBooks sent back for adds and updates; deletes and
            ' failed records add nothing.
            _listItemSalesTax = New List(Of ItemSalesTax)
            Dim _requestID As Integer = 1
            Dim _listSend As List(Of ItemSalesTax) = New List(Of ItemSalesTax)

            'see if single record or list of records: 
            If Not IsNothing(_ItemSalesTaxList) Then
                _listSend = New List(Of ItemSalesTax)(_ItemSalesTaxList)
            End If
            If Not IsNothing(_ItemSalesTax) Then
                _listSend.Add(_ItemSalesTax)
            End If

            'Process each record: 
            For Each _tempItemSalesTax As ItemSalesTax In _listSend
                Try
                    ' Reply globals are cleared per record so a reply from the previous record is
                    ' not read as this one's.
                    gError = ""
                    gResponse = ""
                    gResponseQBError = ""
                    'used to map user's transaction to QuickBooks response
                    gUserData = _tempItemSalesTax.UserData
                    ' Cancelling mid-batch returns an empty list even though earlier records have
                    ' already been sent to QuickBooks.
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Return New List(Of ItemSalesTax)
                    End If
                    ' LCase makes Operation case-insensitive. A delete adds nothing to the result
                    ' list and its outcome is not checked here.
                    If LCase(_tempItemSalesTax.Operation) = "delete" Then
                        DeleteListRecordFromQB(_tempItemSalesTax.ListID, TableNameQB)
                        _requestID += 1
                        Continue For
                    End If
                    ' An Operation other than add, update or delete sends nothing, so gResponse
                    ' stays empty and the check below records an error for the record.
                    If LCase(_tempItemSalesTax.Operation) = "add" Then
                        AddSetRecords(_tempItemSalesTax, _requestID)
                    End If
                    If LCase(_tempItemSalesTax.Operation) = "update" Then
                        UpdateRecords(_tempItemSalesTax, _requestID)
                    End If
                    ' Failures go to errorList with the record's ListID and the loop moves on, so
                    ' one bad record does not stop the batch.
                    If gResponse = "" Or gResponseQBError <> "" Or gStatusCode <> "0" Then
                        NewError(TableNameQB, "UpdateQuickBooks", gResponseQBError, _tempItemSalesTax.ListID, errorList)
                        _requestID += 1
                        Continue For
                    End If
                    'Important: make sure the main object always has only one record:
                    If gStatusSeverity <> "Error" And gResponse <> "" Then
                        ' The two flags tell the parser whether the reply answers an add or a mod
                        ' request.
                        WalkItemSalesTaxQueryRs(_listItemSalesTax, gResponse, LCase(_tempItemSalesTax.Operation) = "add", LCase(_tempItemSalesTax.Operation) = "update") 'QB response, Add record to List
                        ' The parser is expected to have just appended this record's reply, so the
                        ' last element receives the saved UserData.
                        _listItemSalesTax(_listItemSalesTax.Count - 1).UserData = gUserData
                    End If

                    ' _requestID rises once per record on every path, keeping each record's
                    ' request ID distinct within the batch.
                    _requestID += 1
                Catch ex As Exception
                    NewError(TableNameQB, "UpdateQuickBooks", ex.Message, _tempItemSalesTax.ListID, errorList)
                    _requestID += 1
                End Try

            Next
            Return _listItemSalesTax

        Catch ex As Exception
            NewError(TableNameQB, "UpdateQuickBooks", ex.Message, "", errorList)
            RaiseEvent ErrorEvent("ItemSalesTax table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ItemSalesTax)
        End Try

    End Function
    '<summary>
    '   Creates xml for add records
    '
    '</summary>
    Private Sub AddSetRecords(_tempItemSalesTax As ItemSalesTax, _requestID As Integer)
        Try
            Dim errorMsg As String = ""
            ' An empty string from the check means the record may be sent.
            errorMsg = _tempItemSalesTax.CheckBeforeSend_AddRq()
            If errorMsg = "" Then
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                Dim _qbError As String = _tempItemSalesTax.BuildXml_AddRq
                ' A failure while writing the record's XML is put in gResponseQBError with
                ' gResponse still empty, so UpdateQuickBooks logs it and skips parsing.
                If _qbError <> "" Then
                    gResponseQBError = _qbError
                    Exit Sub
                End If
                BuildXmlTableFooterAddRq(TableNameQB)
                gResponse = gXmlBuilder.NewSendRequest()
                ' The add reply's status attributes are read into the globals before they are
                ' copied to the instance.
                GetAttributesFromAddRs(TableNameQB)
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
            Else
                ' A validation failure is logged here with the record's ListID and nothing is
                ' sent.
                NewError(TableNameQB, "AddRecords", errorMsg, _tempItemSalesTax.ListID, errorList)
                Exit Sub
            End If
        Catch ex As Exception
            NewError(TableNameQB, "AddRecords", ex.Message, _tempItemSalesTax.ListID, errorList)
        End Try

    End Sub
    '<summary>
    '   Creates xml for mod records
    '
    '</summary>
    Private Sub UpdateRecords(_tempItemSalesTax As ItemSalesTax, _requestID As Integer)
        Try
            Dim errorMsg As String = ""
            Dim NewEditSequence As String = ""
            ' The mod request needs the record's current EditSequence, which the retry loop below
            ' can refresh.
            errorMsg = _tempItemSalesTax.CheckBeforeSend_ModRq()
            If errorMsg = "" Then
                Dim DoLoop As Boolean = True
                ' The request is rebuilt from scratch on each pass, so the refreshed EditSequence
                ' goes into the next attempt.
                Do While DoLoop
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)

                    Dim _qbError As String = _tempItemSalesTax.BuildXml_ModRq
                    If _qbError <> "" Then
                        gResponseQBError = _qbError
                        Exit Sub
                    End If
                    BuildXmlTableFooterModRq(TableNameQB)
                    gResponse = gXmlBuilder.NewSendRequest()
                    GetAttributesFromModRs(TableNameQB)
                    'The code below refreshes this record just updated or created and gets the latest edit sequence
                    'The purpose is to handle consecutive updates or changes
                    If gStatusCode = "3200" Then
                        Dim tempItemSalesTax As New List(Of ItemSalesTax)
                        WalkItemSalesTaxQueryRs(tempItemSalesTax, gResponse, False, True) 'QB response, Add record to List
                        ' First throws if the reply yields no records; the Catch below then logs
                        ' the error for this record.
                        _tempItemSalesTax.EditSequence = tempItemSalesTax.First.EditSequence
                    Else
                        'Re-map StatusCode, StatusMessage, etc. to _tempItemSalesTax object. 
                        StatusCode = gStatusCode
                        StatusSeverity = gStatusSeverity
                        StatusMessage = gStatusMessage
                        Exit Do
                    End If
                Loop
            Else
                NewError(TableNameQB, "UpdateRecords", errorMsg, _tempItemSalesTax.ListID, errorList)
                Exit Sub
            End If
        Catch ex As Exception
            NewError(TableNameQB, "UpdateRecords", ex.Message, _tempItemSalesTax.ListID, errorList)
        End Try
    End Sub
    '16.11 onwards

    '<summary>
    'Start to get a list of records from QuickBooks
    '   In this version, the return is a Queue of ItemSalesTax objects
    '
    '</summary>
    Public Function StartRecordAndDataBlock(MaxReturnedPerRequest As Integer,
                                            Optional ByRef errorMsg As String = "",
                                            Optional ByRef TotalRecordNumber As Integer = 0,
                                            Optional ByRef ReturnedRecordNumber As Integer = 0,
                                            Optional ByRef RemainingRecordNumber As Integer = 0) As Queue(Of ItemSalesTax)
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ItemSalesTax table: Error: No QuickBooks connection was found")
                Return New Queue(Of ItemSalesTax)
            End If

            Dim _listItemSalesTax = New List(Of ItemSalesTax)
            Dim _queueItemSalesTax = New Queue(Of ItemSalesTax)
            ' The page size is kept in gTask.AmountRecordsPerQuery for the paging request to use.
            gTask.AmountRecordsPerQuery = MaxReturnedPerRequest

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New Queue(Of ItemSalesTax)
            End If

            ' True starts a new iterator, so no iterator ID is passed; the call leaves gRetCount,
            ' gIteratorRemainingCount, gIteratorID and gResponse set for the steps below.
            GetRecordAndDataStart(TableNameQB, qbTableName.ItemSalesTax, True, "")
            ' The total is this page plus what remains; for example 100 returned and 450 remaining
            ' gives 550. A count that is not a number makes Integer.Parse throw, and the Catch
            ' returns an empty queue.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            TotalRecordNumber = gtotalRecord 'total record set by QuickBooks (it can change dynamically)
            RemainingRecordNumber = Integer.Parse(gIteratorRemainingCount)  'all remaining records
            ' mRecordCount starts the running count that ContinueRecordAndDataBlock adds each
            ' later page to.
            mRecordCount = Integer.Parse(gRetCount)
            ReturnedRecordNumber = mRecordCount 'returned this time
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New Queue(Of ItemSalesTax)
            End If
            'Convert the response into a list:
            WalkItemSalesTaxQueryRs(_listItemSalesTax, gResponse, False, False)
            'Convert the list into a queue:
            For Each _itemSalesTax As ItemSalesTax In _listItemSalesTax
                _queueItemSalesTax.Enqueue(_itemSalesTax)
            Next

            'Return the queue to the customer: 
            Return _queueItemSalesTax

        Catch ex As Exception
            errorMsg = "ItemSalesTax table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("ItemSalesTax table. ErrorExceptionMessage: " & ex.Message)
            Return New Queue(Of ItemSalesTax)
        End Try

    End Function

    '<summary>
    '    Continue getting a list of records
    '   In this version, the return is a Queue of ItemSalesTax objects
    '
    '</summary>
    Public Function ContinueRecordAndDataBlock(Optional ByRef errorMsg As String = "",
                                          Optional ByRef TotalRecordNumber As Integer = 0,
                                          Optional ByRef ReturnedRecordNumber As Integer = 0,
                                                   Optional ByRef RemainingRecordNumber As Integer = 0) As Queue(Of ItemSalesTax)
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ItemSalesTax table: Error: No QuickBooks connection was found")
                Return New Queue(Of ItemSalesTax)
            End If
            ' When nothing remains, an empty queue comes back with errorMsg set to "Completed",
            ' which marks the end of a paging loop and keeps any further request from being sent.
            If Integer.Parse(gIteratorRemainingCount) <= 0 Then
                errorMsg = "Completed"
                RaiseEvent StatusEvent("Completed")
                Return New Queue(Of ItemSalesTax)
            End If


            Dim _listItemSalesTax = New List(Of ItemSalesTax)
            Dim _queueItemSalesTax = New Queue(Of ItemSalesTax)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New Queue(Of ItemSalesTax)
            End If

            ' False continues the iterator opened by StartRecordAndDataBlock, using the ID it
            ' stored in gIteratorID.
            GetRecordAndDataStart(TableNameQB, qbTableName.ItemSalesTax, False, gIteratorID)

            ' The total is not recomputed here; it is the value StartRecordAndDataBlock worked
            ' out.
            TotalRecordNumber = gtotalRecord 'total record set by QuickBooks (it can change dynamically)
            RemainingRecordNumber = Integer.Parse(gIteratorRemainingCount) 'all remaining records
            ' ReturnedRecordNumber is cumulative across pages; with pages of 100, it reads 100
            ' after the start call and 200 after the first continue.
            mRecordCount += Integer.Parse(gRetCount)
            ReturnedRecordNumber = mRecordCount 'returned this time
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New Queue(Of ItemSalesTax)
            End If
            'Convert the response into a list:
            WalkItemSalesTaxQueryRs(_listItemSalesTax, gResponse, False, False)
            'Convert the list into a queue:
            For Each _itemSalesTax As ItemSalesTax In _listItemSalesTax
                _queueItemSalesTax.Enqueue(_itemSalesTax)
            Next

            'Return the queue to the customer: 
            Return _queueItemSalesTax

        Catch ex As Exception
            errorMsg = "ItemSalesTax table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("ItemSalesTax table. ErrorExceptionMessage: " & ex.Message)
            Return New Queue(Of ItemSalesTax)
        End Try

    End Function


End Class
