' Builds invoices in memory and sends them to QuickBooks one at a time as adds, updates or
' deletes. AddToInvoiceList copies caller-supplied strings into a new Invoice and stores it in
' invoiceList without contacting QuickBooks. UpdateQuickBooks then takes a list, a single invoice,
' or both, and chooses a path for each item from its Operation value. After each add or update it
' reads the record back by TxnID and returns what was read. The helpers talk to it only through
' shared globals (gResponse, gResponseQBError, gStatusCode, gStatusSeverity, gUserData). Per-item
' failures are added to errorList through NewError rather than thrown, so one bad invoice does not
' stop the batch.
Imports Enumerations

Partial Public Class Invoices

#Region "Constants: Status Code, Status Severity and Status Message"
#End Region

    ''' <summary>
    ''' Used to create and return a new Invoice object and add it to the invoiceList
    ''' This does not add the invoice to Quickbooks.
    ''' </summary>
    ''' <param name="_TxnID"></param>
    ''' <param name="_CustomerRef_ListID"></param>
    ''' <param name="_CustomerRef_FullName"></param>
    ''' <param name="_TimeCreated"></param>
    ''' <param name="_TimeModified"></param>
    ''' <param name="_EditSequence"></param>
    ''' <param name="_TxnNumber"></param>
    ''' <param name="_ClassRef_ListID"></param>
    ''' <param name="_ClassRef_FullName"></param>
    ''' <param name="_ARAccountRef_ListID"></param>
    ''' <param name="_ARAccountRef_FullName"></param>
    ''' <param name="_TemplateRef_ListID"></param>
    ''' <param name="_TemplateRef_FullName"></param>
    ''' <param name="_TxnDate"></param>
    ''' <param name="_RefNumber"></param>
    ''' <param name="_BillAddress_Addr1"></param>
    ''' <param name="_BillAddress_Addr2"></param>
    ''' <param name="_BillAddress_Addr3"></param>
    ''' <param name="_BillAddress_Addr4"></param>
    ''' <param name="_BillAddress_Addr5"></param>
    ''' <param name="_BillAddress_City"></param>
    ''' <param name="_BillAddress_State"></param>
    ''' <param name="_BillAddress_PostalCode"></param>
    ''' <param name="_BillAddress_Country"></param>
    ''' <param name="_BillAddress_Note"></param>
    ''' <param name="_ShipAddress_Addr1"></param>
    ''' <param name="_ShipAddress_Addr2"></param>
    ''' <param name="_ShipAddress_Addr3"></param>
    ''' <param name="_ShipAddress_Addr4"></param>
    ''' <param name="_ShipAddress_Addr5"></param>
    ''' <param name="_ShipAddress_City"></param>
    ''' <param name="_ShipAddress_State"></param>
    ''' <param name="_ShipAddress_PostalCode"></param>
    ''' <param name="_ShipAddress_Country"></param>
    ''' <param name="_ShipAddress_Note"></param>
    ''' <param name="_IsPending"></param>
    ''' <param name="_IsFinanceCharge"></param>
    ''' <param name="_PONumber"></param>
    ''' <param name="_TermsRef_ListID"></param>
    ''' <param name="_TermsRef_FullName"></param>
    ''' <param name="_DueDate"></param>
    ''' <param name="_SalesRepRef_ListID"></param>
    ''' <param name="_SalesRepRef_FullName"></param>
    ''' <param name="_FOB"></param>
    ''' <param name="_ShipDate"></param>
    ''' <param name="_ShipMethodRef_ListID"></param>
    ''' <param name="_ShipMethodRef_FullName"></param>
    ''' <param name="_Subtotal"></param>
    ''' <param name="_ItemSalesTaxRef_ListID"></param>
    ''' <param name="_ItemSalesTaxRef_FullName"></param>
    ''' <param name="_SalesTaxPercentage"></param>
    ''' <param name="_SalesTaxTotal"></param>
    ''' <param name="_AppliedAmount"></param>
    ''' <param name="_BalanceRemaining"></param>
    ''' <param name="_CurrencyRef_ListID"></param>
    ''' <param name="_CurrencyRef_FullName"></param>
    ''' <param name="_ExchangeRate"></param>
    ''' <param name="_BalRemainingInHomeCurrency"></param>
    ''' <param name="_Memo"></param>
    ''' <param name="_IsPaid"></param>
    ''' <param name="_CustomerMsgRef_ListID"></param>
    ''' <param name="_CustomerMsgRef_FullName"></param>
    ''' <param name="_IsToBePrinted"></param>
    ''' <param name="_IsToBeEmailed"></param>
    ''' <param name="_IsTaxIncluded"></param>
    ''' <param name="_CustSalesTaxCodeRef_ListID"></param>
    ''' <param name="_CustSalesTaxCodeRef_FullName"></param>
    ''' <param name="_SuggestedDiscountAmount"></param>
    ''' <param name="_SuggestedDiscountDate"></param>
    ''' <param name="_Other"></param>
    ''' <param name="_CustomField1"></param>
    ''' <param name="_CustomField2"></param>
    ''' <param name="_CustomField3"></param>
    ''' <param name="_CustomField4"></param>
    ''' <param name="_CustomField5"></param>
    ''' <param name="_CustomField6"></param>
    ''' <param name="_CustomField7"></param>
    ''' <param name="_CustomField8"></param>
    ''' <param name="_CustomField9"></param>
    ''' <param name="_CustomField10"></param>
    ''' <param name="_CustomField11"></param>
    ''' <param name="_CustomField12"></param>
    ''' <param name="_CustomField13"></param>
    ''' <param name="_CustomField14"></param>
    ''' <param name="_CustomField15"></param>
    ''' <param name="_ExternalGUID"></param>
    ''' <param name="_UserData"></param>
    ''' <param name="_Operation"></param>
    ''' <returns>Returns an Invoice Object</returns>
    Public Function AddToInvoiceList(ByVal _TxnID As String, ByVal _CustomerRef_ListID As String, ByVal _CustomerRef_FullName As String, Optional ByVal _TimeCreated As String = "", Optional ByVal _TimeModified As String = "", Optional ByVal _EditSequence As String = "", Optional ByVal _TxnNumber As String = "", Optional ByVal _ClassRef_ListID As String = "", Optional ByVal _ClassRef_FullName As String = "", Optional ByVal _ARAccountRef_ListID As String = "", Optional ByVal _ARAccountRef_FullName As String = "", Optional ByVal _TemplateRef_ListID As String = "", Optional ByVal _TemplateRef_FullName As String = "", Optional ByVal _TxnDate As String = "", Optional ByVal _RefNumber As String = "", Optional ByVal _BillAddress_Addr1 As String = "", Optional ByVal _BillAddress_Addr2 As String = "", Optional ByVal _BillAddress_Addr3 As String = "", Optional ByVal _BillAddress_Addr4 As String = "", Optional ByVal _BillAddress_Addr5 As String = "", Optional ByVal _BillAddress_City As String = "", Optional ByVal _BillAddress_State As String = "", Optional ByVal _BillAddress_PostalCode As String = "", Optional ByVal _BillAddress_Country As String = "", Optional ByVal _BillAddress_Note As String = "", Optional ByVal _ShipAddress_Addr1 As String = "", Optional ByVal _ShipAddress_Addr2 As String = "", Optional ByVal _ShipAddress_Addr3 As String = "", Optional ByVal _ShipAddress_Addr4 As String = "", Optional ByVal _ShipAddress_Addr5 As String = "", Optional ByVal _ShipAddress_City As String = "", Optional ByVal _ShipAddress_State As String = "", Optional ByVal _ShipAddress_PostalCode As String = "", Optional ByVal _ShipAddress_Country As String = "", Optional ByVal _ShipAddress_Note As String = "", Optional ByVal _IsPending As String = "", Optional ByVal _IsFinanceCharge As String = "", Optional ByVal _PONumber As String = "", Optional ByVal _TermsRef_ListID As String = "", Optional ByVal _TermsRef_FullName As String = "", Optional ByVal _DueDate As String = "", Optional ByVal _SalesRepRef_ListID As String = "", Optional ByVal _SalesRepRef_FullName As String = "", Optional ByVal _FOB As String = "", Optional ByVal _ShipDate As String = "", Optional ByVal _ShipMethodRef_ListID As String = "", Optional ByVal _ShipMethodRef_FullName As String = "", Optional ByVal _Subtotal As String = "", Optional ByVal _ItemSalesTaxRef_ListID As String = "", Optional ByVal _ItemSalesTaxRef_FullName As String = "", Optional ByVal _SalesTaxPercentage As String = "", Optional ByVal _SalesTaxTotal As String = "", Optional ByVal _AppliedAmount As String = "", Optional ByVal _BalanceRemaining As String = "", Optional ByVal _CurrencyRef_ListID As String = "", Optional ByVal _CurrencyRef_FullName As String = "", Optional ByVal _ExchangeRate As String = "", Optional ByVal _BalRemainingInHomeCurrency As String = "", Optional ByVal _Memo As String = "", Optional ByVal _IsPaid As String = "", Optional ByVal _CustomerMsgRef_ListID As String = "", Optional ByVal _CustomerMsgRef_FullName As String = "", Optional ByVal _IsToBePrinted As String = "", Optional ByVal _IsToBeEmailed As String = "", Optional ByVal _IsTaxIncluded As String = "", Optional ByVal _CustSalesTaxCodeRef_ListID As String = "", Optional ByVal _CustSalesTaxCodeRef_FullName As String = "", Optional ByVal _SuggestedDiscountAmount As String = "", Optional ByVal _SuggestedDiscountDate As String = "", Optional ByVal _Other As String = "", Optional ByVal _CustomField1 As String = "", Optional ByVal _CustomField2 As String = "", Optional ByVal _CustomField3 As String = "", Optional ByVal _CustomField4 As String = "", Optional ByVal _CustomField5 As String = "", Optional ByVal _CustomField6 As String = "", Optional ByVal _CustomField7 As String = "", Optional ByVal _CustomField8 As String = "", Optional ByVal _CustomField9 As String = "", Optional ByVal _CustomField10 As String = "", Optional ByVal _CustomField11 As String = "", Optional ByVal _CustomField12 As String = "", Optional ByVal _CustomField13 As String = "", Optional ByVal _CustomField14 As String = "", Optional ByVal _CustomField15 As String = "", Optional ByVal _ExternalGUID As String = "", Optional ByVal _UserData As String = "", Optional ByVal _Operation As String = "", Optional ByRef errorMsg As String = "") As Invoice
        ' Every value is copied as an unconverted string, and an omitted optional argument becomes
        ' "". No validation happens here; CheckBeforeSend_AddRq runs only when an item with
        ' Operation "add" is sent through AddSetRecords.
        Try
            Dim tempInvoice As New Invoice
            With tempInvoice
                .TxnID = _TxnID
                .CustomerRef_ListID = _CustomerRef_ListID
                .CustomerRef_FullName = _CustomerRef_FullName
                .TimeCreated = _TimeCreated
                .TimeModified = _TimeModified
                .EditSequence = _EditSequence
                .TxnNumber = _TxnNumber
                .ClassRef_ListID = _ClassRef_ListID
                .ClassRef_FullName = _ClassRef_FullName
                .ARAccountRef_ListID = _ARAccountRef_ListID
                .ARAccountRef_FullName = _ARAccountRef_FullName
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
                .IsPending = _IsPending
                .IsFinanceCharge = _IsFinanceCharge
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
                .AppliedAmount = _AppliedAmount
                .BalanceRemaining = _BalanceRemaining
                .CurrencyRef_ListID = _CurrencyRef_ListID
                .CurrencyRef_FullName = _CurrencyRef_FullName
                .ExchangeRate = _ExchangeRate
                .BalRemainingInHomeCurrency = _BalRemainingInHomeCurrency
                .Memo = _Memo
                .IsPaid = _IsPaid
                .CustomerMsgRef_ListID = _CustomerMsgRef_ListID
                .CustomerMsgRef_FullName = _CustomerMsgRef_FullName
                .IsToBePrinted = _IsToBePrinted
                .IsToBeEmailed = _IsToBeEmailed
                .IsTaxIncluded = _IsTaxIncluded
                .CustSalesTaxCodeRef_ListID = _CustSalesTaxCodeRef_ListID
                .CustSalesTaxCodeRef_FullName = _CustSalesTaxCodeRef_FullName
                .SuggestedDiscountAmount = _SuggestedDiscountAmount
                .SuggestedDiscountDate = _SuggestedDiscountDate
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
            ' The invoice is added to invoiceList only after all fields are assigned, so an
            ' exception during assignment adds nothing to the list.
            invoiceList.Add(tempInvoice)
            Return tempInvoice
        Catch ex As Exception
            RaiseEvent ErrorEvent("Invoice table. ErrorExceptionMessage: " & ex.Message)
            ' On failure the caller gets a blank Invoice that is not in invoiceList, and the error
            ' is reported only through ErrorEvent, not errorList.
            Return New Invoice
        End Try
    End Function

    ''' <summary>
    ''' Update/Add /Delete into Quickbooks
    ''' </summary>
    ''' <param name="_Invoice">invoice item</param>
    ''' <param name="_InvoiceList">Invoice List</param>
    ''' <returns>Return an Invoice List</returns>
    Public Function UpdateQuickBooks(ByVal _Invoice As Invoice, Optional ByVal _InvoiceList As List(Of Invoice) = Nothing) As List(Of Invoice)
        ' Each item runs its add, update or delete request, is checked through the shared status
        ' globals, and on success is read back by TxnID. Only the records read back go into the
        ' returned list.
        Try
            ' The early exits return an empty list rather than Nothing, so callers can always
            ' iterate the result.
            If Not gConnected Then
                RaiseEvent ErrorEvent("Invoice table: Error: No QuickBooks connection was found")
                Return New List(Of Invoice)
            End If

            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of Invoice)
            End If

            ' Only successfully added or updated records that were read back are collected here,
            ' so deletes and failures never appear in the result.
            Dim tempInvoiceList As New List(Of Invoice)
            ' requestID starts at 1 and rises by one on every path, including delete, failure and
            ' exception. The nth item processed therefore sends requestID n; the third item, for
            ' example, gets 3.
            Dim requestID As Integer = 1
            Dim tempListAdded As List(Of Invoice)
            Dim listToProcess = New List(Of Invoice)
            ' Copying the caller's list means appending _Invoice does not change it. Listed items
            ' go first and _Invoice is processed last. If both are Nothing, the loop does not run
            ' and an empty list is returned.
            If Not IsNothing(_InvoiceList) Then listToProcess = New List(Of Invoice)(_InvoiceList)
            If Not IsNothing(_Invoice) Then listToProcess.Add(_Invoice)

            For Each item In listToProcess
                Try
                    ' Clearing these globals for each item stops the previous item's reply or
                    ' error from passing the success test below for this item.
                    gError = ""
                    gResponse = ""
                    gResponseQBError = ""
                    ' The item's UserData is kept in gUserData across the helper calls, so it can
                    ' be copied onto the record read back from QuickBooks.
                    gUserData = item.UserData
                    tempListAdded = New List(Of Invoice)
                    ' A cancel part-way through returns an empty list. Records for items already
                    ' sent in this call are not returned, even though their requests went out.
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Return New List(Of Invoice)
                    End If
                    ' Operation is matched without regard to case. A value other than add, update
                    ' or delete sends nothing and leaves gResponse empty, so the item is skipped.
                    If LCase(item.Operation) = "delete" Then
                        'Deletes the record from qb
                        DeleteTxnRecordFromQB(item.TxnID, TableNameQB)
                        ' A delete adds nothing to the returned list, and its outcome is not
                        ' checked in this method.
                        requestID += 1
                        Continue For
                    End If
                    If LCase(item.Operation) = "add" Then AddSetRecords(item, requestID)
                    If LCase(item.Operation) = "update" Then UpdateRecords(item, requestID)
                    ' Success needs three things: a non-empty reply, no error text from the
                    ' helpers, and status code "0". Otherwise control falls through to the error
                    ' recording below.
                    If gResponse <> "" And gResponseQBError = "" And gStatusCode = "0" Then
                        'if the status severity is not equal to error, then it will get the added/updated records
                        If gStatusSeverity <> "Error" And gResponse <> "" And LCase(item.Operation) <> "delete" Then
                            ' If the response yields no record, First throws. The per-item catch
                            ' then records the error against item.TxnID and moves on to the next
                            ' item.
                            ' An update ends with UpdateRecords' re-query, so its reply is a query reply.
                            WalkInvoiceQueryRs(tempListAdded, gResponse, LCase(item.Operation) = "add", False)
                            ' Custom fields are written only for adds, using the record parsed
                            ' from the add reply, which carries the TxnID QuickBooks assigned.
                            If LCase(item.Operation) = "add" Then AddCustomFields(item, tempListAdded.First)
                            'Will request the information that was just added from QB
                            SendRequestToQB_TxnID(TableNameQB, qbTableName.Invoice, tempListAdded.First.TxnID)
                            If gResponse <> "" And gResponseQBError = "" And gStatusCode = "0" Then
                                ' If the re-query reports severity "Error", the list is not
                                ' cleared, so the record parsed from the earlier reply is kept and
                                ' returned.
                                If gStatusSeverity <> "Error" And gResponse <> "" Then tempListAdded.Clear() : WalkInvoiceQueryRs(tempListAdded, gResponse, False, False)
                                ' An item sent as "add" is relabelled "Added" on the returned
                                ' record, which tells callers the record came back from
                                ' QuickBooks.
                                If LCase(item.Operation) = "add" Then tempListAdded.First.Operation = "Added" Else If LCase(item.Operation) = "updated" Then tempListAdded.First.Operation = "Updated"
                                ' UserData is not part of what is read back from QuickBooks, so
                                ' the value saved from the item at the start of the iteration is
                                ' restored here.
                                tempListAdded.First.UserData = gUserData
                                ' Only the first record from the reply is returned for each item.
                                tempInvoiceList.Add(tempListAdded.First)
                            Else
                                ' A failed re-query is recorded against the TxnID from the add or
                                ' update reply rather than item.TxnID, and the item is left out of
                                ' the returned list.
                                NewError(TableNameQB, "UpdateQuickBooks", gResponseQBError, tempListAdded.First.TxnID, errorList)
                            End If
                        End If
                        requestID += 1
                        Continue For
                    End If
                    ' Reached when the add or update failed, when validation rejected the item, or
                    ' when Operation was not recognised. A rejected item was already recorded.
                    If gResponse <> "" Or gResponseQBError <> "" Then NewError(TableNameQB, "UpdateQuickBooks", gResponseQBError, item.TxnID, errorList)
                    requestID += 1
                Catch ex As Exception
                    ' An exception is recorded against this item's TxnID and the loop moves on, so
                    ' one failing invoice does not end the batch.
                    NewError(TableNameQB, "UpdateQuickBooks", ex.Message, item.TxnID, errorList)
                    requestID += 1
                End Try
            Next
            Return tempInvoiceList
        Catch ex As Exception
            ' This outer handler is reached only for failures outside any single item, so no TxnID
            ' is recorded. Any results gathered so far are dropped.
            NewError(TableNameQB, "UpdateQuickBooks", ex.Message, "", errorList)
            RaiseEvent ErrorEvent("Invoice table. ErrorExceptionMessage: " & ex.Message)
            Return New List(Of Invoice)
        End Try
    End Function

#Region "Add/Set Records"
    ''' <summary>
    ''' Validates the invoice, builds the add request (header, invoice body, footer) under the given
    ''' requestID, sends it, and leaves the reply and parsed status in the shared globals for
    ''' UpdateQuickBooks to read.
    ''' </summary>
    Private Sub AddSetRecords(ByVal _tempInvoice As Invoice, ByVal _requestID As Integer)
        Try
            Dim ErrorMsg As String = ""
            ' An empty string from the check means the invoice may be sent; any other text is the
            ' reason it was rejected.
            ErrorMsg = _tempInvoice.CheckBeforeSend_AddRq()
            If ErrorMsg = "" Then
                ' The per-item requestID from UpdateQuickBooks is passed into the request header
                ' here.
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                Dim ErrorAddMsg As String = _tempInvoice.BuildXml_AddRq()
                If ErrorAddMsg <> "" Then
                    ' The body error goes into gResponseQBError and the method exits before the
                    ' footer and send. gResponse stays empty, which UpdateQuickBooks treats as a
                    ' failure and records.
                    gResponseQBError = ErrorAddMsg
                    Exit Sub
                End If
                Call BuildXmlTableFooterAddRq(TableNameQB)
                ' The raw reply is stored in gResponse, which UpdateQuickBooks then tests and
                ' parses.
                gResponse = gXmlBuilder.NewSendRequest
                ' Parsing the add reply fills gStatusCode, gStatusSeverity and gStatusMessage,
                ' which UpdateQuickBooks uses in its success test.
                Call GetAttributesFromAddRs(TableNameQB)
                ' The status is also copied to this object's properties, so after a batch they
                ' hold the status of the last add that was sent.
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
            Else
                'This is adding the error to the error list
                NewError(TableNameQB, "AddRecords", ErrorMsg, _tempInvoice.TxnID, errorList)
            End If
        Catch ex As Exception
            ' An exception while building or sending is recorded under "AddRecords" against this
            ' invoice's TxnID and is not re-thrown.
            NewError(TableNameQB, "AddRecords", ex.Message, _tempInvoice.TxnID, errorList)
        End Try
    End Sub
#End Region
End Class
