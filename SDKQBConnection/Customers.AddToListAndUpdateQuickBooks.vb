' Builds customer records in memory and sends them to QuickBooks as add, update or delete
' requests. AddToCustomerList copies string values into a new Customer and appends it to
' customerList, and UpdateQuickBooks then walks a list of such records and dispatches each one by
' its Operation value. AddSetRecords and UpdateRecords validate the record, build an XML request,
' send it through gXmlBuilder and leave the reply in shared globals (gResponse, gResponseQBError,
' gStatusCode, gStatusSeverity). UpdateQuickBooks reads those globals after each call, applies
' custom fields, then queries the record again by ListID so that what it returns matches the
' stored record. Failures are added to errorList through NewError instead of being thrown, which
' is why the globals are reset before each record.
Imports Enumerations


Partial Public Class Customers

    ''' <summary>
    ''' Because these events are declared Shadows, a handler attached through a reference typed as
    ''' the base class attaches to the base event and does not receive what this class raises.
    ''' </summary>
    Public Shadows Event CancelEvent As CancelEventEventHandler
    Public Shadows Event ErrorEvent As ErrorEventEventHandler

    ''' <summary>
    ''' Only ListID and Name are required, and every value is stored as given, with no checks.
    ''' UpdateQuickBooks later compares Operation in lowercase against "add", "update" and "delete",
    ''' so any other value, including the empty default, makes that record a no-op. The returned
    ''' object is the same instance that was placed in customerList, so later edits to it also show
    ''' in the list.
    ''' </summary>
    Public Function AddToCustomerList(_ListID As String, _Name As String,
                              Optional _TimeCreated As String = "", Optional _TimeModified As String = "", Optional _EditSequence As String = "", Optional _FullName As String = "", Optional _IsActive As String = "", Optional _ClassRef_ListID As String = "", Optional _ClassRef_FullName As String = "", Optional _ParentRef_ListID As String = "", Optional _ParentRef_FullName As String = "", Optional _Sublevel As String = "", Optional _CompanyName As String = "", Optional _Salutation As String = "", Optional _FirstName As String = "", Optional _MiddleName As String = "", Optional _LastName As String = "", Optional _Suffix As String = "", Optional _PrintAs As String = "", Optional _BillAddress_Addr1 As String = "", Optional _BillAddress_Addr2 As String = "", Optional _BillAddress_Addr3 As String = "", Optional _BillAddress_Addr4 As String = "", Optional _BillAddress_Addr5 As String = "", Optional _BillAddress_City As String = "", Optional _BillAddress_State As String = "", Optional _BillAddress_PostalCode As String = "", Optional _BillAddress_Country As String = "", Optional _BillAddress_Note As String = "", Optional _ShipAddress_Addr1 As String = "", Optional _ShipAddress_Addr2 As String = "", Optional _ShipAddress_Addr3 As String = "", Optional _ShipAddress_Addr4 As String = "", Optional _ShipAddress_Addr5 As String = "", Optional _ShipAddress_City As String = "", Optional _ShipAddress_State As String = "", Optional _ShipAddress_PostalCode As String = "", Optional _ShipAddress_Country As String = "", Optional _ShipAddress_Note As String = "", Optional _Phone As String = "", Optional _Mobile As String = "", Optional _Pager As String = "", Optional _AltPhone As String = "", Optional _Fax As String = "", Optional _Email As String = "", Optional _Contact As String = "", Optional _AltContact As String = "", Optional _CustomerTypeRef_ListID As String = "", Optional _CustomerTypeRef_FullName As String = "", Optional _TermsRef_ListID As String = "", Optional _TermsRef_FullName As String = "", Optional _SalesRepRef_ListID As String = "", Optional _SalesRepRef_FullName As String = "", Optional _Balance As String = "", Optional _OpenBalanceDate As String = "", Optional _TotalBalance As String = "", Optional _SalesTaxCodeRef_ListID As String = "", Optional _SalesTaxCodeRef_FullName As String = "", Optional _ItemSalesTaxRef_ListID As String = "", Optional _ItemSalesTaxRef_FullName As String = "", Optional _SalesTaxCountry As String = "", Optional _ResaleNumber As String = "", Optional _AccountNumber As String = "", Optional _CreditLimit As String = "", Optional _PFDPaymentMethodRef_ListID As String = "", Optional _PFDPaymentMethodRef_FullName As String = "", Optional _CreditCardNumber As String = "", Optional _ExpirationMonth As String = "", Optional _ExpirationYear As String = "", Optional _NameOnCard As String = "", Optional _CreditCardAddress As String = "", Optional _CreditCardPostalCode As String = "", Optional _JobStatus As String = "", Optional _JobStartDate As String = "", Optional _JobProjectedEndDate As String = "", Optional _JobEndDate As String = "", Optional _JobDesc As String = "", Optional _JobTypeRef_ListID As String = "", Optional _JobTypeRef_FullName As String = "", Optional _Notes As String = "", Optional _PriceLevelRef_ListID As String = "", Optional _PriceLevelRef_FullName As String = "", Optional _TaxRegistrationNumber As String = "", Optional _CurrencyRef_ListID As String = "", Optional _CurrencyRef_FullName As String = "", Optional _DeliveryMethod As String = "", Optional _JobTitle As String = "", Optional _Cc As String = "", Optional _PreferredDeliveryMethod As String = "", Optional _CustomField1 As String = "", Optional _CustomField2 As String = "", Optional _CustomField3 As String = "", Optional _CustomField4 As String = "", Optional _CustomField5 As String = "", Optional _CustomField6 As String = "", Optional _CustomField7 As String = "", Optional _CustomField8 As String = "", Optional _CustomField9 As String = "", Optional _CustomField10 As String = "", Optional _CustomField11 As String = "", Optional _CustomField12 As String = "", Optional _CustomField13 As String = "", Optional _CustomField14 As String = "", Optional _CustomField15 As String = "", Optional _ExternalGUID As String = "", Optional _UserData As String = "", Optional _Operation As String = "", Optional ByRef errorMsg As String = "") As Customer
        Try
            Dim anCustomer As New Customer
            With anCustomer
                .ListID = _ListID
                .Name = _Name
                .TimeCreated = _TimeCreated
                .TimeModified = _TimeModified
                .EditSequence = _EditSequence
                .FullName = _FullName
                .IsActive = _IsActive
                .ClassRef_ListID = _ClassRef_ListID
                .ClassRef_FullName = _ClassRef_FullName
                .ParentRef_ListID = _ParentRef_ListID
                .ParentRef_FullName = _ParentRef_FullName
                .Sublevel = _Sublevel
                .CompanyName = _CompanyName
                .Salutation = _Salutation
                .FirstName = _FirstName
                .MiddleName = _MiddleName
                .LastName = _LastName
                .Suffix = _Suffix
                .PrintAs = _PrintAs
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
                .Phone = _Phone
                .Mobile = _Mobile
                .Pager = _Pager
                .AltPhone = _AltPhone
                .Fax = _Fax
                .Email = _Email
                .Contact = _Contact
                .AltContact = _AltContact
                .CustomerTypeRef_ListID = _CustomerTypeRef_ListID
                .CustomerTypeRef_FullName = _CustomerTypeRef_FullName
                .TermsRef_ListID = _TermsRef_ListID
                .TermsRef_FullName = _TermsRef_FullName
                .SalesRepRef_ListID = _SalesRepRef_ListID
                .SalesRepRef_FullName = _SalesRepRef_FullName
                .Balance = _Balance
                .OpenBalanceDate = _OpenBalanceDate
                .TotalBalance = _TotalBalance
                .SalesTaxCodeRef_ListID = _SalesTaxCodeRef_ListID
                .SalesTaxCodeRef_FullName = _SalesTaxCodeRef_FullName
                .ItemSalesTaxRef_ListID = _ItemSalesTaxRef_ListID
                .ItemSalesTaxRef_FullName = _ItemSalesTaxRef_FullName
                .SalesTaxCountry = _SalesTaxCountry
                .ResaleNumber = _ResaleNumber
                .AccountNumber = _AccountNumber
                .CreditLimit = _CreditLimit
                .PFDPaymentMethodRef_ListID = _PFDPaymentMethodRef_ListID
                .PFDPaymentMethodRef_FullName = _PFDPaymentMethodRef_FullName
                .CreditCardNumber = _CreditCardNumber
                .ExpirationMonth = _ExpirationMonth
                .ExpirationYear = _ExpirationYear
                .NameOnCard = _NameOnCard
                .CreditCardAddress = _CreditCardAddress
                .CreditCardPostalCode = _CreditCardPostalCode
                .JobStatus = _JobStatus
                .JobStartDate = _JobStartDate
                .JobProjectedEndDate = _JobProjectedEndDate
                .JobEndDate = _JobEndDate
                .JobDesc = _JobDesc
                .JobTypeRef_ListID = _JobTypeRef_ListID
                .JobTypeRef_FullName = _JobTypeRef_FullName
                .Notes = _Notes
                .PriceLevelRef_ListID = _PriceLevelRef_ListID
                .PriceLevelRef_FullName = _PriceLevelRef_FullName
                .TaxRegistrationNumber = _TaxRegistrationNumber
                .CurrencyRef_ListID = _CurrencyRef_ListID
                .CurrencyRef_FullName = _CurrencyRef_FullName
                .DeliveryMethod = _DeliveryMethod
                .JobTitle = _JobTitle
                .Cc = _Cc
                .PreferredDeliveryMethod = _PreferredDeliveryMethod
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
            ' customerList receives a reference, not a copy, so the list entry and the return
            ' value are one object.
            customerList.Add(anCustomer)
            Return anCustomer
        Catch ex As Exception
            errorMsg = ex.Message
            RaiseEvent ErrorEvent("Customer table. ErrorExceptionMessage: " + ex.Message)
            ' On failure errorMsg holds the exception text and the blank Customer returned here is
            ' not in customerList, so callers should test errorMsg rather than the return value.
            Return New Customer
        End Try
    End Function

    ''' <summary>
    ''' Returns only the records that were added or updated, each as read back from QuickBooks.
    ''' Deleted records and failed records never appear in the result, and failures are found in
    ''' errorList. _Customer and _CustomerList may be used together, and _Customer is then processed
    ''' after the list items.
    ''' </summary>
    Public Function UpdateQuickBooks(_Customer As Customer,
                                     Optional ByVal _CustomerList As List(Of Customer) = Nothing) As List(Of Customer)
        Try
            ' This early exit raises ErrorEvent but adds nothing to errorList.
            If Not gConnected Then
                RaiseEvent ErrorEvent("Customer table: Error: No QuickBooks connection was found")
                Return New List(Of Customer)
            End If
            If gCancel Then
                RaiseEvent CancelEvent()
                Return New List(Of Customer)
            End If
            Dim factory As New List(Of Customer)
            ' Every path through the loop adds one, so each record's request header gets its own
            ' ID. For example, three records are sent with IDs 1, 2 and 3 even when the second one
            ' fails.
            Dim _requestID As Integer = 1
            Dim actualCustomerList As New List(Of Customer)
            ' The caller's list is copied, so _Customer is not appended to it. With both
            ' arguments Nothing the loop is empty and an empty list is returned.
            If Not IsNothing(_CustomerList) Then
                actualCustomerList = New List(Of Customer)(_CustomerList)
            End If
            If Not IsNothing(_Customer) Then
                actualCustomerList.Add(_Customer)
            End If
            ' This is called once, before any record is sent, not once per record.
            GetDataExtDefFromQB()
            For Each aCustomer In actualCustomerList
                Try
                    ' AddSetRecords and UpdateRecords can return without touching these globals,
                    ' for example when validation fails. Without this reset, the previous record's
                    ' reply would be read as this record's reply.
                    gError = ""
                    gResponse = ""
                    gResponseQBError = ""
                    ' The objects parsed from the reply do not carry the caller's UserData, so it
                    ' is saved here and put back on the result before it is returned.
                    gUserData = aCustomer.UserData
                    Dim tempCustomerList As New List(Of Customer)
                    ' Cancelling in the middle of the loop returns an empty list, even though
                    ' records processed earlier have already been sent.
                    If gCancel Then
                        RaiseEvent CancelEvent()
                        Return New List(Of Customer)
                    End If
                    ' A delete is sent and then skipped, and its reply is not checked here. Any
                    ' Operation other than add, update or delete leaves gResponse and
                    ' gResponseQBError empty, so both checks below are false and the record passes
                    ' through silently.
                    If LCase(aCustomer.Operation) = "delete" Then
                        DeleteListRecordFromQB(aCustomer.ListID, TableNameQB)
                        _requestID += 1
                        Continue For
                    End If
                    If LCase(aCustomer.Operation) = "add" Then
                        AddSetRecords(aCustomer, _requestID)
                    End If
                    If LCase(aCustomer.Operation) = "update" Then
                        UpdateRecords(aCustomer, _requestID)
                    End If
                    ' An empty response with no error means nothing was sent, for example after a
                    ' failed validation, whose error is already recorded.
                    If gResponseQBError <> "" Or (gResponse <> "" And gStatusCode <> "0") Then
                        NewError(TableNameQB, "UpdateQuickBooks", gResponseQBError, aCustomer.ListID, errorList)
                        _requestID += 1
                        Continue For
                    End If
                    If gStatusSeverity <> "Error" And gResponse <> "" And LCase(aCustomer.Operation) <> "delete" Then
                        ' Parses the add or modify reply into tempCustomerList, with the flags
                        ' choosing the kind of reply. If the reply holds no record, First throws,
                        ' and the catch below logs it against this record.
                        WalkCustomerQueryRs(tempCustomerList, gResponse, LCase(aCustomer.Operation) = "add", LCase(aCustomer.Operation) = "update")
                        If LCase(aCustomer.Operation) = "add" Then
                            ' The second argument is the record parsed from the reply, which
                            ' carries the ListID that QuickBooks assigned when the record was
                            ' added.
                            AddCustomFields(aCustomer, tempCustomerList.First)
                        Else
                            If LCase(aCustomer.Operation) = "update" Then
                                UpdateCustomFields(aCustomer, tempCustomerList.First)
                            End If
                        End If
                        ' The record is queried again because the add or modify reply was received
                        ' before the custom fields were written. Only this query reflects both.
                        SendRequestToQB_ListID(TableNameQB, qbTableName.Customer, tempCustomerList.First.ListID)
                        ' Unlike the check above, an empty reply here counts as a failure, because
                        ' this query is expected to return the record.
                        If gResponse = "" Or gResponseQBError <> "" Or gStatusCode <> "0" Then
                            NewError(TableNameQB, "UpdateQuickBooks", gResponseQBError,
                                    tempCustomerList.First.ListID, errorList)
                            _requestID += 1
                            Continue For
                        End If
                        If gStatusSeverity <> "Error" And gResponse <> "" Then
                            ' Clearing first matters: otherwise First would still return the stale
                            ' record from the add or modify reply.
                            tempCustomerList.Clear() : WalkCustomerQueryRs(tempCustomerList, gResponse, False, False)
                        End If
                        If LCase(aCustomer.Operation) = "add" Then
                            ' The past-tense values are not "add" or "update". So if returned
                            ' records are passed back into UpdateQuickBooks unchanged, they reach
                            ' the no-op branch and nothing is sent.
                            tempCustomerList.First.Operation = "Added"
                        Else
                            If LCase(aCustomer.Operation) = "update" Then
                                tempCustomerList.First.Operation = "Updated"
                            End If
                        End If
                        tempCustomerList.First.UserData = gUserData
                        factory.Add(tempCustomerList.First)
                    End If
                    _requestID += 1
                Catch ex As Exception
                    ' An exception for one record is logged against that record's ListID, and the
                    ' loop carries on with the next record.
                    NewError(TableNameQB, "UpdateQuickBooks", ex.Message, aCustomer.ListID, errorList)
                    _requestID += 1
                End Try
            Next
            Return factory
        Catch ex As Exception
            ' This catches failures outside the per-record handler, such as in
            ' GetDataExtDefFromQB. Any results already collected in factory are discarded.
            NewError(TableNameQB, "UpdateQuickBooks", ex.Message, "", errorList)
            RaiseEvent ErrorEvent("Customer table. ErrorExceptionMessage: " + ex.Message)
            Return New List(Of Customer)
        End Try
    End Function

    ''' <summary>
    ''' Validates the record, then builds the header, body and footer in that order before sending.
    ''' When validation fails, the error is logged here and gResponse stays empty, so
    ''' UpdateQuickBooks neither logs it again nor tries to parse a reply.
    ''' </summary>
    Private Sub AddSetRecords(_tempCustomer As Customer, _requestID As Integer)
        Try
            Dim errorMessage As String = ""
            errorMessage = _tempCustomer.CheckBeforeSend_AddRq()
            If errorMessage = "" Then
                BuildXmlTableHeaderAddRq(TableNameQB, _requestID)
                Dim tempBuildError As String = _tempCustomer.BuildXml_AddRq
                ' A build error is returned before the footer is built and the request is sent. It
                ' is passed back through gResponseQBError, and UpdateQuickBooks then logs it.
                If tempBuildError <> "" Then
                    gResponseQBError = tempBuildError
                    Return
                End If
                BuildXmlTableFooterAddRq(TableNameQB)
                gResponse = gXmlBuilder.NewSendRequest()
                GetAttributesFromAddRs(TableNameQB)
                ' Copies the reply status into this object's own properties so the result of the
                ' last send can still be read after the shared globals are reset for the next
                ' record.
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
            Else
                NewError(TableNameQB, "AddRecords", errorMessage, _tempCustomer.ListID, errorList)
            End If
        Catch ex As Exception
            NewError(TableNameQB, "AddRecords", ex.Message, _tempCustomer.ListID, errorList)
        End Try
    End Sub

    ''' <summary>
    ''' Works like AddSetRecords, but sends a modify request in a loop. When the reply status is
    ''' 3200, it takes the EditSequence from that reply and sends the request again. The loop ends
    ''' only when the status differs from 3200 or when building the request fails.
    ''' </summary>
    Private Sub UpdateRecords(_tempCustomer As Customer, _requestID As Integer)
        Try
            Dim errorMessage As String = ""
            errorMessage = _tempCustomer.CheckBeforeSend_ModRq()
            If errorMessage = "" Then
                While True
                    ' The header is rebuilt on each pass with the same _requestID, so a resend
                    ' reuses that record's ID.
                    BuildXmlTableHeaderModRq(TableNameQB, _requestID)
                    Dim tempBuildError As String = _tempCustomer.BuildXml_ModRq
                    If tempBuildError <> "" Then
                        gResponseQBError = tempBuildError
                        Return
                    End If
                    BuildXmlTableFooterModRq(TableNameQB)
                    gResponse = gXmlBuilder.NewSendRequest()
                    GetAttributesFromModRs(TableNameQB)
                    If gStatusCode <> "3200" Then
                        Exit While
                    End If
                    ' The reply is parsed as an update reply, and its first record's EditSequence
                    ' replaces the one on the caller's object. The caller's object is therefore
                    ' changed in place before the next attempt.
                    Dim oCustomer As New List(Of Customer)
                    WalkCustomerQueryRs(oCustomer, gResponse, False, True)
                    _tempCustomer.EditSequence = oCustomer.First.EditSequence
                End While
                ' These are copied after the loop, so they reflect only the final attempt.
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
            Else
                NewError(TableNameQB, "UpdateRecords", errorMessage, _tempCustomer.ListID, errorList)
            End If
        Catch ex As Exception
            NewError(TableNameQB, "UpdateRecords", ex.Message, _tempCustomer.ListID, errorList)
        End Try
    End Sub
End Class
