' Queries, deletes and writes QuickBooks item receipt transactions, reporting failures through
' ErrorEvent, a ByRef errorMsg or NewError entries in errorList instead of throwing. Every method
' works through shared state: gConnected and gCancel gate each call, gXmlBuilder holds the request
' being built, and gResponse, gResponseQBError, gError and the gStatus* fields carry each reply.
' AddToItemReceiptList stages records in the shared itemReceiptList. UpdateQuickBooks takes those
' records and sends each by its Operation: an add goes through AddSetRecords, an update through
' UpdateRecords and a delete through DeleteTxnRecordFromQB. For each add or update that succeeds,
' UpdateCustomFields writes the custom fields and the transaction is then queried again by TxnID.
Partial Public Class ItemReceipts

    'Response Attributes Variables

    'QuickBooks TransactionType: ItemReceipt

    Public Function GetItemReceiptByClassFullNameWithChildren(FullNameWithChildren As String, Optional ByVal MaxReturned As Integer = 0, Optional ByRef errorMsg As String = "") As List(Of ItemReceipt)
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ItemReceipt table: Error: No QuickBooks connection was found")
                Return New List(Of ItemReceipt)
            End If

            ' The shared list is replaced at the start of every query, so records staged earlier
            ' with AddToItemReceiptList are dropped and the list returned below is this same
            ' shared instance.
            itemReceiptList = New List(Of ItemReceipt)
            Dim resMsgSet As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemReceipt)
            End If

            gXmlBuilder = New XMLBLDR

            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("ItemReceiptQueryRq", "", "", "")

                ' Zero or a negative MaxReturned leaves the element out, so the request sets no
                ' limit on the number of receipts returned.
                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", CStr(MaxReturned))
                End If

                .OpenAggregateOnly("ClassFilter", "", "", "")
                .CreateElement("FullNameWithChildren", FullNameWithChildren)
                .EndAggregate("ClassFilter")

                .CreateElement("OwnerID", "0")
                .EndAggregate("ItemReceiptQueryRq")
                gResponse = .NewSendRequest
            End With

            ' The builder is replaced once the request has been sent, so the next request built on
            ' gXmlBuilder does not start from this query's elements.
            gXmlBuilder = New XMLBLDR
            RaiseEvent StatusEvent("QuickBooks Queried")

            ' Cancel is checked again after the round trip, so a cancel raised during the send
            ' discards a reply that has already arrived.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemReceipt)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ItemReceipt table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ItemReceipt)
            End If

            ' The status checks that follow read the shared gStatusCode and gStatusMessage fields
            ' after this call, not anything returned from it.
            GetAttributes(TableNameQB)

            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                ' The parsed receipts go into the shared itemReceiptList. On every failure path
                ' the method returns a new empty list, so the caller must read errorMsg or handle
                ' ErrorEvent to tell a failure from a query that matched nothing.
                WalkItemReceiptQueryRs(itemReceiptList, "", False, False)
                Return itemReceiptList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ItemReceipt table: Error: " & gError & ". StatusMessage: " & gStatusMessage)

                Return New List(Of ItemReceipt)
            End If

        Catch ex As Exception
            errorMsg = "ItemReceipt table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("ItemReceipt table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ItemReceipt)
        End Try
    End Function

    Public Function DeleteItemReceiptFromQuickBooksByListID(ListID As String, Optional ByRef errorMsg As String = "") As Boolean
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("ItemReceipt table: Error: No QuickBooks connection was found")
                Return False
            End If

            ' gError is cleared first so that a message left over from an earlier request is not
            ' read as a failure of this delete.
            gError = ""
            DeleteTxnRecordFromQB(ListID, TableNameQB)

            ' Three outcomes are checked in order: a local error, then an error reported in the
            ' reply, then a nonzero status code. Only status "0" counts as success.
            If gError <> "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ItemReceipt table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return False
            End If

            If gResponseQBError <> "" Then
                errorMsg = "Error: " & gResponseQBError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ItemReceipt table: Error: " & gResponseQBError & ". StatusMessage: " & gStatusMessage)
                Return False
            End If

            If gStatusCode = "0" Then
                RaiseEvent StatusEvent("Record deleted.ListID: " & ListID)
                Return True
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("ItemReceipt table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return False
            End If

        Catch ex As Exception
            ' Exceptions set errorMsg, raise ErrorEvent and return False.
            errorMsg = "ItemReceipt table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("ItemReceipt table. ErrorExceptionMessage: " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Only builds the receipt and appends it to itemReceiptList; nothing is sent to QuickBooks and
    ''' no value is checked here. Operation decides later what UpdateQuickBooks does with the
    ''' record.
    ''' </summary>
    Public Function AddToItemReceiptList(ByVal _TxnID As String,
                               ByVal _VendorRef_ListID As String,
                               ByVal _VendorRef_FullName As String,
                     Optional _TimeCreated As String = "",
                     Optional _TimeModified As String = "",
                     Optional _EditSequence As String = "",
                     Optional _TxnNumber As String = "",
                     Optional _APAccountRef_ListID As String = "",
                     Optional _APAccountRef_FullName As String = "",
                     Optional _TxnDate As String = "",
                     Optional _TotalAmount As String = "",
                     Optional _CurrencyRef_ListID As String = "",
                     Optional _CurrencyRef_FullName As String = "",
                     Optional _LiabilityAccountRef_ListID As String = "",
                     Optional _LiabilityAccountRef_FullName As String = "",
                     Optional _ExchangeRate As String = "",
                     Optional _TotalAmountInHomeCurrency As String = "",
                     Optional _RefNumber As String = "",
                     Optional _Memo As String = "",
                     Optional _IsTaxIncluded As String = "",
                     Optional _SalesTaxCodeRef_ListID As String = "",
                     Optional _SalesTaxCodeRef_FullName As String = "",
                     Optional _CustomField1 As String = "",
                     Optional _CustomField2 As String = "",
                     Optional _CustomField3 As String = "",
                     Optional _CustomField4 As String = "",
                     Optional _CustomField5 As String = "",
                     Optional _CustomField6 As String = "",
                     Optional _CustomField7 As String = "",
                     Optional _CustomField8 As String = "",
                     Optional _CustomField9 As String = "",
                     Optional _CustomField10 As String = "",
                     Optional _CustomField11 As String = "",
                     Optional _CustomField12 As String = "",
                     Optional _CustomField13 As String = "",
                     Optional _CustomField14 As String = "",
                     Optional _CustomField15 As String = "",
                     Optional _ExternalGUID As String = "",
                     Optional _UserData As String = "",
                     Optional _Operation As String = "",
                     Optional ByRef errorMsg As String = "") As ItemReceipt
        Try
            Dim tempItemReceipt As New ItemReceipt
            With tempItemReceipt
                .TxnID = _TxnID
                .VendorRef_ListID = _VendorRef_ListID
                .VendorRef_FullName = _VendorRef_FullName
                .TimeCreated = _TimeCreated
                .TimeModified = _TimeModified
                .EditSequence = _EditSequence
                .TxnNumber = _TxnNumber
                .APAccountRef_ListID = _APAccountRef_ListID
                .APAccountRef_FullName = _APAccountRef_FullName
                .TxnDate = _TxnDate
                .TotalAmount = _TotalAmount
                .CurrencyRef_ListID = _CurrencyRef_ListID
                .CurrencyRef_FullName = _CurrencyRef_FullName
                .LiabilityAccountRef_ListID = _LiabilityAccountRef_ListID
                .LiabilityAccountRef_FullName = _LiabilityAccountRef_FullName
                .ExchangeRate = _ExchangeRate
                .TotalAmountInHomeCurrency = _TotalAmountInHomeCurrency
                .RefNumber = _RefNumber
                .Memo = _Memo
                .IsTaxIncluded = _IsTaxIncluded
                .SalesTaxCodeRef_ListID = _SalesTaxCodeRef_ListID
                .SalesTaxCodeRef_FullName = _SalesTaxCodeRef_FullName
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

            ' The record joins the shared list, which the next
            ' GetItemReceiptByClassFullNameWithChildren call replaces.
            itemReceiptList.Add(tempItemReceipt)
            Return tempItemReceipt

        Catch ex As Exception
            errorMsg = ex.Message
            RaiseEvent ErrorEvent("ItemReceipt table. ErrorExceptionMessage: " & ex.Message)
            ' On failure a blank receipt is returned that was never added to the list.
            Return New ItemReceipt
        End Try
    End Function

    ''' <summary>
    ''' Sends the given list, with the single receipt appended, one record at a time. The result
    ''' holds one refreshed record for each add or update that succeeded; deletes and failures are
    ''' left out, and failures are recorded in errorList.
    ''' </summary>
    Public Function UpdateQuickBooks(ByVal _ItemReceipt As ItemReceipt, Optional ByVal _ItemReceiptList As List(Of ItemReceipt) = Nothing) As List(Of ItemReceipt)
        Try
            If gConnected = False Then
                RaiseEvent ErrorEvent("ItemReceipt table: Error: No QuickBooks connection was found")
                Return New List(Of ItemReceipt)
            End If
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemReceipt)
            End If

            Dim sendItemReceiptList As New List(Of ItemReceipt)
            ' requestID starts at 1 and each iteration adds one on every path, so the third record
            ' is sent with requestID 3 even if the first two failed.
            Dim requestID As Integer = 1
            Dim tempItemReceiptList As New List(Of ItemReceipt)

            If Not IsNothing(_ItemReceiptList) Then
                ' The caller's list is copied, so a single receipt passed alongside it is not
                ' appended to the caller's own list.
                tempItemReceiptList = New List(Of ItemReceipt)(_ItemReceiptList)
            End If
            If Not IsNothing(_ItemReceipt) Then
                tempItemReceiptList.Add(_ItemReceipt)
            End If

            For Each tempItemReceipt In tempItemReceiptList
                Try
                    ' The reply fields are reset for each record, so a failed record cannot be
                    ' judged by the reply left over from the one before it.
                    gError = ""
                    gResponse = ""
                    gResponseQBError = ""
                    ' UserData is saved here because the record pushed into the result is parsed
                    ' from the reply; it gets this value back below.
                    gUserData = tempItemReceipt.UserData
                    Dim sendInvoiceList As New List(Of ItemReceipt)

                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Return New List(Of ItemReceipt)
                    End If

                    ' LCase makes the match case-insensitive. An Operation outside delete, add and
                    ' update, including an empty one, sends nothing and leaves gResponse and
                    ' gResponseQBError empty. Such a record is skipped below with no error
                    ' recorded.
                    If LCase(tempItemReceipt.Operation) = "delete" Then
                        ' The delete outcome is not checked and the record is never added to the
                        ' result.
                        DeleteTxnRecordFromQB(tempItemReceipt.TxnID, TableNameQB)
                        requestID += 1
                        Continue For
                    ElseIf LCase(tempItemReceipt.Operation) = "add" Then
                        AddSetRecords(tempItemReceipt, requestID)
                    ElseIf LCase(tempItemReceipt.Operation) = "update" Then
                        UpdateRecords(tempItemReceipt, requestID)
                    End If

                    ' A validation failure inside AddSetRecords or UpdateRecords leaves gResponse
                    ' empty and is already recorded there, so no second error is recorded here.
                    If gResponse = "" Or gResponseQBError <> "" Or gStatusCode <> "0" Then
                        If gResponse <> "" Or gResponseQBError <> "" Then NewError(TableNameQB, "UpdateQuickBooks", gResponseQBError, tempItemReceipt.TxnID, errorList)
                        requestID += 1
                        Continue For
                    End If
                    ' When the walk yields no record, First throws, and the per-record Catch
                    ' records that against this record's TxnID.
                    If gStatusSeverity <> "Error" And gResponse <> "" Then
                        WalkItemReceiptQueryRs(sendInvoiceList, gResponse, LCase(tempItemReceipt.Operation) = "add", LCase(tempItemReceipt.Operation) = "update")
                        ' A True result means at least one custom field request was sent. The
                        ' transaction is then fetched again by the TxnID QuickBooks returned, so
                        ' the result shows the stored custom fields. If nothing was sent, the add
                        ' or mod reply is returned as parsed.
                        If UpdateCustomFields(tempItemReceipt, sendInvoiceList.First) = True Then
                            SendRequestToQB_TxnID(TableNameQB, Enumerations.qbTableName.ItemReceipt, sendInvoiceList.First.TxnID)

                            ' If the re-query fails, the add or update has already happened in
                            ' QuickBooks, but the record is left out of the result and logged.
                            If gResponse = "" Or gResponseQBError <> "" Or gStatusCode <> "0" Then
                                NewError(TableNameQB, "UpdateQuickBooks", gResponseQBError, sendInvoiceList.First.TxnID, errorList)
                                requestID += 1
                                Continue For
                            End If
                            If gStatusSeverity <> "Error" And gResponse <> "" Then
                                sendInvoiceList.Clear() : WalkItemReceiptQueryRs(sendInvoiceList, gResponse, False, False)
                            End If
                        End If

                        sendInvoiceList.First.UserData = gUserData
                        sendItemReceiptList.Add(sendInvoiceList.First)
                    End If

                    requestID += 1

                Catch ex As Exception
                    ' An exception affects only the current record; the loop goes on with the next
                    ' one.
                    NewError(TableNameQB, "UpdateQuickBooks", ex.Message, tempItemReceipt.TxnID, errorList)
                    requestID += 1
                End Try
            Next

            Return sendItemReceiptList

        Catch ex As Exception
            NewError(TableNameQB, "UpdateQuickBooks", ex.Message, "", errorList)
            RaiseEvent ErrorEvent("ItemReceipt table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ItemReceipt)
        End Try
    End Function

    ''' <summary>
    ''' Validation failures are recorded here and leave gResponse empty. An XML build failure is
    ''' only placed in gResponseQBError, so UpdateQuickBooks records that one itself.
    ''' </summary>
    Private Sub AddSetRecords(_tempItemReceipt As ItemReceipt, _requestID As Integer)
        Try
            Dim outErrorMsg As String = ""

            outErrorMsg = _tempItemReceipt.CheckBeforeSend_AddRq
            If outErrorMsg <> "" Then
                NewError(TableNameQB, "AddRecords", outErrorMsg, _tempItemReceipt.TxnID, errorList)
                Exit Sub
            End If

            ' The request is built on gXmlBuilder in a fixed order: header, then the receipt's own
            ' body, then footer. A body error exits before the footer, so nothing is sent.
            BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
            Dim outError As String = _tempItemReceipt.BuildXml_AddRq
            If outError <> "" Then
                gResponseQBError = outError
                Exit Sub
            End If

            BuildXmlTableFooterAddRq(TableNameQB)
            gResponse = gXmlBuilder.NewSendRequest
            ' The reply status is copied into this object's public status properties as well as
            ' the shared fields.
            GetAttributesFromAddRs(TableNameQB)

            StatusCode = gStatusCode
            StatusSeverity = gStatusSeverity
            StatusMessage = gStatusMessage

        Catch ex As Exception
            NewError(TableNameQB, "AddRecords", ex.Message, _tempItemReceipt.TxnID, errorList)
        End Try
    End Sub

    ''' <summary>
    ''' Validates, then builds and sends the modify request. If the reply carries status 3200, the
    ''' EditSequence is read from that reply and the whole request, header included, is rebuilt and
    ''' sent again. Any other status ends the loop.
    ''' </summary>
    Private Sub UpdateRecords(_tempItemReceipt As ItemReceipt, _requestID As Integer)
        Try
            Dim outError As String = ""

            Dim mErrorMsg As String = _tempItemReceipt.CheckBeforeSend_ModRq
            If mErrorMsg <> "" Then
                NewError(TableNameQB, "UpdateRecords", mErrorMsg, _tempItemReceipt.TxnID, errorList)
                Exit Sub
            End If

            While True
                BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                outError = _tempItemReceipt.BuildXml_ModRq

                If outError <> "" Then
                    gResponseQBError = outError
                    Exit Sub
                End If
                BuildXmlTableFooterModRq(TableNameQB)
                gResponse = gXmlBuilder.NewSendRequest
                GetAttributesFromModRs(TableNameQB)

                If gStatusCode = "3200" Then
                    Dim tempList As New List(Of ItemReceipt)
                    ' The EditSequence is taken from the record parsed out of the rejected reply;
                    ' an empty parse makes First throw into the Catch below.
                    WalkItemReceiptQueryRs(tempList, gResponse, False, True)
                    _tempItemReceipt.EditSequence = tempList.First.EditSequence
                Else
                    Exit While
                End If
            End While

            StatusCode = gStatusCode
            StatusSeverity = gStatusSeverity
            StatusMessage = gStatusMessage

        Catch ex As Exception
            NewError(TableNameQB, "UpdateRecords", ex.Message, _tempItemReceipt.TxnID, errorList)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True once any custom field request has gone out. A field whose reply has Error
    ''' severity is still logged and counted, so True does not mean every field was stored.
    ''' </summary>
    Private Function UpdateCustomFields(_sendItemReceipt As ItemReceipt, _sentItemReceipt As ItemReceipt) As Boolean
        Try
            Dim customFieldSet As Boolean = False

            ' The fifteen values are handed to CustomFieldsListMaker, and the loop below then
            ' walks the shared gCustomFieldList.
            CustomFieldsListMaker(_sendItemReceipt.CustomField1, _sendItemReceipt.CustomField2, _sendItemReceipt.CustomField3, _sendItemReceipt.CustomField4, _sendItemReceipt.CustomField5, _sendItemReceipt.CustomField6,
                                  _sendItemReceipt.CustomField7, _sendItemReceipt.CustomField8, _sendItemReceipt.CustomField9, _sendItemReceipt.CustomField10, _sendItemReceipt.CustomField11, _sendItemReceipt.CustomField12,
                                  _sendItemReceipt.CustomField13, _sendItemReceipt.CustomField14, _sendItemReceipt.CustomField15)

            ' Unlike UpdateQuickBooks, requests here are numbered from 0, one for each custom
            ' field request that is sent or throws.
            Dim requestID As Integer = 0
            For Each customField In gCustomFieldList
                'build request
                Try
                    BuildXmlTableHeaderModRq("DataExt", requestID)
                    ' When BuildDataExtMod returns False, the field is skipped before the footer
                    ' and the send; requestID is not advanced and customFieldSet is not set.
                    If Not BuildDataExtMod(customField, TableNameQB, _sentItemReceipt.TxnID, "", "", "", "", "") Then Continue For
                    BuildXmlTableFooterModRq("DataExt")

                    gResponse = gXmlBuilder.NewSendRequest
                    GetAttributesFromModRs("DataExt")
                    If gStatusSeverity = "Error" Then NewError(TableNameQB, "UpdateCustomFields", gStatusMessage, _sentItemReceipt.TxnID, errorList)
                    customFieldSet = True
                    requestID += 1
                Catch ex As Exception
                    NewError(TableNameQB, "UpdateCustomFields", ex.Message, _sentItemReceipt.TxnID, errorList)
                    requestID += 1
                End Try
            Next

            Return customFieldSet

        Catch ex As Exception
            ' The outer Catch logs against the TxnID of the local record, while the per-field
            ' errors above use the TxnID from the reply.
            NewError(TableNameQB, "UpdateCustomFields", ex.Message, _sendItemReceipt.TxnID, errorList)
            Return False
        End Try
    End Function

End Class
