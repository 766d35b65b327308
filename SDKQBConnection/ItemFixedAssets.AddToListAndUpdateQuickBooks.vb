' Queries, deletes, stages and sends fixed-asset item records to QuickBooks through module-level
' state shared with the rest of the program. The two query functions build an
' ItemFixedAssetQueryRq with a ClassFilter in gXmlBuilder, send it, and on status code "0" walk
' the response into the itemFixedAssetList field, which they return. AddToItemFixedAssetList
' appends a record to that same field, while UpdateQuickBooks takes records one by one and sends
' each to delete, AddSetRecords or UpdateRecords according to its Operation text, collecting the
' versions QuickBooks sends back. Every method reads or writes globals such as gConnected,
' gCancel, gResponse, gError, gResponseQBError, gStatusCode and gXmlBuilder, so each call relies
' on those being reset or set by the step before it, and calls must not overlap. Exceptions are
' caught inside the methods and reported through ErrorEvent, errorMsg or errorList instead of
' being thrown to the caller.
Partial Public Class ItemFixedAssets

#Region "Events"

#End Region

    'GetItemFixedAssetBy Class FullNameWithChildren
    '*************************************************************************************
    'GET BY Class
    '*************************************************************************************

    Public Function GetItemFixedAssetByClassListIDWithChildren _
                    (ByVal ListIDWithChildren As String,
                     Optional MaxReturned As Integer = 0,
                      Optional ByRef errorMsg As String = "") As List(Of ItemFixedAsset)
        ' Every failure path returns a new empty list, so an empty result alone does not tell a
        ' failed query from one with no matches; callers must also check errorMsg or handle
        ' ErrorEvent.
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: No QuickBooks connection was found")
                Return New List(Of ItemFixedAsset)
            End If

            Dim strContactsXML As String

            ' Resetting the shared field before querying discards any earlier results, and the
            ' walk below fills this same field, so records later added through
            ' AddToItemFixedAssetList join these query results.
            Me.itemFixedAssetList = New List(Of ItemFixedAsset)
            Dim ItemFixedAssetAttributes As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemFixedAsset)
            End If

            ' A fresh builder per call keeps elements from an earlier request out of this one;
            ' qbXML checks element order, so MaxReturned, ClassFilter and OwnerID must stay in
            ' this sequence.
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("ItemFixedAssetQueryRq", "", "", "") ' queryRq
                ' Zero or a negative value leaves MaxReturned out, so QuickBooks applies no limit;
                ' for example MaxReturned = 5 writes a MaxReturned element holding 5.
                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", MaxReturned)
                End If

                .OpenAggregateOnly("ClassFilter", "", "", "")
                ' The ListID is sent as given with no check, so an empty or unknown value reaches
                ' QuickBooks and comes back as a non-zero status handled below.
                .CreateElement("ListIDWithChildren", ListIDWithChildren)
                .EndAggregate("ClassFilter")
                ' In qbXML an OwnerID of 0 asks QuickBooks to include public custom field values
                ' in the response, which is where the CustomField properties can be filled from.
                .CreateElement("OwnerID", "0")
                .EndAggregate("ItemFixedAssetQueryRq") 'end queryRq
                ' NewSendRequest returns the response text; an empty string is the failure signal
                ' tested after the cancel check.
                gResponse = .NewSendRequest
            End With

            '****************************
            'END of BUILDING XML Request
            '****************************

            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")

            ' Cancellation is checked again after the round trip, so a cancel raised while the
            ' request was running discards the response.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemFixedAsset)
            End If

            ' The message is built from gError and gStatusMessage as left by the send call.
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ItemFixedAsset)
            End If

            ' Now we walk the XML 
            '************************
            'Traversing the Response
            '************************
            Module_SDKCore.GetAttributes(TableNameQB)

            ' GetAttributes, called just above, sets gStatusCode; only "0" is treated as success,
            ' and only then are the instance status properties updated, so after a failure they
            ' still hold the previous call's values.
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                ' The list returned is the itemFixedAssetList field itself, not a copy, so later
                ' calls that reset or add to that field change what the caller holds.
                Call Me.WalkItemFixedAssetQueryRs(Me.itemFixedAssetList, "", False, False)
                Return Me.itemFixedAssetList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ItemFixedAsset)
            End If

        Catch ex As Exception
            errorMsg = TableNameQB & " table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent(TableNameQB & " table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ItemFixedAsset)
        End Try
    End Function


    ''' <summary>
    ''' Same flow as the ListID query except that the ClassFilter carries FullNameWithChildren;
    ''' changes to one of the two functions usually need making in both.
    ''' </summary>
    Public Function GetItemFixedAssetByClassFullNameWithChildren _
                    (ByVal FullNameWithChildren As String,
                     Optional MaxReturned As Integer = 0,
                      Optional ByRef errorMsg As String = "") As List(Of ItemFixedAsset)
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: No QuickBooks connection was found")
                Return New List(Of ItemFixedAsset)
            End If

            Dim strContactsXML As String

            Me.itemFixedAssetList = New List(Of ItemFixedAsset)
            Dim ItemFixedAssetAttributes As New List(Of String)

            RaiseEvent StatusEvent("Querying QuickBooks")
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemFixedAsset)
            End If

            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("ItemFixedAssetQueryRq", "", "", "") ' queryRq
                If MaxReturned > 0 Then
                    .CreateElement("MaxReturned", MaxReturned)
                End If

                .OpenAggregateOnly("ClassFilter", "", "", "")
                ' A class full name in QuickBooks joins parent and child names with colons, for
                ' example Equipment:Vehicles.
                .CreateElement("FullNameWithChildren", FullNameWithChildren)
                .EndAggregate("ClassFilter")
                .CreateElement("OwnerID", "0")
                .EndAggregate("ItemFixedAssetQueryRq") 'end queryRq
                gResponse = .NewSendRequest
            End With

            '****************************
            'END of BUILDING XML Request
            '****************************

            gXmlBuilder = New XMLBLDR

            RaiseEvent StatusEvent("QuickBooks Queried")

            ' As in the ListID query, a cancel raised during the request drops the response even
            ' if it succeeded.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemFixedAsset)
            End If

            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ItemFixedAsset)
            End If

            ' Now we walk the XML 
            '************************
            'Traversing the Response
            '************************
            Module_SDKCore.GetAttributes(TableNameQB)

            ' Only status "0" fills the field and returns it; any other code gives an empty list
            ' and leaves the instance status properties unchanged.
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

                Call Me.WalkItemFixedAssetQueryRs(Me.itemFixedAssetList, "", False, False)
                Return Me.itemFixedAssetList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of ItemFixedAsset)
            End If

        Catch ex As Exception
            errorMsg = TableNameQB & " table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent(TableNameQB & " table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ItemFixedAsset)
        End Try
    End Function

    'END GetItemFixedAssetBy Class FullNameWithChildren

    Public Function DeleteItemFixedAssetFromQuickBooksByListID _
                    (ByVal ListID As String,
                      Optional ByRef errorMsg As String = "") As Boolean
        ' Returns True only when no error text is set and the status code is "0"; every other
        ' outcome returns False with errorMsg filled.
        Try
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: No QuickBooks connection was found")
                Return False
            End If

            ' gError is cleared first so that text left by an earlier call is not read as a
            ' failure of this delete.
            gError = ""  '20160212
            DeleteListRecordFromQB(ListID, TableNameQB)
            ' Errors are checked in order of priority: a send error in gError, then a QuickBooks
            ' error in gResponseQBError, then the status code.
            If gError <> "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return False
            End If
            If gResponseQBError <> "" Then
                errorMsg = "Error: " & gResponseQBError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gResponseQBError & ". StatusMessage: " & gStatusMessage)
                Return False
            End If

            ' Only status "0" counts as a deletion; any other code reports gStatusMessage through
            ' errorMsg and ErrorEvent.
            If gStatusCode = "0" Then
                RaiseEvent StatusEvent("Record deleted.ListID: " & ListID)
                Return True
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return False
            End If
        Catch ex As Exception
            errorMsg = TableNameQB & " table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent(TableNameQB & " table. ErrorExceptionMessage: " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds an ItemFixedAsset from plain strings and appends it to itemFixedAssetList without any
    ''' validation; checks only happen later, for example CheckBeforeSend_AddRq inside
    ''' AddSetRecords. For UpdateQuickBooks to act on it, _Operation must be "add", "update" or
    ''' "delete", in any letter case.
    ''' </summary>
    Public Function AddToItemFixedAssetList _
                (ByVal _ListID As String,
                 ByVal _Name As String,
                 Optional ByVal _TimeCreated As String = "",
                 Optional ByVal _TimeModified As String = "",
                 Optional ByVal _EditSequence As String = "",
                 Optional ByVal _BarCodeValue As String = "",
                 Optional ByVal _AssignEvenIfUsed As String = "",
                 Optional ByVal _AllowOverride As String = "",
                 Optional ByVal _IsActive As String = "",
                 Optional ByVal _AcquiredAs As String = "",
                 Optional ByVal _PurchaseDesc As String = "",
                 Optional ByVal _ClassRef_ListID As String = "",
                 Optional ByVal _ClassRef_FullName As String = "",
                 Optional ByVal _PurchaseDate As String = "",
                 Optional ByVal _PurchaseCost As String = "",
                 Optional ByVal _VendorOrPayeeName As String = "",
                 Optional ByVal _AssetAccountRef_ListID As String = "",
                 Optional ByVal _AssetAccountRef_FullName As String = "",
                 Optional ByVal _AssetDesc As String = "",
                 Optional ByVal _FixedAssetSalesInfo_SalesDesc As String = "",
                 Optional ByVal _FixedAssetSalesInfo_SalesDate As String = "",
                 Optional ByVal _FixedAssetSalesInfo_SalesPrice As String = "",
                 Optional ByVal _FixedAssetSalesInfo_SalesExpense As String = "",
                 Optional ByVal _Location As String = "",
                 Optional ByVal _PONumber As String = "",
                 Optional ByVal _SerialNumber As String = "",
                 Optional ByVal _WarrantyExpDate As String = "",
                 Optional ByVal _Notes As String = "",
                 Optional ByVal _AssetNumber As String = "",
                 Optional ByVal _CostBasis As String = "",
                 Optional ByVal _YearEndAccumulatedDepreciation As String = "",
                 Optional ByVal _YearEndBookValue As String = "",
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
                    Optional ByRef errorMsg As String = "") As ItemFixedAsset
        Try
            ' Every optional value defaults to an empty string, so an unset field is stored as ""
            ' rather than Nothing.
            Dim tempItemFixedAsset As New ItemFixedAsset
            With tempItemFixedAsset

                .ListID = _ListID
                .Name = _Name
                .TimeCreated = _TimeCreated
                .TimeModified = _TimeModified
                .EditSequence = _EditSequence
                .BarCodeValue = _BarCodeValue
                .AssignEvenIfUsed = _AssignEvenIfUsed
                .AllowOverride = _AllowOverride
                .IsActive = _IsActive
                .AcquiredAs = _AcquiredAs
                .PurchaseDesc = _PurchaseDesc
                .ClassRef_ListID = _ClassRef_ListID
                .ClassRef_FullName = _ClassRef_FullName
                .PurchaseDate = _PurchaseDate
                .PurchaseCost = _PurchaseCost
                .VendorOrPayeeName = _VendorOrPayeeName
                .AssetAccountRef_ListID = _AssetAccountRef_ListID
                .AssetAccountRef_FullName = _AssetAccountRef_FullName
                .AssetDesc = _AssetDesc
                .FixedAssetSalesInfo_SalesDesc = _FixedAssetSalesInfo_SalesDesc
                .FixedAssetSalesInfo_SalesDate = _FixedAssetSalesInfo_SalesDate
                .FixedAssetSalesInfo_SalesPrice = _FixedAssetSalesInfo_SalesPrice
                .FixedAssetSalesInfo_SalesExpense = _FixedAssetSalesInfo_SalesExpense
                .Location = _Location
                .PONumber = _PONumber
                .SerialNumber = _SerialNumber
                .WarrantyExpDate = _WarrantyExpDate
                .Notes = _Notes
                .AssetNumber = _AssetNumber
                .CostBasis = _CostBasis
                .YearEndAccumulatedDepreciation = _YearEndAccumulatedDepreciation
                .YearEndBookValue = _YearEndBookValue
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
            ' The returned object is the same instance held in the list, so later edits to it also
            ' show in itemFixedAssetList.
            Me.itemFixedAssetList.Add(tempItemFixedAsset)
            Return tempItemFixedAsset
        Catch ex As Exception
            ' On an exception a new blank ItemFixedAsset is returned that was never added to the
            ' list; errorMsg holds only the exception message.
            errorMsg = ex.Message
            RaiseEvent ErrorEvent(TableNameQB & " table. ErrorExceptionMessage: " & ex.Message)
            Return New ItemFixedAsset
        End Try
    End Function

    ''' <summary>
    ''' Processes the optional list first and the single record last, and returns only the records
    ''' QuickBooks sent back after a successful add or update. Deleted records and failures are
    ''' never in the result; failures go to errorList through NewError.
    ''' </summary>
    Public Function UpdateQuickBooks(ByVal _ItemFixedAsset As ItemFixedAsset,
                                     Optional _ItemFixedAssetList As List(Of ItemFixedAsset) = Nothing) As List(Of ItemFixedAsset)
        Try
            If gConnected = False Then
                RaiseEvent ErrorEvent(TableNameQB & " table: Error: No QuickBooks connection was found")
                Return New List(Of ItemFixedAsset)
            End If
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of ItemFixedAsset)
            End If

            Dim tempQBItemFixedAssetList As New List(Of ItemFixedAsset)

            Dim requestID As Integer = 1
            Dim tempItemFixedAssetList As New List(Of ItemFixedAsset)
            ' Copying the caller's list keeps the Add of _ItemFixedAsset below from changing the
            ' caller's own list.
            If Not IsNothing(_ItemFixedAssetList) Then
                tempItemFixedAssetList = New List(Of ItemFixedAsset)(_ItemFixedAssetList)
            End If

            If Not IsNothing(_ItemFixedAsset) Then
                tempItemFixedAssetList.Add(_ItemFixedAsset)
            End If

            ' Each record has its own Try, so an exception on one record is logged and the loop
            ' moves on to the next.
            For Each tempItemFixedAsset As ItemFixedAsset In tempItemFixedAssetList
                Try
                    ' These globals are cleared for each record so that a previous record's
                    ' response or error is not read as this one's result.
                    gError = ""
                    gResponse = ""
                    gResponseQBError = ""
                    ' UserData is saved here and written onto the returned record afterwards so
                    ' the caller can match outputs to inputs.
                    gUserData = tempItemFixedAsset.UserData
                    Dim qbItemFixedAsset As New List(Of ItemFixedAsset)  'QB version of object
                    ' A cancel partway through returns an empty list, dropping records that were
                    ' already sent to QuickBooks in this call.
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Return New List(Of ItemFixedAsset)
                    End If
                    ' Operation is compared in lower case, so "Delete" and "DELETE" both match; a
                    ' delete is not checked here and adds nothing to the result list.
                    If LCase(tempItemFixedAsset.Operation) = "delete" Then ' check operation type
                        DeleteListRecordFromQB(tempItemFixedAsset.ListID, TableNameQB)
                        ' requestID goes up by exactly one on every path through the loop, so
                        ' records are numbered 1, 2, 3 in processing order; the third record gets
                        ' 3.
                        requestID += 1
                    Else
                        If LCase(tempItemFixedAsset.Operation) = "add" Then
                            AddSetRecords(tempItemFixedAsset, requestID)
                        End If
                        If LCase(tempItemFixedAsset.Operation) = "update" Then
                            UpdateRecords(tempItemFixedAsset, requestID)
                        End If

                        ' An Operation that is neither add nor update leaves gResponse empty and
                        ' both error texts empty, so the record is skipped without a NewError
                        ' entry; the same happens when AddSetRecords rejects a record in
                        ' validation, which it has already logged.
                        If gResponse = "" Or gResponseQBError <> "" Or gStatusCode <> "0" Then
                            If gResponse <> "" Or gResponseQBError <> "" Then NewError(TableNameQB, "UpdateQuickBooks", gResponseQBError, tempItemFixedAsset.ListID, errorList)
                            requestID = requestID + 1
                            Continue For
                        End If

                        ' The add and update flags tell the walk which response type to read.
                        If gStatusSeverity <> "Error" And gResponse <> "" Then
                            Call Me.WalkItemFixedAssetQueryRs(qbItemFixedAsset, gResponse, LCase(tempItemFixedAsset.Operation) = "add", LCase(tempItemFixedAsset.Operation) = "update")
                            ' When UpdateCustomFields returns True, a second request is sent by
                            ' the ListID of the record QuickBooks returned, and its response
                            ' replaces the parsed record.
                            If Me.UpdateCustomFields(tempItemFixedAsset, qbItemFixedAsset.First) = True Then
                                'at this point, need to send a ItemFixedAssetModRq to updated Fields
                                Module_SDKCore.SendRequestToQB_ListID(TableNameQB,
                                                                   Enumerations.qbTableName.ItemFixedAsset,
                                                                   qbItemFixedAsset.First.ListID)
                                ' If this second request fails, the record is logged under the
                                ' returned ListID and left out of the result, even though the add
                                ' or update itself succeeded.
                                If gResponse = "" Or gResponseQBError <> "" Or gStatusCode <> "0" Then
                                    Call NewError(TableNameQB, "UpdateQuickBooks", gResponseQBError, qbItemFixedAsset.First.ListID, errorList)
                                    requestID = requestID + 1
                                    Continue For
                                End If
                                If gStatusSeverity <> "Error" And gResponse <> "" Then
                                    ' The list is cleared before walking again so that First picks
                                    ' up the record from the second response.
                                    qbItemFixedAsset.Clear() : Call Me.WalkItemFixedAssetQueryRs(qbItemFixedAsset, gResponse, False, False)
                                End If
                            End If
                            ' First throws when the walk produced no records; the per-record Catch
                            ' then logs it and the record is left out of the result.
                            qbItemFixedAsset.First.UserData = gUserData
                            tempQBItemFixedAssetList.Add(qbItemFixedAsset.First)
                        End If
                        requestID += 1
                    End If

                Catch ex As Exception
                    Call NewError(TableNameQB, "UpdateQuickBooks", ex.Message, tempItemFixedAsset.ListID, errorList)
                    requestID += 1
                End Try
            Next
            ' Holds only the successfully added or updated records, in the order they were
            ' processed.
            Return tempQBItemFixedAssetList
        Catch ex As Exception
            ' Reached only for errors outside the per-record loop, so the ListID passed to
            ' NewError is empty.
            Call NewError(TableNameQB, "UpdateQuickBooks", ex.Message, "", errorList)
            RaiseEvent ErrorEvent(TableNameQB & " table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of ItemFixedAsset)
        End Try
    End Function 'UpdateQuickBooks


    ''' <summary>
    ''' Validates the record, writes header, body and footer into the shared gXmlBuilder, sends it
    ''' and reads the status into the globals. The caller reads gResponse and gResponseQBError
    ''' afterwards, so a validation failure leaves gResponse empty and logs here, while a body-build
    ''' failure sets gResponseQBError for the caller to log.
    ''' </summary>
    Private Sub AddSetRecords(ByVal _tempItemFixedAsset As ItemFixedAsset, ByVal _requestID As Integer)
        Try
            Dim ErrMsg As String = ""
            ErrMsg = _tempItemFixedAsset.CheckBeforeSend_AddRq()
            If ErrMsg = "" Then
                ' The header must be written before BuildXml_AddRq adds the body, and the footer
                ' must close it before sending, because all three write into gXmlBuilder.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)

                ErrMsg = _tempItemFixedAsset.BuildXml_AddRq()
                If ErrMsg <> "" Then
                    ' Leaving gResponse empty and setting gResponseQBError makes the caller record
                    ' this as a QuickBooks error and skip the record.
                    gResponseQBError = ErrMsg
                    Exit Sub
                End If

                Call BuildXmlTableFooterAddRq(TableNameQB)

                gResponse = gXmlBuilder.NewSendRequest
                ' Sets gStatusCode, gStatusSeverity and gStatusMessage from the add response,
                ' which the caller then tests.
                Call GetAttributesFromAddRs(TableNameQB)
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
            Else
                Call NewError(TableNameQB, "AddRecords", ErrMsg, _tempItemFixedAsset.ListID, errorList)
            End If

        Catch ex As Exception
            ' An exception here is only logged; the caller then sees whatever gResponse holds at
            ' that point.
            Call NewError(TableNameQB, "AddRecords", ex.Message, _tempItemFixedAsset.ListID, errorList)
        End Try
    End Sub

End Class
