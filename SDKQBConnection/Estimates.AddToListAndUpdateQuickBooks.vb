' Builds Estimate records locally and pushes them to QuickBooks as add, modify or delete requests,
' then reads each response back into Estimate objects; it also starts a paged query that returns
' Estimates in a queue. AddToEstimateList only fills an Estimate and appends it to estimateList,
' while UpdateQuickBooks walks a list and sends each item through AddSetRecords, UpdateRecords or
' DeleteTxnRecordFromQB according to its Operation text. These helpers talk to the caller only
' through shared globals (gResponse, gResponseQBError, gStatusCode, gStatusSeverity,
' gStatusMessage), so each must run right after its request is sent and before the next one. After
' a successful add or update, UpdateCustomFields writes the fifteen custom fields as DataExt
' requests and the record is fetched again by TxnID. Errors are gathered into errorList through
' NewError instead of being thrown.
Imports Enumerations
Partial Public Class Estimates

#Region "Create Estimate"

    ''' <summary>
    '''  Creates an instance of an Estimate, check for required variables and add to the estimateList
    ''' </summary>
    ''' <param name="_TxnID"></param>
    ''' <returns>Return an Estimate with all of its values which have beene added</returns>
    '''<remarks>Any property of Add to Estimate can be passed in, only the Add to QuickBooks application requirements have to be met</remarks>
    Public Function AddToEstimateList(_TxnID As String _
   , _CustomerRef_ListID As String _
   , _CustomerRef_FullName As String _
   , Optional _TimeCreated As String = "" _
   , Optional _TimeModified As String = "" _
   , Optional _EditSequence As String = "" _
   , Optional _TxnNumber As String = "" _
   , Optional _ClassRef_ListID As String = "" _
   , Optional _ClassRef_FullName As String = "" _
   , Optional _TemplateRef_ListID As String = "" _
   , Optional _TemplateRef_FullName As String = "" _
   , Optional _TxnDate As String = "" _
   , Optional _RefNumber As String = "" _
   , Optional _BillAddress_Addr1 As String = "" _
   , Optional _BillAddress_Addr2 As String = "" _
   , Optional _BillAddress_Addr3 As String = "" _
   , Optional _BillAddress_Addr4 As String = "" _
   , Optional _BillAddress_Addr5 As String = "" _
   , Optional _BillAddress_City As String = "" _
   , Optional _BillAddress_State As String = "" _
   , Optional _BillAddress_PostalCode As String = "" _
   , Optional _BillAddress_Country As String = "" _
   , Optional _BillAddress_Note As String = "" _
   , Optional _ShipAddress_Addr1 As String = "" _
   , Optional _ShipAddress_Addr2 As String = "" _
   , Optional _ShipAddress_Addr3 As String = "" _
   , Optional _ShipAddress_Addr4 As String = "" _
   , Optional _ShipAddress_Addr5 As String = "" _
   , Optional _ShipAddress_City As String = "" _
   , Optional _ShipAddress_State As String = "" _
   , Optional _ShipAddress_PostalCode As String = "" _
   , Optional _ShipAddress_Country As String = "" _
   , Optional _ShipAddress_Note As String = "" _
   , Optional _IsActive As String = "" _
   , Optional _PONumber As String = "" _
   , Optional _TermsRef_ListID As String = "" _
   , Optional _TermsRef_FullName As String = "" _
   , Optional _DueDate As String = "" _
   , Optional _SalesRepRef_ListID As String = "" _
   , Optional _SalesRepRef_FullName As String = "" _
   , Optional _FOB As String = "" _
   , Optional _Subtotal As String = "" _
   , Optional _ItemSalesTaxRef_ListID As String = "" _
   , Optional _ItemSalesTaxRef_FullName As String = "" _
   , Optional _SalesTaxPercentage As String = "" _
   , Optional _SalesTaxTotal As String = "" _
   , Optional _TotalAmount As String = "" _
   , Optional _CurrencyRef_ListID As String = "" _
   , Optional _CurrencyRef_FullName As String = "" _
   , Optional _ExchangeRate As String = "" _
   , Optional _TotalAmountInHomeCurrency As String = "" _
   , Optional _Memo As String = "" _
   , Optional _CustomerMsgRef_ListID As String = "" _
   , Optional _CustomerMsgRef_FullName As String = "" _
   , Optional _IsToBeEmailed As String = "" _
   , Optional _IsTaxIncluded As String = "" _
   , Optional _CustSalesTaxCodeRef_ListID As String = "" _
   , Optional _CustSalesTaxCodeRef_FullName As String = "" _
   , Optional _Other As String = "" _
   , Optional _CustomField1 As String = "" _
   , Optional _CustomField2 As String = "" _
   , Optional _CustomField3 As String = "" _
   , Optional _CustomField4 As String = "" _
   , Optional _CustomField5 As String = "" _
   , Optional _CustomField6 As String = "" _
   , Optional _CustomField7 As String = "" _
   , Optional _CustomField8 As String = "" _
   , Optional _CustomField9 As String = "" _
   , Optional _CustomField10 As String = "" _
   , Optional _CustomField11 As String = "" _
   , Optional _CustomField12 As String = "" _
   , Optional _CustomField13 As String = "" _
   , Optional _CustomField14 As String = "" _
   , Optional _CustomField15 As String = "" _
   , Optional _ExternalGUID As String = "" _
   , Optional _UserData As String = "" _
   , Optional _Operation As String = "" _
   , Optional ByRef errorMsg As String = "") As Estimate
        Try
        ' No field is checked here; every argument, including the empty-string defaults, is copied
        ' unchanged onto the new Estimate.
        Dim tempEstimate As New Estimate

        With tempEstimate
            .TxnID = _TxnID
            .CustomerRef_ListID = _CustomerRef_ListID
            .CustomerRef_FullName = _CustomerRef_FullName
            .TimeCreated = _TimeCreated
            .TimeModified = _TimeModified
            .EditSequence = _EditSequence
            .TxnNumber = _TxnNumber
            .ClassRef_ListID = _ClassRef_ListID
            .ClassRef_FullName = _ClassRef_FullName
            .TemplateRef_ListID = _TemplateRef_ListID
            .TemplateRef_FullName = _TemplateRef_FullName
            .TxnDate = _TxnDate
            .RefNumber = _RefNumber
            .BillAddress_Addr1 = _BillAddress_Addr1
            .BillAddress_Addr2 = _BillAddress_Addr2
            .BillAddress_Addr3 = _BillAddress_Addr3
            .BillAddress_Addr4 = _BillAddress_Addr4
            .BillAddress_Addr5 = _BillAddress_Addr5
            .BillAddress_City = _BillAddress_City
            .BillAddress_State = _BillAddress_State
            .BillAddress_PostalCode = _BillAddress_PostalCode
            .BillAddress_Country = _BillAddress_Country
            .BillAddress_Note = _BillAddress_Note
            .ShipAddress_Addr1 = _ShipAddress_Addr1
            .ShipAddress_Addr2 = _ShipAddress_Addr2
            .ShipAddress_Addr3 = _ShipAddress_Addr3
            .ShipAddress_Addr4 = _ShipAddress_Addr4
            .ShipAddress_Addr5 = _ShipAddress_Addr5
            .ShipAddress_City = _ShipAddress_City
            .ShipAddress_State = _ShipAddress_State
            .ShipAddress_PostalCode = _ShipAddress_PostalCode
            .ShipAddress_Country = _ShipAddress_Country
            .ShipAddress_Note = _ShipAddress_Note
            .IsActive = _IsActive
            .PONumber = _PONumber
            .TermsRef_ListID = _TermsRef_ListID
            .TermsRef_FullName = _TermsRef_FullName
            .DueDate = _DueDate
            .SalesRepRef_ListID = _SalesRepRef_ListID
            .SalesRepRef_FullName = _SalesRepRef_FullName
            .FOB = _FOB
            .Subtotal = _Subtotal
            .ItemSalesTaxRef_ListID = _ItemSalesTaxRef_ListID
            .ItemSalesTaxRef_FullName = _ItemSalesTaxRef_FullName
            .SalesTaxPercentage = _SalesTaxPercentage
            .SalesTaxTotal = _SalesTaxTotal
            .TotalAmount = _TotalAmount
            .CurrencyRef_ListID = _CurrencyRef_ListID
            .CurrencyRef_FullName = _CurrencyRef_FullName
            .ExchangeRate = _ExchangeRate
            .TotalAmountInHomeCurrency = _TotalAmountInHomeCurrency
            .Memo = _Memo
            .CustomerMsgRef_ListID = _CustomerMsgRef_ListID
            .CustomerMsgRef_FullName = _CustomerMsgRef_FullName
            .IsToBeEmailed = _IsToBeEmailed
            .IsTaxIncluded = _IsTaxIncluded
            .CustSalesTaxCodeRef_ListID = _CustSalesTaxCodeRef_ListID
            .CustSalesTaxCodeRef_FullName = _CustSalesTaxCodeRef_FullName
            .Other = _Other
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
        ' The same object that is appended to estimateList is returned, so the caller gets back
        ' exactly the values it passed in.
        estimateList.Add(tempEstimate)
        Return tempEstimate

        Catch ex As Exception
            ' On any exception the error is reported through ErrorEvent and a blank Estimate is
            ' returned that was never added to estimateList.
            RaiseEvent ErrorEvent("Estimate table. ErrorExceptionMessage: " & ex.Message)
            Return New Estimate
        End Try
    End Function
#End Region

#Region "Update QuickBooks"
    ''' <summary>
    ''' Updates QuickBooks with a new item. A new Txn number has to be specified and and the edit sequence matches what is in QuickBooks.
    ''' </summary>
    ''' <param name="_Estimate">The object will all of its properties which has to be filled out.</param>
    ''' <param name="_EstimateList">A list of Estimate. Must be set to Nothing if not used.</param>
    ''' <returns>A list of Estimate with any new TxnID and EditSequence filled in from QuickBooks. </returns>
    ''' <remarks></remarks>
    Public Function UpdateQuickBooks(ByVal _Estimate As Estimate, Optional ByVal _EstimateList As List(Of Estimate) = Nothing) As List(Of Estimate)
        Try
            ' The connection check comes before any shared state is touched, so a missing
            ' connection returns an empty list and records nothing in errorList.
            If Not gConnected Then
                RaiseEvent ErrorEvent("Estimate table: Error: No QuickBooks connection was found")
                Return New List(Of Estimate)
            End If

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Estimate)
            End If

            ' tempEstimateList gathers only the parsed QuickBooks responses that are returned to
            ' the caller; index is the request ID, starting at 1 and raised once per item on every
            ' path.
            Dim tempEstimateList As New List(Of Estimate)
            Dim index As Integer = 1

            Dim tempList As New List(Of Estimate)

            ' Copying the caller's list means adding _Estimate below never changes the list the
            ' caller passed in; the single _Estimate is handled last, after every list item.
            If Not IsNothing(_EstimateList) Then tempList = New List(Of Estimate)(_EstimateList)
            If Not IsNothing(_Estimate) Then tempList.Add(_Estimate)

            For Each tempEstimate In tempList

                Try
                    ' These globals are cleared for each item because AddSetRecords and
                    ' UpdateRecords can exit without sending anything. A response left over from
                    ' the previous item would otherwise pass the check below and be parsed a
                    ' second time.
                    gError = ""
                    gResponse = ""
                    gResponseQBError = ""
                    ' The caller's UserData is saved here so it can be put onto the parsed
                    ' response record later.
                    gUserData = tempEstimate.UserData
                    Dim tempEstimateList2 As New List(Of Estimate)

                    ' A cancel in the middle of the loop returns an empty list, so records already
                    ' sent in this call are not reported back even though QuickBooks has them.
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return New List(Of Estimate)
                    End If

                    ' LCase makes Operation case-insensitive, so "Delete" and "DELETE" both match.
                    ' A deleted record is not re-read and adds nothing to the returned list.
                    If LCase(tempEstimate.Operation) = "delete" Then
                        DeleteTxnRecordFromQB(tempEstimate.TxnID, TableNameQB)
                        index = index + 1
                        Continue For
                    End If

                    If LCase(tempEstimate.Operation) = "add" Then
                        AddSetRecords(tempEstimate, index)
                    End If
                    If LCase(tempEstimate.Operation) = "update" Then
                        UpdateRecords(tempEstimate, index)
                    End If

                    ' An item is skipped when nothing came back, when building or QuickBooks
                    ' reported an error, or when the status code is not "0". For example, an
                    ' Operation of "" or "insert" matches neither branch, so gResponse stays empty
                    ' and the item is dropped without an error entry.
                    If gResponse = "" Or gResponseQBError <> "" Or gStatusCode <> "0" Then
                        ' An error is logged only when a response or error text exists. When
                        ' CheckBeforeSend failed, the helper has already logged it and left both
                        ' globals empty, so it is not logged twice.
                        If gResponse <> "" Or gResponseQBError <> "" Then NewError(TableNameQB, "UpdateQuickBooks", gResponseQBError, tempEstimate.TxnID, errorList)
                        index = index + 1
                        Continue For
                    End If

                    If gStatusSeverity <> "Error" And gResponse <> "" Then

                        ' The two flags are True according to whether the item was an add or an
                        ' update, so the parser reads the matching response. Calling First on an
                        ' empty result throws, and the inner Catch turns that into an error entry
                        ' for this item.
                        WalkEstimateQueryRs(tempEstimateList2, gResponse, LCase(tempEstimate.Operation) = "add", LCase(tempEstimate.Operation) = "update")

                        'First need to update the custom fields. 
                        If UpdateCustomFields(tempEstimate, tempEstimateList2.First) Then
                            ' Once a custom field request has gone out, the record is fetched
                            ' again by the TxnID that QuickBooks returned, so the returned object
                            ' shows the state after the custom field writes.
                            SendRequestToQB_TxnID(TableNameQB, qbTableName.Estimate, tempEstimateList2.First.TxnID)
                            If gResponse = "" Or gResponseQBError <> "" Or gStatusCode <> "0" Then
                                NewError(TableNameQB, "UpdateQuickBooks", gResponseQBError, tempEstimateList2.First.TxnID, errorList)
                                index = index + 1
                                Continue For
                            End If
                            ' The list is cleared before the second parse so that First is the
                            ' re-read record. If that read has an Error severity, the earlier
                            ' parse is kept.
                            If gStatusSeverity <> "Error" And gResponse <> "" Then tempEstimateList2.Clear() : WalkEstimateQueryRs(tempEstimateList2, gResponse, False, False)
                        End If
                        ' The saved UserData is put onto the parsed record so the caller can match
                        ' each result with the Estimate it sent.
                        tempEstimateList2.First.UserData = gUserData
                        tempEstimateList.Add(tempEstimateList2.First)
                    End If
                    index = index + 1
                Catch ex As Exception
                    ' An exception for one item is logged against its TxnID and the loop goes on
                    ' with the next item.
                    NewError(TableNameQB, "UpdateQuickBooks", ex.Message, tempEstimate.TxnID, errorList)
                    index = index + 1
                End Try
            Next

            ' Only adds and updates that passed every check are returned; deleted, skipped and
            ' failed items are left out.
            Return tempEstimateList
        Catch ex As Exception
            NewError(TableNameQB, "UpdateQuickBooks", ex.Message, "", errorList)
            RaiseEvent ErrorEvent("Estimate table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Estimate)
        End Try
    End Function

    ''' <summary>
    ''' Adds records to the QuickBooks request XML 
    ''' </summary>
    ''' <param name="_tempEstimate">The objet from which to use to fill out the attributes in the QuickBooks request XML</param>
    ''' <param name="_requestID">The request ID used to identify the request in QuickBooks</param>
    ''' <remarks></remarks>
    Private Sub AddSetRecords(ByVal _tempEstimate As Estimate, ByVal _requestID As Integer)
        Try
            Dim errorMessage As String = ""
            ' Validation comes first. On failure the error is logged and no request is built, so
            ' gResponse stays empty for the caller's check.
            errorMessage = _tempEstimate.CheckBeforeSend_AddRq()
            If errorMessage = "" Then
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                ' When building the XML body fails, the message is put in gResponseQBError and the
                ' request is not sent; UpdateQuickBooks then logs that message under this item's
                ' TxnID.
                Dim buildXmlDataElementsError As String = _tempEstimate.BuildXml_AddRq()
                If buildXmlDataElementsError <> "" Then
                    gResponseQBError = buildXmlDataElementsError
                    Exit Sub
                End If
                BuildXmlTableFooterAddRq(TableNameQB)
                ' The header, the data elements and the footer must be built in this order before
                ' sending. GetAttributesFromAddRs then fills the status globals from this
                ' response.
                gResponse = gXmlBuilder.NewSendRequest()
                GetAttributesFromAddRs(TableNameQB)
                ' The status values are also copied into the class's own properties so a user of
                ' the class can read the result of the last add.
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
            Else
                NewError(TableNameQB, "AddRecords", errorMessage, _tempEstimate.TxnID, errorList)
            End If
            Exit Sub
        Catch ex As Exception
            NewError(TableNameQB, "AddRecords", ex.Message, _tempEstimate.TxnID, errorList)
        End Try
    End Sub

    ''' <summary>
    ''' Update a record which already exists in QuickBooks. Since the record exists, the EditSequence has to match what is already in QuickBooks.
    ''' </summary>
    ''' <param name="_tempEstimate">The item object which has the needed values.</param>
    ''' <param name="_requestID">The number of the request ID. This is reflected in the response from QuickBooks.</param>
    ''' <remarks></remarks>
    Private Sub UpdateRecords(ByVal _tempEstimate As Estimate, ByVal _requestID As Integer)
        Try
            Dim errorMessage As String = ""
            errorMessage = _tempEstimate.CheckBeforeSend_ModRq()
            If errorMessage = "" Then
                ' Each pass rebuilds the whole modify request, so an EditSequence changed at the
                ' end of the previous pass goes into the next send.
                Do
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                    Dim buildXmlDataElementsError As String = _tempEstimate.BuildXml_ModRq()
                    If buildXmlDataElementsError <> "" Then
                        gResponseQBError = buildXmlDataElementsError
                        Exit Sub
                    End If
                    BuildXmlTableFooterModRq(TableNameQB)
                    gResponse = gXmlBuilder.NewSendRequest()
                    GetAttributesFromModRs(TableNameQB)
                    ' When the status code is 3200, the response is parsed for the record and its
                    ' EditSequence is copied onto _tempEstimate before the request is sent again.
                    ' Any other code ends the loop.
                    If gStatusCode = "3200" Then
                        Dim tempEstimateList2 As New List(Of Estimate)
                        WalkEstimateQueryRs(tempEstimateList2, gResponse, False, True)
                        _tempEstimate.EditSequence = tempEstimateList2.First.EditSequence
                        'Send the modRQ again.
                    Else
                        Exit Do
                    End If
                Loop

                ' These status properties are copied only after the loop ends, so they hold the
                ' final attempt's status and not an intermediate 3200.
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
            Else
                NewError(TableNameQB, "UpdateRecords", errorMessage, _tempEstimate.TxnID, errorList)
            End If
            Exit Sub
        Catch ex As Exception
            NewError(TableNameQB, "UpdateRecords", ex.Message, _tempEstimate.TxnID, errorList)
        End Try
    End Sub

    ''' <summary>
    ''' The update custom fields function is a special case. We do not know if the custom field was already setup in QuickBooks or not. Therefore, we have to automatically try to update it and if it already exists this
    ''' will succeed. Else, it will create a new one in QuickBooks and then we do the update again.
    ''' </summary>
    ''' <param name="_sendEstimate">The user created object where the user adds values to properties.</param>
    ''' <param name="_sentEstimate">The response values from QuickBooks.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function UpdateCustomFields(ByVal _sendEstimate As Estimate, ByVal _sentEstimate As Estimate) As Boolean
        Try
            Dim errorOccur As Boolean = False
            ' The loop below walks the shared gCustomFieldList, which the call above builds from
            ' the fifteen custom field values of the Estimate that was sent.
            CustomFieldsListMaker(_sendEstimate.CustomField1, _sendEstimate.CustomField2, _sendEstimate.CustomField3, _sendEstimate.CustomField4, _sendEstimate.CustomField5, _sendEstimate.CustomField6, _sendEstimate.CustomField7, _sendEstimate.CustomField8, _sendEstimate.CustomField9, _sendEstimate.CustomField10, _sendEstimate.CustomField11, _sendEstimate.CustomField12, _sendEstimate.CustomField13, _sendEstimate.CustomField14, _sendEstimate.CustomField15)
            Dim index As Integer = 0
            For Each myCustomField In gCustomFieldList
                Try
                    ' index is the request ID for each DataExt request and starts at 0 here,
                    ' unlike the caller's counter.
                    BuildXmlTableHeaderModRq("DataExt", index)
                    ' The TxnID comes from the parsed response because an added Estimate gets its
                    ' TxnID from QuickBooks. When BuildDataExtMod returns False, nothing is sent
                    ' for that field and index is not raised.
                    If Not BuildDataExtMod(myCustomField, TableNameQB, _sentEstimate.TxnID, "", "", "", "", "") Then Continue For
                    BuildXmlTableFooterModRq("DataExt")
                    gResponse = gXmlBuilder.NewSendRequest()
                    GetAttributesFromModRs("DataExt")
                    ' A failed custom field write is logged but does not stop the remaining fields
                    ' from being sent.
                    If gStatusSeverity = "Error" Then
                        NewError(TableNameQB, "UpdateCustomFields", gStatusMessage, _sendEstimate.TxnID, errorList)
                    End If
                    ' This flag is set for every field whose request was sent, whether it
                    ' succeeded or not, and it is what makes the caller re-read the record.
                    errorOccur = True
                    index = index + 1
                Catch ex As Exception
                    NewError(TableNameQB, "UpdateCustomFields", ex.Message, _sentEstimate.TxnID, errorList)
                    index = index + 1
                End Try
            Next
            ' The result is True once at least one DataExt request was sent and False when every
            ' field was skipped or the list was empty.
            Return errorOccur
        Catch ex As Exception
            NewError(TableNameQB, "UpdateCustomFields", ex.Message, _sendEstimate.TxnID, errorList)
            Return False
        End Try
    End Function


#End Region

#Region "Query Estimate with ListID and/or TxnID, AccountRef and CustomField specified. Other elements can be pulled out"
    ''' <summary>
    ''' Initiates a query to get selected data from Estimate. 
    ''' </summary>
    ''' <param name="MaxReturnedPerRequest"></param>
    ''' <param name="errorMsg"></param>
    ''' <param name="TotalRecordNumber"></param>
    ''' <param name="ReturnedRecordNumber"></param>
    ''' <param name="RemainingRecordNumber"></param>
    ''' <returns>The TxnID and EditSequence number will be used</returns>
    '''<remarks>The QueryEstimate function will query QuickBooks for Estimate related information
    ''' </remarks>
    Public Function StartRecordAndDataBlock(ByVal MaxReturnedPerRequest As Integer _
                            , Optional ByRef errorMsg As String = "" _
                            , Optional ByRef TotalRecordNumber As Integer = 0 _
                            , Optional ByRef ReturnedRecordNumber As Integer = 0 _
                            , Optional ByRef RemainingRecordNumber As Integer = 0) As Queue(Of Estimate)
        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Estimate table: Error: No QuickBooks connection was found")
                Return New Queue(Of Estimate)
            End If

            Dim returnEstimateList As New List(Of Estimate)
            Dim returnEstimateBuffer As New Queue(Of Estimate)
            ' The page size is stored on the shared task before the query starts, so it limits how
            ' many records the first block returns.
            gTask.AmountRecordsPerQuery = MaxReturnedPerRequest
            RaiseEvent StatusEvent("Querying QuickBooks")

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New Queue(Of Estimate)
            End If
            ' GetRecordAndDataStart starts the query and leaves the first block in gResponse and
            ' its counts in gRetCount and gIteratorRemainingCount.
            GetRecordAndDataStart(TableNameQB, qbTableName.Estimate, True, "")
            ' The total is the records returned plus those still remaining. For example, 100
            ' returned and 250 remaining gives 350. Integer.Parse throws on an empty or
            ' non-numeric count, and the Catch below reports that.
            gtotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)

            TotalRecordNumber = gtotalRecord
            RemainingRecordNumber = Integer.Parse(gIteratorRemainingCount)
            Me.mRecordCount = Integer.Parse(gRetCount)
            ReturnedRecordNumber = Me.mRecordCount

            If gCancel Then
                RaiseEvent CancelEvent()
                Return New Queue(Of Estimate)
            End If
            ' The parsed records are queued in the order the parser returns them, so the caller
            ' takes them out first-in, first-out.
            WalkEstimateQueryRs(returnEstimateList, gResponse, False, False)
            For Each myItem In returnEstimateList
                returnEstimateBuffer.Enqueue(myItem)
            Next
            Return returnEstimateBuffer
        Catch ex As Exception
            ' errorMsg is set as well as the event being raised, so a caller that passed errorMsg
            ' ByRef sees the failure without handling ErrorEvent.
            errorMsg = "Estimate table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("Estimate table. ErrorExceptionMessage: " & ex.Message)
            Return New Queue(Of Estimate)
        End Try
    End Function

#End Region

End Class
