' Adds, updates, deletes and queries QuickBooks item-payment records for the ItemPayments class
' through qbXML requests built with the shared XML builder. Callers can stage records with
' AddToItemPaymentList, which appends them to the shared itemPaymentList. They send records
' through UpdateQuickBooks, which routes each record by its Operation value to a delete,
' AddSetRecords or UpdateRecords, then to UpdateCustomFields and a re-read. Every step passes
' results through shared globals such as gResponse, gStatusCode, gStatusSeverity,
' gResponseQBError, gError and gXmlBuilder, so each reply must be parsed before the next request
' is sent. Failures are reported through ErrorEvent, errorMsg or errorList rather than thrown, and
' the query methods return an empty collection when they fail.
Imports Enumerations

Partial Public Class ItemPayments

#Region "Public functions"
    ''' <summary>
    ''' Queries QuickBooks for item payments whose class is the given class or any class beneath it,
    ''' and returns the parsed records. The result is the shared itemPaymentList, which is replaced
    ''' at the start of every call, so records staged earlier with AddToItemPaymentList are
    ''' discarded. On any failure errorMsg is set, ErrorEvent is raised and a new empty list is
    ''' returned, so only errorMsg tells a failed query apart from one with no matches.
    ''' </summary>
    Public Function GetItemPaymentByClassFullNameWithChildren(ByVal FullNameWithChildren As String,
                                                                Optional ByVal MaxReturned As Integer = 0,
                                                                Optional ByRef errorMsg As String = "") As List(Of ItemPayment)
        Try
            'exit if not connected
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ItemPayment table: Error: No QuickBooks connection was found")
                Return (New List(Of ItemPayment)())
            End If

            'clear resources
            itemPaymentList = New List(Of ItemPayment)()

            RaiseEvent StatusEvent("Querying QuickBooks")

            'cancel the method
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return (New List(Of ItemPayment)())
            End If

            ' A fresh builder is created so no elements left from an earlier request leak into
            ' this one. Elements are written in the order shown, so MaxReturned comes before the
            ' class filter and OwnerID comes last.
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("ItemPaymentQueryRq", "", "", "")
                ' Only positive values add a limit; with the default of 0 no MaxReturned element
                ' is sent and every match comes back.
                If (MaxReturned > 0) Then
                    .CreateElement("MaxReturned", MaxReturned)
                End If
                .OpenAggregateOnly("ClassFilter", "", "", "")
                .CreateElement("FullNameWithChildren", FullNameWithChildren)
                .EndAggregate("ClassFilter")

                ' OwnerID 0 asks QuickBooks to return public custom-field (DataExt) values with
                ' each record.
                .CreateElement("OwnerID", "0")
                .EndAggregate("ItemPaymentQueryRq")
                ' NewSendRequest returns the raw reply text. An empty string is treated below as a
                ' failure whose details are in gError and gStatusMessage.
                gResponse = .NewSendRequest()
            End With

            ' The builder is replaced again after sending so the next request starts from an empty
            ' document.
            gXmlBuilder = New XMLBLDR
            RaiseEvent StatusEvent("QuickBooks Queried")

            'cancel the method
            If gCancel = True Then
                ' Cancelling while the request was in flight discards its reply unparsed.
                RaiseEvent CancelEvent()
                Return (New List(Of ItemPayment)())
            End If

            If gResponse = "" Then
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("ItemPayment table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return (New List(Of ItemPayment)())
            Else
                ' GetAttributes must run before gStatusCode is read, so that the check below sees
                ' the status of this reply rather than one left by an earlier request.
                GetAttributes(TableNameQB)
                If (gStatusCode = "0") Then
                    StatusCode = gStatusCode
                    StatusSeverity = gStatusSeverity
                    StatusMessage = gStatusMessage
                    ' Records are parsed into the shared itemPaymentList, and that same reference
                    ' is returned. Later changes to the field's contents therefore show through
                    ' the caller's list.
                    WalkItemPaymentQueryRs(itemPaymentList, "", False, False)
                    Return itemPaymentList
                Else
                    errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                    RaiseEvent ErrorEvent("ItemPayment table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                    Return (New List(Of ItemPayment)())
                End If
            End If
        Catch ex As Exception
            errorMsg = "ItemPayment table. ErrorExceptionMessage: " + ex.Message
            RaiseEvent ErrorEvent("ItemPayment table. ErrorExceptionMessage: " + ex.Message)
            Return (New List(Of ItemPayment)())
        End Try
    End Function

    ''' <summary>
    ''' Deletes one item-payment record by ListID and reports success as a Boolean. The outcome is
    ''' judged in a fixed order: first a transport error in gError, then a QuickBooks error in
    ''' gResponseQBError, then a status code other than "0". True is returned and a StatusEvent
    ''' raised only when all three checks pass.
    ''' </summary>
    Public Function DeleteItemPaymentFromQuickBooksByListID(ByVal ListID As String,
                                                          Optional ByRef errorMsg As String = "") As Boolean
        Try
            'exit if not connected
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ItemPayment table: Error: No QuickBooks connection was found")
                Return False
            End If
            ' gError is cleared first so an error left by an earlier call is not mistaken for a
            ' failure of this delete.
            gError = ""

            DeleteListRecordFromQB(ListID, TableNameQB)
            If gError <> "" Then
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("ItemPayment table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return False
            ElseIf gResponseQBError <> "" Then
                errorMsg = "Error: " + gResponseQBError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("ItemPayment table: Error: " + gResponseQBError + ". StatusMessage: " + gStatusMessage)
                Return False
            ElseIf (gStatusCode = "0") Then
                RaiseEvent StatusEvent("Record deleted.ListID: " + ListID)
                Return True
            Else
                ' This branch is reached when the status code is not "0" but neither error string
                ' is set, so gError is empty here and gStatusMessage carries the detail.
                errorMsg = "Error: " + gError + ". StatusMessage: " + gStatusMessage
                RaiseEvent ErrorEvent("ItemPayment table: Error: " + gError + ". StatusMessage: " + gStatusMessage)
                Return False
            End If
        Catch ex As Exception
            errorMsg = "ItemPayment table. ErrorExceptionMessage: " + ex.Message
            RaiseEvent ErrorEvent("ItemPayment table. ErrorExceptionMessage: " + ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds an ItemPayment from the given values, appends it to the shared itemPaymentList and
    ''' returns that same instance, so edits to the returned object also change the staged entry.
    ''' Only ListID and Name are required; every other field defaults to an empty string.
    ''' UpdateQuickBooks acts only on an Operation of "add", "update" or "delete", in any letter
    ''' case. If construction throws, a new blank ItemPayment that is not in the list is returned,
    ''' and errorMsg holds only the exception message.
    ''' </summary>
    Public Function AddToItemPaymentList(ByVal _ListID As String,
                                        ByVal _Name As String,
                                        Optional ByVal _TimeCreated As String = "",
                                        Optional ByVal _TimeModified As String = "",
                                        Optional ByVal _EditSequence As String = "",
                                        Optional ByVal _BarCodeValue As String = "",
                                        Optional ByVal _IsActive As String = "",
                                        Optional ByVal _ClassRef_ListID As String = "",
                                        Optional ByVal _ClassRef_FullName As String = "",
                                        Optional ByVal _ItemDesc As String = "",
                                        Optional ByVal _DepositToAccountRef_ListID As String = "",
                                        Optional ByVal _DepositToAccountRef_FullName As String = "",
                                        Optional ByVal _PaymentMethodRef_ListID As String = "",
                                        Optional ByVal _PaymentMethodRef_FullName As String = "",
                                        Optional ByVal _CustomField1 As String = "",
                                        Optional ByVal _CustomField2 As String = "",
                                        Optional ByVal _CustomField3 As String = "",
                                        Optional ByVal _CustomField4 As String = "",
                                        Optional ByVal _CustomField5 As String = "",
                                        Optional ByVal _CustomField6 As String = "",
                                        Optional ByVal _CustomField7 As String = "",
                                        Optional ByVal _CustomField8 As String = "",
                                        Optional ByVal _CustomField9 As String = "",
                                        Optional ByVal _CustomField10 As String = "",
                                        Optional ByVal _CustomField11 As String = "",
                                        Optional ByVal _CustomField12 As String = "",
                                        Optional ByVal _CustomField13 As String = "",
                                        Optional ByVal _CustomField14 As String = "",
                                        Optional ByVal _CustomField15 As String = "",
                                        Optional ByVal _ExternalGUID As String = "",
                                        Optional ByVal _UserData As String = "",
                                        Optional ByVal _Operation As String = "",
                                        Optional ByRef errorMsg As String = ""
                                           ) As ItemPayment
        Try
            'initialize the object
            Dim novaItemPayment As New ItemPayment
            With novaItemPayment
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
                .DepositToAccountRef_ListID = _DepositToAccountRef_ListID
                .DepositToAccountRef_FullName = _DepositToAccountRef_FullName
                .PaymentMethodRef_ListID = _PaymentMethodRef_ListID
                .PaymentMethodRef_FullName = _PaymentMethodRef_FullName
                .CustomField1 = _CustomField1
                .CustomField2 = _CustomField2
                .CustomField3 = _CustomField3
                .CustomField4 = _CustomField4
                .CustomField5 = _CustomField5
                .CustomField6 = _CustomField6
                .CustomField7 = _CustomField7
                .CustomField8 = _CustomField8
                .CustomField9 = _CustomField9
                .CustomField10 = _CustomField10
                .CustomField11 = _CustomField11
                .CustomField12 = _CustomField12
                .CustomField13 = _CustomField13
                .CustomField14 = _CustomField14
                .CustomField15 = _CustomField15
                .ExternalGUID = _ExternalGUID
                .UserData = _UserData
                .Operation = _Operation
            End With

            itemPaymentList.Add(novaItemPayment)
            Return novaItemPayment
        Catch ex As Exception
            errorMsg = ex.Message
            RaiseEvent ErrorEvent("ItemPayment table. ErrorExceptionMessage: " + ex.Message)
            Return (New ItemPayment)
        End Try
    End Function

    ''' <summary>
    ''' Sends each record to QuickBooks according to its Operation and returns the records as
    ''' QuickBooks stored them after commit. The work list is a copy of _ItemPaymentList with
    ''' _ItemPayment appended last, so the caller's list is not modified and either argument may be
    ''' Nothing. Deleted records and records that fail are left out of the result. Failures go
    ''' through NewError into errorList instead of stopping the loop. A cancel returns an empty
    ''' list, which drops records already committed in this call.
    ''' </summary>
    Public Function UpdateQuickBooks(ByVal _ItemPayment As ItemPayment,
                                    Optional ByVal _ItemPaymentList As List(Of ItemPayment) = Nothing) As List(Of ItemPayment)
        Try
            If gConnected = False Then
                RaiseEvent ErrorEvent("ItemPayment table: Error: No QuickBooks connection was found")
                Return (New List(Of ItemPayment)())
            End If

            'cancel the method
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return (New List(Of ItemPayment)())
            End If

            'initialize the response
            Dim response As New List(Of ItemPayment)
            ' requestID numbers the requests of this call and is advanced once per record on every
            ' path through the loop. For example, the third record is sent with requestID 3.
            Dim requestID As Integer = 1

            Dim listSend As New List(Of ItemPayment)
            If Not IsNothing(_ItemPaymentList) Then
                listSend = New List(Of ItemPayment)(_ItemPaymentList)
            End If
            If Not IsNothing(_ItemPayment) Then
                listSend.Add(_ItemPayment)
            End If

            '-----------------------------------
            For Each item As ItemPayment In listSend
                Try
                    ' The shared response globals are cleared for each record so the outcome of
                    ' the previous record is not read as this one's.
                    gError = ""
                    gResponse = ""
                    gResponseQBError = ""
                    ' UserData is held in gUserData and copied onto the committed record before it
                    ' is returned. This keeps the caller's value even though the returned record
                    ' is rebuilt from the reply.
                    gUserData = item.UserData

                    Dim _ItemPaymentAfterCommit As New List(Of ItemPayment)

                    'calls progress form and cancel
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Return (New List(Of ItemPayment)())
                    End If

                    'delete
                    If LCase(item.Operation) = "delete" Then
                        ' Deleted records never appear in the returned list; the loop moves to the
                        ' next record right after the request.
                        DeleteListRecordFromQB(item.ListID, TableNameQB)
                        requestID += 1
                        Continue For
                    End If

                    'add
                    If LCase(item.Operation) = "add" Then
                        ' Operation is compared in lower case, so "Add" and "ADD" both reach
                        ' AddSetRecords. A value matching none of the three sends nothing, which
                        ' leaves gResponse empty so the check below skips the record without
                        ' logging it.
                        AddSetRecords(item, requestID)
                    End If

                    'update
                    If LCase(item.Operation) = "update" Then
                        UpdateRecords(item, requestID)
                    End If

                    'get the list saved 
                    If (gResponse = "") Or
                        (gResponseQBError <> "") Or
                        (gStatusCode <> "0") Then
                        ' An error is logged only when a reply or a QuickBooks error text exists.
                        ' An empty reply with no error text means nothing was sent, for example
                        ' when validation failed and AddSetRecords or UpdateRecords already logged
                        ' it.
                        If gResponse <> "" Or gResponseQBError <> "" Then NewError(TableNameQB, "UpdateQuickBooks", gResponseQBError, item.ListID, errorList)
                        requestID += 1
                        Continue For
                    End If

                    If (gStatusSeverity <> "Error") And (gResponse <> "") Then
                        ' The flags tell the walker whether the reply came from an add or a modify
                        ' request. If UpdateCustomFields reports that any custom field was sent,
                        ' the record is read again by the ListID QuickBooks returned. That re-read
                        ' lets the result include the new custom-field values, and it uses the
                        ' committed ListID because an added record only receives its ListID from
                        ' QuickBooks.
                        WalkItemPaymentQueryRs(_ItemPaymentAfterCommit, gResponse, LCase(item.Operation) = "add", LCase(item.Operation) = "update")

                        'Update custom fields - start
                        If UpdateCustomFields(item, _ItemPaymentAfterCommit.First()) Then
                            'send the request off to QuickBooks
                            SendRequestToQB_ListID(TableNameQB, qbTableName.ItemPayment, _ItemPaymentAfterCommit.First().ListID)

                            ' A failed re-read drops the record from the result even though the
                            ' add or update itself succeeded.
                            If (gResponse = "") Or
                                    (gResponseQBError <> "") Or
                                    (gStatusCode <> "0") Then
                                NewError(TableNameQB, "UpdateQuickBooks", gResponseQBError, _ItemPaymentAfterCommit.First().ListID, errorList)
                                requestID += 1
                                Continue For
                            End If

                            If (gStatusSeverity <> "Error") And (gResponse <> "") Then
                                ' The list is cleared before parsing the re-read so First()
                                ' returns the refreshed record, not the one parsed from the commit
                                ' reply.
                                _ItemPaymentAfterCommit.Clear() : WalkItemPaymentQueryRs(_ItemPaymentAfterCommit, gResponse, False, False)
                            End If
                        End If
                        'Update custom fields - end

                        'update ItemPayment
                        _ItemPaymentAfterCommit.First().UserData = gUserData
                        ' Only the first parsed record is kept. If nothing was parsed, First()
                        ' throws and the inner Catch logs the record instead.
                        response.Add(_ItemPaymentAfterCommit.First())
                    End If
                    requestID += 1
                Catch ex As Exception
                    ' An exception in one record is logged with that record's ListID, and the loop
                    ' continues with the next record.
                    NewError(TableNameQB, "UpdateQuickBooks", ex.Message, item.ListID, errorList)
                    requestID += 1
                End Try
            Next

            '-----------------------------------------

            Return response
        Catch ex As Exception
            NewError(TableNameQB, "UpdateQuickBooks", ex.Message, "", errorList)
            RaiseEvent ErrorEvent("ItemPayment table. ErrorExceptionMessage: " + ex.Message)
            Return (New List(Of ItemPayment)())
        End Try

    End Function
#End Region

#Region "Private functions"
    ''' <summary>
    ''' Validates the record, builds a complete add request (header, body, footer, in that order)
    ''' and sends it, leaving the reply in gResponse for UpdateQuickBooks. A validation failure is
    ''' logged and returns with gResponse still empty. A non-empty string from BuildXml_AddRq is
    ''' treated as an error message and stored in gResponseQBError without sending, so the caller
    ''' logs it.
    ''' </summary>
    Private Sub AddSetRecords(ByVal _tempItemPayment As ItemPayment,
                              ByVal _requestID As Integer)

        Try
            Dim checkError As String = ""

            checkError = _tempItemPayment.CheckBeforeSend_AddRq()
            If (checkError = "") Then
                'send the request off to QuickBooks
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                Dim tmp As String = _tempItemPayment.BuildXml_AddRq()
                If (tmp <> "") Then
                    gResponseQBError = tmp
                    Return
                End If
                BuildXmlTableFooterAddRq(TableNameQB)
                gResponse = gXmlBuilder.NewSendRequest()
                ' Status attributes are read from the add reply and copied onto the instance so
                ' callers can inspect the last result.
                GetAttributesFromAddRs(TableNameQB)
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
            Else
                NewError(TableNameQB, "AddRecords", checkError, _tempItemPayment.ListID, errorList)
                Return
            End If
        Catch ex As Exception
            NewError(TableNameQB, "AddRecords", ex.Message, _tempItemPayment.ListID, errorList)
        End Try
    End Sub

    ''' <summary>
    ''' Validates the record and sends a modify request, sending it again while QuickBooks answers
    ''' with status 3200. On each such answer the EditSequence parsed from the reply is copied onto
    ''' _tempItemPayment, which changes the caller's object. Other outcomes follow AddSetRecords: a
    ''' validation error is logged with nothing sent, and an error string from BuildXml_ModRq goes
    ''' to gResponseQBError.
    ''' </summary>
    Private Sub UpdateRecords(ByVal _tempItemPayment As ItemPayment,
                                  ByVal _requestID As Integer)
        Try
            Dim checkError As String = ""

            checkError = _tempItemPayment.CheckBeforeSend_ModRq()
            If (checkError = "") Then
                Do
                    'send the request off to QuickBooks
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                    Dim tmp As String = _tempItemPayment.BuildXml_ModRq()
                    If (tmp <> "") Then
                        gResponseQBError = tmp
                        Return
                    End If
                    BuildXmlTableFooterModRq(TableNameQB)
                    gResponse = gXmlBuilder.NewSendRequest()
                    GetAttributesFromModRs(TableNameQB)
                    If (gStatusCode = "3200") Then
                        'get editSequence
                        Dim CustomerAfterCommit As New List(Of ItemPayment)
                        WalkItemPaymentQueryRs(CustomerAfterCommit, gResponse, False, True)
                        ' If the 3200 reply yields no record, First() throws; the exception is
                        ' logged and the method returns with the record unsent.
                        _tempItemPayment.EditSequence = CustomerAfterCommit.First().EditSequence
                    End If
                Loop Until gStatusCode <> "3200"
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
            Else
                NewError(TableNameQB, "UpdateRecords", checkError, _tempItemPayment.ListID, errorList)
                Return
            End If
        Catch ex As Exception
            NewError(TableNameQB, "UpdateRecords", ex.Message, _tempItemPayment.ListID, errorList)
        End Try
    End Sub

    ''' <summary>
    ''' Sends one DataExt modify request for each entry that CustomFieldsListMaker puts in
    ''' gCustomFieldList from the fifteen custom-field values of _sendItemPayment. Each request
    ''' targets the ListID of the committed record _sentItemPayment. Returns True once any request
    ''' has been sent, even if QuickBooks answered with severity Error, because such errors are only
    ''' logged. Returns False when nothing was sent or the setup throws.
    ''' </summary>
    Private Function UpdateCustomFields(ByVal _sendItemPayment As ItemPayment,
                                     ByVal _sentItemPayment As ItemPayment) As Boolean
        Try
            Dim customFieldModified As Boolean = False
            CustomFieldsListMaker(_sendItemPayment.CustomField1, _sendItemPayment.CustomField2, _sendItemPayment.CustomField3,
                                _sendItemPayment.CustomField4, _sendItemPayment.CustomField5, _sendItemPayment.CustomField6, _sendItemPayment.CustomField7, _sendItemPayment.CustomField8, _sendItemPayment.CustomField9, _sendItemPayment.CustomField10,
                                _sendItemPayment.CustomField11, _sendItemPayment.CustomField12, _sendItemPayment.CustomField13, _sendItemPayment.CustomField14, _sendItemPayment.CustomField15)


            Dim requestID As Integer = 0
            For Each item As String In gCustomFieldList
                Try
                    BuildXmlTableHeaderModRq("DataExt", requestID)
                    ' When BuildDataExtMod returns False the entry is skipped with no request
                    ' sent, and requestID is not advanced, so the next entry reuses the number.
                    If Not BuildDataExtMod(item, TableNameQB, _sentItemPayment.ListID, "", "", "", "", "") Then Continue For
                    BuildXmlTableFooterModRq("DataExt")
                    gResponse = gXmlBuilder.NewSendRequest()
                    GetAttributesFromModRs("DataExt")

                    ' A QuickBooks error on one field is logged, and the remaining fields are
                    ' still sent.
                    If (gStatusSeverity = "Error") Then
                        NewError(TableNameQB, "UpdateCustomFields", gStatusMessage, _sendItemPayment.ListID, errorList)
                    End If

                    customFieldModified = True
                    'no return - the return is at the end of the method
                    requestID += 1
                Catch ex As Exception
                    NewError(TableNameQB, "UpdateCustomFields", ex.Message, _sentItemPayment.ListID, errorList)
                    requestID += 1
                End Try
            Next
            Return customFieldModified

        Catch ex As Exception
            NewError(TableNameQB, "UpdateCustomFields", ex.Message, _sendItemPayment.ListID, errorList)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Starts an iterated read of item payments and returns the first block as a queue. The ByRef
    ''' counts come from the first reply, and returned plus remaining gives the total. For example,
    ''' 100 returned with 250 remaining reports TotalRecordNumber 350, ReturnedRecordNumber 100 and
    ''' RemainingRecordNumber 250, which are also kept in gtotalRecord and mRecordCount. If the
    ''' counts are not numeric, Integer.Parse throws, and an empty queue is returned with errorMsg
    ''' set.
    ''' </summary>
    Public Function StartRecordAndDataBlock(ByVal MaxReturnedPerRequest As Integer,
                                                  Optional ByRef errorMsg As String = "",
                                                  Optional ByRef TotalRecordNumber As Integer = 0,
                                                  Optional ByRef ReturnedRecordNumber As Integer = 0,
                                                  Optional ByRef RemainingRecordNumber As Integer = 0) As Queue(Of ItemPayment)
        Try
            'exit if not connected
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ItemPayment table: Error: No QuickBooks connection was found")
                Return (New Queue(Of ItemPayment)())
            End If

            'clear resources
            Dim itemPaymentListStart As List(Of ItemPayment)
            itemPaymentListStart = New List(Of ItemPayment)()

            Dim itemPaymentQueue As Queue(Of ItemPayment)
            itemPaymentQueue = New Queue(Of ItemPayment)()

            ' The block size is stored in a global, so it also applies to any later iterator
            ' request that reads gTask.AmountRecordsPerQuery.
            gTask.AmountRecordsPerQuery = MaxReturnedPerRequest

            RaiseEvent StatusEvent("Querying QuickBooks")

            'cancel the method
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return (New Queue(Of ItemPayment)())
            End If
            ' The lines below read gRetCount, gIteratorRemainingCount and gResponse after
            ' GetRecordAndDataStart, so they take the counts and records of this first request.
            GetRecordAndDataStart(TableNameQB, qbTableName.ItemPayment, True, "")
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            TotalRecordNumber = gtotalRecord
            RemainingRecordNumber = Integer.Parse(gIteratorRemainingCount)

            mRecordCount = Integer.Parse(gRetCount)
            ReturnedRecordNumber = mRecordCount

            'cancel the method
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return (New Queue(Of ItemPayment)())
            End If

            ' Records are enqueued in the order they were parsed, so dequeuing yields them in
            ' reply order.
            WalkItemPaymentQueryRs(itemPaymentListStart, gResponse, False, False)
            For Each itemPayment As ItemPayment In itemPaymentListStart
                itemPaymentQueue.Enqueue(itemPayment)
            Next
            Return itemPaymentQueue
        Catch ex As Exception
            errorMsg = "ItemPayment table. ErrorExceptionMessage: " + ex.Message
            RaiseEvent ErrorEvent("ItemPayment table. ErrorExceptionMessage: " + ex.Message)
            Return (New Queue(Of ItemPayment)())
        End Try
    End Function
#End Region

End Class
