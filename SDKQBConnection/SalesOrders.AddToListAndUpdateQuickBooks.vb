' Builds SalesOrder records, pushes them to QuickBooks as add, modify or delete requests, and
' starts paged sales-order queries, all through shared module-level state. UpdateQuickBooks is the
' driver: for each record it clears the shared response globals, sends the request through
' AddSetRecords, UpdateRecords or DeleteTxnRecordFromQB, and then reads gResponse,
' gResponseQBError, gStatusCode and gStatusSeverity to decide whether to parse the reply or log an
' error. AddSetRecords and UpdateRecords must build the XML header, then the record body, then the
' footer before sending, because they all write into the same gXmlBuilder. StartRecordAndDataBlock
' sets the page size on gTask, starts a query, derives record counts from the returned counters
' and hands back the parsed records as a queue.
#Region "Imports"
Imports Enumerations
Imports SDKQBConnection.Module_SDKCore
#End Region

Partial Public Class SalesOrders

#Region "Public TableFields Declarations"


#End Region

#Region "Public Constants"
#End Region

#Region "Private Variable Declarations"
    'Record Number information

#End Region

#Region "Public Events"
#End Region

#Region "Private Variable Declarations"
#End Region

#Region "Public Classes"

#Region "Public Add To ObjectList"
    ''' <summary>
    ''' Copies every argument into a new SalesOrder, appends it to the class's salesOrderList and
    ''' returns that same instance, so repeated calls build up a batch that can later be passed to
    ''' UpdateQuickBooks. Only the transaction ID and the customer reference pair must be given;
    ''' every other field defaults to an empty string.
    ''' </summary>
    Public Function AddToSalesOrderList(ByVal _TxnID As String, ByVal _CustomerRef_ListID As String, ByVal _CustomerRef_FullName As String, Optional ByVal _TimeCreated As String = "", Optional ByVal _TimeModified As String = "", Optional ByVal _EditSequence As String = "", Optional ByVal _TxnNumber As String = "", Optional ByVal _ClassRef_ListID As String = "", Optional ByVal _ClassRef_FullName As String = "", Optional ByVal _TemplateRef_ListID As String = "", Optional ByVal _TemplateRef_FullName As String = "", Optional ByVal _TxnDate As String = "", Optional ByVal _RefNumber As String = "", Optional ByVal _BillAddress_Addr1 As String = "", Optional ByVal _BillAddress_Addr2 As String = "", Optional ByVal _BillAddress_Addr3 As String = "", Optional ByVal _BillAddress_Addr4 As String = "", Optional ByVal _BillAddress_Addr5 As String = "", Optional ByVal _BillAddress_City As String = "", Optional ByVal _BillAddress_State As String = "", Optional ByVal _BillAddress_PostalCode As String = "", Optional ByVal _BillAddress_Country As String = "", Optional ByVal _BillAddress_Note As String = "", Optional ByVal _ShipAddress_Addr1 As String = "", Optional ByVal _ShipAddress_Addr2 As String = "", Optional ByVal _ShipAddress_Addr3 As String = "", Optional ByVal _ShipAddress_Addr4 As String = "", Optional ByVal _ShipAddress_Addr5 As String = "", Optional ByVal _ShipAddress_City As String = "", Optional ByVal _ShipAddress_State As String = "", Optional ByVal _ShipAddress_PostalCode As String = "", Optional ByVal _ShipAddress_Country As String = "", Optional ByVal _ShipAddress_Note As String = "", Optional ByVal _PONumber As String = "", Optional ByVal _TermsRef_ListID As String = "", Optional ByVal _TermsRef_FullName As String = "", Optional ByVal _DueDate As String = "", Optional ByVal _SalesRepRef_ListID As String = "", Optional ByVal _SalesRepRef_FullName As String = "", Optional ByVal _FOB As String = "", Optional ByVal _ShipDate As String = "", Optional ByVal _ShipMethodRef_ListID As String = "", Optional ByVal _ShipMethodRef_FullName As String = "", Optional ByVal _Subtotal As String = "", Optional ByVal _ItemSalesTaxRef_ListID As String = "", Optional ByVal _ItemSalesTaxRef_FullName As String = "", Optional ByVal _SalesTaxPercentage As String = "", Optional ByVal _SalesTaxTotal As String = "", Optional ByVal _TotalAmount As String = "", Optional ByVal _CurrencyRef_ListID As String = "", Optional ByVal _CurrencyRef_FullName As String = "", Optional ByVal _ExchangeRate As String = "", Optional ByVal _TotalAmountInHomeCurrency As String = "", Optional ByVal _IsManuallyClosed As String = "", Optional ByVal _IsFullyInvoiced As String = "", Optional ByVal _Memo As String = "", Optional ByVal _CustomerMsgRef_ListID As String = "", Optional ByVal _CustomerMsgRef_FullName As String = "", Optional ByVal _IsToBePrinted As String = "", Optional ByVal _IsToBeEmailed As String = "", Optional ByVal _IsTaxIncluded As String = "", Optional ByVal _CustSalesTaxCodeRef_ListID As String = "", Optional ByVal _CustSalesTaxCodeRef_FullName As String = "", Optional ByVal _Other As String = "", Optional ByVal _CustomField1 As String = "", Optional ByVal _CustomField2 As String = "", Optional ByVal _CustomField3 As String = "", Optional ByVal _CustomField4 As String = "", Optional ByVal _CustomField5 As String = "", Optional ByVal _CustomField6 As String = "", Optional ByVal _CustomField7 As String = "", Optional ByVal _CustomField8 As String = "", Optional ByVal _CustomField9 As String = "", Optional ByVal _CustomField10 As String = "", Optional ByVal _CustomField11 As String = "", Optional ByVal _CustomField12 As String = "", Optional ByVal _CustomField13 As String = "", Optional ByVal _CustomField14 As String = "", Optional ByVal _CustomField15 As String = "", Optional ByVal _ExternalGUID As String = "", Optional ByVal _UserData As String = "", Optional ByVal _Operation As String = "", Optional ByRef errorMsg As String = "") As SalesOrder

        Try
            Dim tSalesOrder As New SalesOrder
            With tSalesOrder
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
                .PONumber = _PONumber
                .TermsRef_ListID = _TermsRef_ListID
                .TermsRef_FullName = _TermsRef_FullName
                .DueDate = _DueDate
                .SalesRepRef_ListID = _SalesRepRef_ListID
                .SalesRepRef_FullName = _SalesRepRef_FullName
                .FOB = _FOB
                .ShipDate = _ShipDate
                .ShipMethodRef_ListID = _ShipMethodRef_ListID
                .ShipMethodRef_FullName = _ShipMethodRef_FullName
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
                .IsManuallyClosed = _IsManuallyClosed
                .IsFullyInvoiced = _IsFullyInvoiced
                .Memo = _Memo
                .CustomerMsgRef_ListID = _CustomerMsgRef_ListID
                .CustomerMsgRef_FullName = _CustomerMsgRef_FullName
                .IsToBePrinted = _IsToBePrinted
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
                ' Operation decides what UpdateQuickBooks does with this record: "add", "update"
                ' or "delete", in any letter case; any other value sends nothing.
                .Operation = _Operation

            End With

            ' The record is appended only after all fields are set, so a failure part way through
            ' the assignments never leaves a half-filled entry in the list.
            salesOrderList.Add(tSalesOrder)

            Return tSalesOrder
        Catch ex As Exception
            ' On failure the caller still gets a non-null, blank SalesOrder that was not added to
            ' the list, so a null check cannot detect the error; the ErrorEvent is the only
            ' signal.
            RaiseEvent ErrorEvent("SalesOrder table. ErrorExceptionMessage: " & ex.Message)
            Return New SalesOrder()
        End Try
    End Function
#End Region

#Region "Public Update QuickBooks"
    ''' <summary>
    ''' Merges the optional list and the optional single record into one send list, with the list's
    ''' records first and the single record last, and processes them in that order. It returns only
    ''' the records parsed back from successful add or update replies. Per-record failures go to
    ''' errorList and do not stop the remaining records.
    ''' </summary>
    Public Function UpdateQuickBooks(_SalesOrder As SalesOrder, Optional _SalesOrderList As List(Of SalesOrder) = Nothing) As List(Of SalesOrder)

        Try
            ' Without a connection nothing is sent and the caller gets an empty list rather than
            ' Nothing.
            If Not gConnected Then
                RaiseEvent ErrorEvent("SalesOrder table: Error: No QuickBooks connection was found")
                Return New List(Of SalesOrder)()
            End If

            'Check for user cancelling
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of SalesOrder)()
            End If

            Dim tSalesOrderList As New List(Of SalesOrder)
            ' Request ID passed to the XML header; it is incremented exactly once per record on
            ' every path (delete, normal, exception), so it equals the record's 1-based position
            ' in the send list. For example, a list of two plus a single record gives IDs 1, 2 and
            ' 3.
            Dim numErrorTxnIDs = 1

            'Add or Update using the List sent
            Dim tempSendList As New List(Of SalesOrder)
            ' A new list is built from the caller's list, so adding _SalesOrder below does not
            ' change the list the caller passed in.
            If Not IsNothing(_SalesOrderList) Then tempSendList = New List(Of SalesOrder)(_SalesOrderList)

            'Add individual record
            If Not IsNothing(_SalesOrder) Then tempSendList.Add(_SalesOrder)

            For Each tempSalesOrder In tempSendList
                Try
                    ' Clearing these globals before each record stops the previous record's reply
                    ' or error from being read as this record's result; gUserData is saved so it
                    ' can be put back on the parsed copy afterwards.
                    gError = ""
                    gResponse = ""
                    gResponseQBError = ""
                    gUserData = tempSalesOrder.UserData

                    'Check for user cancelling
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        ' Cancelling part way through returns an empty list, so results already
                        ' collected for earlier records, which were already sent, are not returned
                        ' to the caller.
                        Return New List(Of SalesOrder)()
                    End If


                    'Build and do a Delete Query request if the Delete flag is set to true
                    If LCase(tempSalesOrder.Operation) = "delete" Then
                        ' Deletes are handled entirely by DeleteTxnRecordFromQB; the Continue
                        ' skips the response walk, so deleted records never appear in the returned
                        ' list.
                        DeleteTxnRecordFromQB(tempSalesOrder.TxnID, TableNameQB)
                        numErrorTxnIDs += 1
                        Continue For
                    End If

                    'Do an AddRq if it is a new record
                    If LCase(tempSalesOrder.Operation) = "add" Then
                        ' AddSetRecords and UpdateRecords report only through globals: gResponse
                        ' for the raw reply, gResponseQBError for XML build failures, and
                        ' gStatusCode/gStatusSeverity for QuickBooks status.
                        AddSetRecords(tempSalesOrder, numErrorTxnIDs)
                    End If


                    'do an ModRq if it is an update record
                    If LCase(tempSalesOrder.Operation) = "update" Then
                        UpdateRecords(tempSalesOrder, numErrorTxnIDs)
                    End If

                    'Walk through the response
                    If gResponse <> "" And gResponseQBError = "" And gStatusCode = "0" Then
                        If gStatusSeverity <> "Error" And gResponse <> "" Then
                            ' The walk appends the parsed record(s) to tSalesOrderList, and the
                            ' flags tell it whether this was an add or an update reply. The last
                            ' entry is then taken to be this record's result and gets its UserData
                            ' back, because that value is carried in gUserData and not in
                            ' QuickBooks.
                            WalkSalesOrderQueryRs(tSalesOrderList, gResponse, LCase(tempSalesOrder.Operation) = "add", LCase(tempSalesOrder.Operation) = "update")
                            'Return the last added record with the update ID of the record inserted into QB
                            tSalesOrderList(tSalesOrderList.Count - 1).UserData = gUserData
                        End If
                    ElseIf gResponse <> "" Or gResponseQBError <> "" Then
                        ' Reached when a reply or an XML build error exists but status is not "0";
                        ' the error is keyed by this record's TxnID.
                        NewError(TableNameQB, "UpdateQuickBooks", gResponseQBError, tempSalesOrder.TxnID, errorList)
                    End If

                    ' Counter step for the normal path; the delete path and the Catch below each
                    ' do their own increment, so the count stays one per record.
                    numErrorTxnIDs += 1

                Catch ex As Exception
                    ' An exception for one record is logged, and the loop moves on to the next
                    ' record.
                    NewError(TableNameQB, "UpdateQuickBooks", ex.Message, tempSalesOrder.TxnID, errorList)
                    numErrorTxnIDs += 1
                End Try

            Next

            Return tSalesOrderList

        Catch ex As Exception
            ' Only failures outside the per-record Try reach here, such as copying the input list;
            ' these are both logged and raised as an event.
            NewError(TableNameQB, "UpdateQuickBooks", ex.Message, "", errorList)
            RaiseEvent ErrorEvent("SalesOrder table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of SalesOrder)()
        End Try

    End Function

    ''' <summary>
    ''' Sends one add request. The record first validates itself; if that fails, the reason is
    ''' logged and nothing is sent, leaving gResponse empty. Otherwise it builds header, body and
    ''' footer into gXmlBuilder in that order, sends the request, and parses the reply attributes
    ''' into the status globals.
    ''' </summary>
    Private Sub AddSetRecords(_tempSalesOrder As SalesOrder, _requestID As Integer)
        Try

            Dim tempError As String = ""

            'Check to see if the required fields are filled in
            tempError = _tempSalesOrder.CheckBeforeSend_AddRq()

            'Send to quickbooks if the required fields are filled in
            If tempError = "" Then
                'Send an Add (AddRq) request to QuickBooks
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)

                'build the inside record with the populated values
                Dim tempXmlError As String = _tempSalesOrder.BuildXml_AddRq()
                ' Leaving before the footer and the send means no request goes out.
                ' gResponseQBError being non-empty then makes UpdateQuickBooks log this message
                ' against the record.
                If tempXmlError <> "" Then
                    'Set the AddRq error response to a public variable to pass back to the client
                    gResponseQBError = tempXmlError
                    Exit Sub
                End If

                'Set the end tags for the table
                BuildXmlTableFooterAddRq(TableNameQB)

                'Send the request to QuickBooks and get a response back
                gResponse = gXmlBuilder.NewSendRequest()

                'Get the Rs parameters from the Response back from QuickBooks
                GetAttributesFromAddRs(TableNameQB)

                'Pass the QuickBooks Status information back to the client
                StatusCode = gStatusCode
                ' The status is copied from the globals into this object's properties so a client
                ' holding this SalesOrders instance can read the last QuickBooks result.
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

            Else
                NewError(TableNameQB, "AddRecords", tempError, _tempSalesOrder.TxnID, errorList)
            End If

        Catch ex As Exception
            NewError(TableNameQB, "AddRecords", ex.Message, _tempSalesOrder.TxnID, errorList)
        End Try

    End Sub

    ''' <summary>
    ''' Sends one modify request, resending it in a loop while QuickBooks answers with status
    ''' "3200". Validation failure and XML build failure behave as in AddSetRecords.
    ''' </summary>
    Private Sub UpdateRecords(_tempSalesOrder As SalesOrder, _requestID As Integer)
        Try


            Dim tempError As String = ""

            'Check to see if the required fields are filled in
            tempError = _tempSalesOrder.CheckBeforeSend_ModRq()

            'Send to quickbooks if the required fields are filled in
            If tempError = "" Then
                'Send an Mod (ModRq) request to QuickBooks
                Do
                    ' The header and body are rebuilt on every pass so that a resent request
                    ' carries the EditSequence taken from the previous reply.
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)

                    'build the inside record with the populated values
                    Dim tempXmlError As String = _tempSalesOrder.BuildXml_ModRq()
                    If tempXmlError <> "" Then
                        'Set the ModRq error response to a public variable to pass back to the client
                        gResponseQBError = tempXmlError
                        Exit Sub
                    End If

                    'Set the end tags for the table
                    BuildXmlTableFooterModRq(TableNameQB)

                    'Send the request to QuickBooks and get a response back
                    gResponse = gXmlBuilder.NewSendRequest()

                    'Get the Rs parameters from the Response back from QuickBooks
                    GetAttributesFromModRs(TableNameQB)

                    ' On "3200" the reply is parsed, and its first record's EditSequence replaces
                    ' the one on the outgoing record before the loop resends. Any other status
                    ' ends the loop. If the reply parses to no records, First throws and the Catch
                    ' logs it.
                    If gStatusCode = "3200" Then
                        ' This local shadows the class's salesOrderList, so records parsed only to
                        ' refresh EditSequence are never added to the batch list.
                        Dim salesOrderList As New List(Of SalesOrder)
                        WalkSalesOrderQueryRs(salesOrderList, gResponse, False, True)
                        _tempSalesOrder.EditSequence = salesOrderList.First().EditSequence

                    Else
                        ' Any status other than "3200", including "0", leaves the loop, and that
                        ' status is passed on to UpdateQuickBooks through the globals.
                        Exit Do

                    End If
                Loop

                'Pass the QuickBooks Status information back to the client
                StatusCode = gStatusCode
                ' Copied once after the loop ends, so clients see only the final attempt's status
                ' and not any intermediate "3200".
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage

            Else
                ' Validation failure is logged here while gResponse stays empty, so
                ' UpdateQuickBooks adds no second entry for this record.
                NewError(TableNameQB, "UpdateRecords", tempError, _tempSalesOrder.TxnID, errorList)
            End If
        Catch ex As Exception
            NewError(TableNameQB, "UpdateRecords", ex.Message, _tempSalesOrder.TxnID, errorList)
        End Try

    End Sub
#End Region

#Region "Public Start Record block"
    ''' <summary>
    ''' Starts a query for the first block of sales orders. The block size is set from
    ''' MaxReturnedPerRequest, and the total, returned and remaining counts are reported through the
    ''' ByRef arguments. The parsed records come back in reply order as a queue; every failure or
    ''' cancel returns an empty queue.
    ''' </summary>
    Public Function StartRecordAndDataBlock(MaxReturnedPerRequest As Integer, Optional ByRef errorMsg As String = "", Optional ByRef TotalRecordNumber As Integer = 0, Optional ByRef ReturnedRecordNumber As Integer = 0, Optional ByRef RemainingRecordNumber As Integer = 0) As Queue(Of SalesOrder)

        Try
            If Not gConnected Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("SalesOrder table: Error: No QuickBooks connection was found")
                ' errorMsg is set along with the event so a caller that ignores events still sees
                ' why the queue is empty.
                Return New Queue(Of SalesOrder)()
            End If

            Dim tempSalesOrderList As New List(Of SalesOrder)
            Dim tempSalesOrderQueue As New Queue(Of SalesOrder)

            'Get the maximum number of returned records User selectable.
            gTask.AmountRecordsPerQuery = MaxReturnedPerRequest

            'Start Record Block
            RaiseEvent StatusEvent("Querying QuickBooks")

            'Check for user cancelling
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New Queue(Of SalesOrder)()
            End If


            ' The lines after this read gRetCount, gIteratorRemainingCount and gResponse, so this
            ' call must fill them before the counts are computed.
            GetRecordAndDataStart(TableNameQB, qbTableName.SalesOrder, True, "")

            'Set the public number variables for updating the cient
            gTotalRecord = Integer.Parse(gRetCount) + Integer.Parse(gIteratorRemainingCount)
            ' Total is the number returned in this block plus what the iterator still holds; for
            ' example, gRetCount "100" and gIteratorRemainingCount "250" give a total of 350,
            ' returned 100 and remaining 250. A non-numeric counter makes Integer.Parse throw,
            ' which ends in the Catch with an empty queue.
            TotalRecordNumber = gTotalRecord
            RemainingRecordNumber = Integer.Parse(gIteratorRemainingCount)
            mRecordCount = Integer.Parse(gRetCount)
            ReturnedRecordNumber = mRecordCount


            'Check for user cancelling
            If gCancel Then
                ' This second cancel check comes after the query has run, so a cancel requested
                ' during the call still skips parsing.
                RaiseEvent CancelEvent()
                Return New Queue(Of SalesOrder)()
            End If

            'Walk through the response
            WalkSalesOrderQueryRs(tempSalesOrderList, gResponse, False, False)

            'Filter and Stage Data 


            For Each tSalesOrder In tempSalesOrderList
                ' Enqueuing in list order keeps QuickBooks' reply order, so Dequeue hands out
                ' records first to last.
                tempSalesOrderQueue.Enqueue(tSalesOrder)
            Next

            Return tempSalesOrderQueue

        Catch ex As Exception
            errorMsg = "SalesOrder table. ErrorExceptionMessage: " & ex.Message
            RaiseEvent ErrorEvent("SalesOrder table. ErrorExceptionMessage: " & ex.Message)
            ' Both the ByRef errorMsg and the ErrorEvent carry the same text, and an empty queue
            ' rather than Nothing is returned.
            Return New Queue(Of SalesOrder)()
        End Try

    End Function

#End Region






#End Region



End Class
