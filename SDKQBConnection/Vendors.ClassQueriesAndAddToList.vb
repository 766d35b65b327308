Imports System.Data.SqlClient
Imports Enumerations
Partial Public Class Vendors
    ''' <summary>
    ''' Sends a VendorQueryRq filtered by class ListID, sub-classes included. Every failure path
    ''' returns a new empty list, never Nothing. errorMsg is written only on failure, so it keeps
    ''' whatever the caller passed in when the query succeeds. Events are raised synchronously, so
    ''' handlers run before this returns.
    ''' </summary>
    Public Function GetVendorByClassListIDWithChildren(ByVal ListIDWithChildren As String,
                              Optional MaxReturned As Integer = 0,
                              Optional ByVal BalanceFilter As qbOperator = qbOperator.None,
                              Optional ByVal Balance As String = "",
                              Optional ByRef errorMsg As String = "") As List(Of Vendor)
        ' All of the work below sits inside one Try, so an exception from the builder, the send,
        ' the enum lookup or the response walk never reaches the caller.
        Try
            'Fetch from QB
            If gConnected = False Then
                ' errorMsg gets the bare message, while the ErrorEvent text adds a "Vendor table:"
                ' prefix, so a caller who compares the two will find they differ by that prefix.
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Vendor table: Error: No QuickBooks connection was found")
                ' This exit comes before any shared state is touched: vendorList, the builder and
                ' the StatusCode, StatusSeverity and StatusMessage properties all keep their
                ' previous values.
                Return New List(Of Vendor)
            End If
            ' The list is reset before the cancel check. A cancel or failure after this point
            ' leaves vendorList empty rather than holding the previous results. The not-connected
            ' exit above leaves the old list in place.
            Me.vendorList = New List(Of Vendor)()
            Dim otherErrorList As List(Of String) = New List(Of String)()
            ' Events are raised synchronously, so a StatusEvent handler that sets gCancel to True
            ' is seen by the check on the next line, and nothing is sent.
            RaiseEvent StatusEvent("Querying QuickBooks")
            ' Cancellation is checked twice: here, before anything is sent, and again after the
            ' send.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of Vendor)
            End If
            ' NewClear then empties the new builder. The calls below nest MaxReturned, ClassFilter
            ' and TotalBalanceFilter inside VendorQueryRq, and the order of the calls sets the
            ' order of the elements in the request.
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("VendorQueryRq", "", "", "")
                ' Only a positive cap is sent. 0 or a negative value means no limit.
                If MaxReturned > 0 Then .CreateElement("MaxReturned", CStr(MaxReturned))
                .OpenAggregateOnly("ClassFilter", "", "", "")
                ' The ListID is passed through as given. Nothing here checks it for empty text or
                ' confirms that the class exists before the request is sent.
                .CreateElement("ListIDWithChildren", ListIDWithChildren)
                .EndAggregate("ClassFilter")
                ' The balance filter is sent only when both an operator and an amount are given.
                ' Either one alone is silently ignored.
                If BalanceFilter <> qbOperator.None And Balance <> "" Then
                    .OpenAggregateOnly("TotalBalanceFilter", "", "", "")
                    ' The operator's XML tag text comes from the gEnum lookup table, keyed by the
                    ' enum code, rather than from the enum member's name.
                    .CreateElement("Operator", gEnum.GetQBEnumByEnumType(EnumType.qbOperator).GetEnumXMLtagByCode(BalanceFilter))
                    ' Decimal.Parse uses the current culture. Text that doesn't parse throws, is
                    ' caught below, and yields an empty list with an ErrorEvent.
                    .CreateElement("Amount", .QBFormatDecimal(Decimal.Parse(Balance)))
                    .EndAggregate("TotalBalanceFilter")
                End If
                ' Every aggregate opened above is closed before the send, with the inner
                ' TotalBalanceFilter and ClassFilter closed first so that the nesting is well
                ' formed.
                .EndAggregate("VendorQueryRq")
                ' The response text goes into the shared gResponse field rather than a local
                ' variable, so any later send that overwrites that field replaces it.
                gResponse = .NewSendRequest()
            End With
            ' The shared builder is replaced after sending, so the next request starts from a
            ' fresh instance instead of this request's content.
            gXmlBuilder = New XMLBLDR
            ' This status is raised even when the send returned nothing. It only marks that
            ' NewSendRequest returned, not that the query succeeded.
            RaiseEvent StatusEvent("QuickBooks Queried")
            ' The query has already run at this point. Cancelling here only discards its response.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of Vendor)()
            End If
            ' An empty response means the send itself failed. gError and gStatusMessage carry the
            ' reason.
            If gResponse = "" Then
                ' errorMsg and the event text are built from the same two shared fields, gError
                ' and gStatusMessage, so whatever the send left there is what the caller sees.
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Vendor table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Vendor)
            End If
            ' This call runs before the status check below, which reads the shared gStatusCode,
            ' gStatusSeverity and gStatusMessage fields.
            Call GetAttributes(TableNameQB)
            ' In qbXML, status code "0" means success. Any other code returns an empty list and
            ' raises ErrorEvent, including an informational one.
            If gStatusCode = "0" Then
                ' The instance's status properties are copied only on success. On every failure
                ' path they keep the values from the last successful call.
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                ' The walk fills the fresh list created at the top of the method, so these results
                ' never mix with those of an earlier query.
                WalkVendorQueryRs(Me.vendorList, "", False, False)
                ' This returns the same instance held in vendorList. Later AddToVendorList calls
                ' therefore also grow the list the caller received.
                Return Me.vendorList
            Else
                ' For example, a gStatusCode of "1" comes here. The caller gets a new empty list,
                ' and vendorList stays the empty list created above.
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Vendor table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Vendor)()
            End If

        Catch e As Exception
            ' Exceptions from building, sending or parsing all end here. The caller sees only the
            ' message text.
            errorMsg = "Vendor table. ErrorExceptionMessage: " & e.Message
            ' If the exception came from WalkVendorQueryRs partway through, vendorList can already
            ' hold some vendors even though the caller receives an empty list.
            RaiseEvent ErrorEvent("Vendor table. ErrorExceptionMessage: " & e.Message)
            Return New List(Of Vendor)()
        End Try
    End Function

    ''' <summary>
    ''' Identical to GetVendorByClassListIDWithChildren except the class is matched by full name.
    ''' Changes to one request body or error path should be mirrored in the other.
    ''' </summary>
    Public Function GetVendorByClassFullNameWithChildren(ByVal FullNameWithChildren As String,
                                  Optional MaxReturned As Integer = 0,
                                  Optional ByVal BalanceFilter As qbOperator = qbOperator.None,
                                  Optional ByVal Balance As String = "",
                                  Optional ByRef errorMsg As String = "") As List(Of Vendor)
        ' The flow matches the ListID version step for step: connection check, list reset, two
        ' cancel checks, send, empty-response check, status check and walk.
        Try
            'Fetch from QB
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Vendor table: Error: No QuickBooks connection was found")
                Return New List(Of Vendor)
            End If
            ' The reset happens here too, after the connection check, so a cancel or failure from
            ' this point leaves vendorList empty.
            Me.vendorList = New List(Of Vendor)()
            Dim otherErrorList As List(Of String) = New List(Of String)()
            RaiseEvent StatusEvent("Querying QuickBooks")
            ' A handler of the StatusEvent just above can set gCancel and stop the request before
            ' the builder is touched.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of Vendor)
            End If
            gXmlBuilder = New XMLBLDR
            With gXmlBuilder
                .NewClear()
                .OpenAggregateOnly("VendorQueryRq", "", "", "")
                ' A MaxReturned of 0 or less leaves the element out, so every matching vendor is
                ' requested.
                If MaxReturned > 0 Then .CreateElement("MaxReturned", CStr(MaxReturned))
                .OpenAggregateOnly("ClassFilter", "", "", "")
                ' This is the only element that differs from the ListID version: the class is
                ' given by its full name, and its sub-classes are included.
                .CreateElement("FullNameWithChildren", FullNameWithChildren)
                .EndAggregate("ClassFilter")
                ' The balance filter needs both a non-None operator and a non-empty Balance. A
                ' Balance that Decimal.Parse rejects throws and ends in the Catch below.
                If BalanceFilter <> qbOperator.None And Balance <> "" Then
                    .OpenAggregateOnly("TotalBalanceFilter", "", "", "")
                    .CreateElement("Operator", gEnum.GetQBEnumByEnumType(EnumType.qbOperator).GetEnumXMLtagByCode(BalanceFilter))
                    .CreateElement("Amount", .QBFormatDecimal(Decimal.Parse(Balance)))
                    .EndAggregate("TotalBalanceFilter")
                End If
                .EndAggregate("VendorQueryRq")
                ' The response goes into the shared gResponse field, which the empty-response
                ' check and the rest of the method then read.
                gResponse = .NewSendRequest()
            End With
            ' The used builder is replaced at once, so the next request built with gXmlBuilder
            ' starts from a fresh instance.
            gXmlBuilder = New XMLBLDR
            RaiseEvent StatusEvent("QuickBooks Queried")
            ' By this point the request has already been sent, so a cancel seen here only discards
            ' the response that came back.
            If gCancel = True Then
                RaiseEvent CancelEvent()
                Return New List(Of Vendor)()
            End If
            ' An empty gResponse means the send produced no reply, so GetAttributes and the walk
            ' are skipped.
            If gResponse = "" Then
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Vendor table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return New List(Of Vendor)
            End If
            ' This runs before gStatusCode is tested, in the same order as in the ListID version.
            Call GetAttributes(TableNameQB)
            If gStatusCode = "0" Then
                StatusCode = gStatusCode
                StatusSeverity = gStatusSeverity
                StatusMessage = gStatusMessage
                ' The caller receives the vendorList instance itself, so vendors added later
                ' through AddToVendorList also appear in the caller's list.
                WalkVendorQueryRs(Me.vendorList, "", False, False)
                Return Me.vendorList
            Else
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Vendor table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                ' A non-zero status leaves vendorList as the empty list created above and leaves
                ' the status properties untouched.
                Return New List(Of Vendor)()
            End If

        Catch e As Exception
            ' On this path the returned list is always new and empty, even if vendorList was
            ' partly filled before the exception.
            errorMsg = "Vendor table. ErrorExceptionMessage: " & e.Message
            RaiseEvent ErrorEvent("Vendor table. ErrorExceptionMessage: " & e.Message)
            Return New List(Of Vendor)()
        End Try
    End Function
    ''' <summary>
    ''' Returns True only when no error text was set and the status code is "0". Every failure sets
    ''' errorMsg and raises ErrorEvent.
    ''' </summary>
    Public Function DeleteVendorFromQuickBooksByListID(ByVal ListID As String, Optional ByRef errorMsg As String = "") As Boolean
        Try
            ' This exit runs before gError is cleared, so any value left there from an earlier
            ' call remains in place.
            If gConnected = False Then
                errorMsg = "No QuickBooks connection was found"
                RaiseEvent ErrorEvent("Vendor table: Error: No QuickBooks connection was found")
                Return False
            End If
            ' gError is cleared first so a message left over from an earlier call isn't read as a
            ' failure of this delete.
            gError = ""
            ' Nothing is read back from this call itself. The outcome is judged only from the
            ' shared gError, gResponseQBError and gStatusCode fields checked below.
            DeleteListRecordFromQB(ListID, TableNameQB)
            ' Three separate signals are checked in turn: the error text, a QuickBooks error in
            ' the response, and the status code. Any one of them fails the delete.
            If gError <> "" Then
                ' For example, if gError is "Object not found", errorMsg becomes "Error: Object
                ' not found. StatusMessage: " followed by gStatusMessage.
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Vendor table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return False
            End If
            'Any errors get out
            If gResponseQBError <> "" Then
                ' This message uses gResponseQBError in place of gError, because gError is known
                ' to be empty at this point.
                errorMsg = "Error: " & gResponseQBError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Vendor table: Error: " & gResponseQBError & ". StatusMessage: " & gStatusMessage)
                Return False
            End If
            If gStatusCode = "0" Then
                ' The status text joins "Record deleted.ListID: " directly to the ListID, with no
                ' space after the period.
                RaiseEvent StatusEvent("Record deleted.ListID: " + ListID)
                Return True
            Else
                ' gError is known to be empty here, so the reason for the failure reaches the
                ' caller only through gStatusMessage.
                errorMsg = "Error: " & gError & ". StatusMessage: " & gStatusMessage
                RaiseEvent ErrorEvent("Vendor table: Error: " & gError & ". StatusMessage: " & gStatusMessage)
                Return False
            End If
        Catch e As Exception
            ' An exception from the delete or the checks returns False. errorMsg gets the same
            ' "Vendor table." prefix as the event text.
            errorMsg = "Vendor table. ErrorExceptionMessage: " & e.Message
            RaiseEvent ErrorEvent("Vendor table. ErrorExceptionMessage: " & e.Message)
            Return False
        End Try
    End Function

#Region "Insert to list"
    ''' <summary>
    ''' Builds a Vendor from the given strings and appends it to vendorList. No value is parsed or
    ''' validated, and ListID and Name may be empty.
    ''' </summary>
    Public Function AddToVendorList(ByVal _ListID As String,
                                    ByVal _Name As String,
                                    Optional ByVal _TimeCreated As String = "",
                                    Optional ByVal _TimeModified As String = "",
                                    Optional ByVal _EditSequence As String = "",
                                    Optional ByVal _IsActive As String = "",
                                    Optional ByVal _CompanyName As String = "",
                                    Optional ByVal _Salutation As String = "",
                                    Optional ByVal _FirstName As String = "",
                                    Optional ByVal _MiddleName As String = "",
                                    Optional ByVal _LastName As String = "",
                                    Optional ByVal _VendorAddress_Addr1 As String = "",
                                    Optional ByVal _VendorAddress_Addr2 As String = "",
                                    Optional ByVal _VendorAddress_Addr3 As String = "",
                                    Optional ByVal _VendorAddress_Addr4 As String = "",
                                    Optional ByVal _VendorAddress_Addr5 As String = "",
                                    Optional ByVal _VendorAddress_City As String = "",
                                    Optional ByVal _VendorAddress_State As String = "",
                                    Optional ByVal _VendorAddress_PostalCode As String = "",
                                    Optional ByVal _VendorAddress_Country As String = "",
                                    Optional ByVal _VendorAddress_Note As String = "",
                                    Optional ByVal _Phone As String = "",
                                    Optional ByVal _Mobile As String = "",
                                    Optional ByVal _Pager As String = "",
                                    Optional ByVal _AltPhone As String = "",
                                    Optional ByVal _Fax As String = "",
                                    Optional ByVal _Email As String = "",
                                    Optional ByVal _Cc As String = "",
                                    Optional ByVal _Contact As String = "",
                                    Optional ByVal _AltContact As String = "",
                                    Optional ByVal _NameOnCheck As String = "",
                                    Optional ByVal _Notes As String = "",
                                    Optional ByVal _AccountNumber As String = "",
                                    Optional ByVal _VendorTypeRef_ListID As String = "",
                                    Optional ByVal _VendorTypeRef_FullName As String = "",
                                    Optional ByVal _TermsRef_ListID As String = "",
                                    Optional ByVal _TermsRef_FullName As String = "",
                                    Optional ByVal _CreditLimit As String = "",
                                    Optional ByVal _VendorTaxIdent As String = "",
                                    Optional ByVal _IsVendorEligibleFor1099 As String = "",
                                    Optional ByVal _Balance As String = "",
                                    Optional ByVal _OpenBalanceDate As String = "",
                                    Optional ByVal _CurrencyRef_ListID As String = "",
                                    Optional ByVal _CurrencyRef_FullName As String = "",
                                    Optional ByVal _BillingRateRef_ListID As String = "",
                                    Optional ByVal _BillingRateRef_FullName As String = "",
                                    Optional ByVal _SalesTaxCodeRef_ListID As String = "",
                                    Optional ByVal _SalesTaxCodeRef_FullName As String = "",
                                    Optional ByVal _SalesTaxCountry As String = "",
                                    Optional ByVal _IsSalesTaxAgency As String = "",
                                    Optional ByVal _SalesTaxReturnRef_ListID As String = "",
                                    Optional ByVal _SalesTaxReturnRef_FullName As String = "",
                                    Optional ByVal _TaxRegistrationNumber As String = "",
                                    Optional ByVal _ReportingPeriod As String = "",
                                    Optional ByVal _IsTaxTrackedOnPurchases As String = "",
                                    Optional ByVal _TaxOnPurchasesAccountRef_ListID As String = "",
                                    Optional ByVal _TaxOnPurchasesAccountRef_FullName As String = "",
                                    Optional ByVal _IsTaxTrackedOnSales As String = "",
                                    Optional ByVal _TaxOnSalesAccountRef_ListID As String = "",
                                    Optional ByVal _TaxOnSalesAccountRef_FullName As String = "",
                                    Optional ByVal _IsTaxOnTax As String = "",
                                    Optional ByVal _ClassRef_ListID As String = "",
                                    Optional ByVal _ClassRef_FullName As String = "",
                                    Optional ByVal _IsTaxAgency As String = "",
                                    Optional ByVal _JobTitle As String = "",
                                    Optional ByVal _ShipAddress_Addr1 As String = "",
                                    Optional ByVal _ShipAddress_Addr2 As String = "",
                                    Optional ByVal _ShipAddress_Addr3 As String = "",
                                    Optional ByVal _ShipAddress_Addr4 As String = "",
                                    Optional ByVal _ShipAddress_Addr5 As String = "",
                                    Optional ByVal _ShipAddress_City As String = "",
                                    Optional ByVal _ShipAddress_State As String = "",
                                    Optional ByVal _ShipAddress_PostalCode As String = "",
                                    Optional ByVal _ShipAddress_Country As String = "",
                                    Optional ByVal _ShipAddress_Note As String = "",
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
                                    Optional ByRef errorMsg As String = "") As Vendor
        ' Nothing is sent to QuickBooks here. The method works entirely on the in-memory
        ' vendorList.
        Try
            ' A new Vendor is built on every call, and the list is not checked for an existing
            ' ListID, so adding the same ListID twice gives two separate entries.
            Dim newVendor As New Vendor()
            With newVendor
                ' Every property is copied one-to-one from the parameter of the same name. A new
                ' field needs a new parameter, and a new assignment here as well.
                .ListID = _ListID
                .TimeCreated = _TimeCreated
                .TimeModified = _TimeModified
                .EditSequence = _EditSequence
                .Name = _Name
                ' IsActive is kept as text exactly as passed, so "true", "True" and "1" stay
                ' different strings on the Vendor.
                .IsActive = _IsActive
                .CompanyName = _CompanyName
                .Salutation = _Salutation
                .FirstName = _FirstName
                .MiddleName = _MiddleName
                .LastName = _LastName
                .VendorAddress_Addr1 = _VendorAddress_Addr1
                .VendorAddress_Addr2 = _VendorAddress_Addr2
                .VendorAddress_Addr3 = _VendorAddress_Addr3
                .VendorAddress_Addr4 = _VendorAddress_Addr4
                .VendorAddress_Addr5 = _VendorAddress_Addr5
                .VendorAddress_City = _VendorAddress_City
                .VendorAddress_State = _VendorAddress_State
                .VendorAddress_PostalCode = _VendorAddress_PostalCode
                .VendorAddress_Country = _VendorAddress_Country
                .VendorAddress_Note = _VendorAddress_Note
                .Phone = _Phone
                .Mobile = _Mobile
                .Pager = _Pager
                .AltPhone = _AltPhone
                .Fax = _Fax
                .Email = _Email
                .Cc = _Cc
                .Contact = _Contact
                .AltContact = _AltContact
                .NameOnCheck = _NameOnCheck
                .Notes = _Notes
                .AccountNumber = _AccountNumber
                .VendorTypeRef_ListID = _VendorTypeRef_ListID
                .VendorTypeRef_FullName = _VendorTypeRef_FullName
                .TermsRef_ListID = _TermsRef_ListID
                .TermsRef_FullName = _TermsRef_FullName
                ' CreditLimit keeps the text as passed. For example, "1,500.00" stays "1,500.00"
                ' and is not turned into a number.
                .CreditLimit = _CreditLimit
                .VendorTaxIdent = _VendorTaxIdent
                ' The eligibility flag is stored as text, just like IsActive, with no conversion
                ' to a Boolean.
                .IsVendorEligibleFor1099 = _IsVendorEligibleFor1099
                ' Balance is a string here, unlike the Balance filter in the Get methods, which is
                ' parsed with Decimal.Parse before it is sent.
                .Balance = _Balance
                ' OpenBalanceDate is kept as the given text. No date format is enforced.
                .OpenBalanceDate = _OpenBalanceDate
                .CurrencyRef_ListID = _CurrencyRef_ListID
                .CurrencyRef_FullName = _CurrencyRef_FullName
                .BillingRateRef_ListID = _BillingRateRef_ListID
                .BillingRateRef_FullName = _BillingRateRef_FullName
                .SalesTaxCodeRef_ListID = _SalesTaxCodeRef_ListID
                .SalesTaxCodeRef_FullName = _SalesTaxCodeRef_FullName
                .SalesTaxCountry = _SalesTaxCountry
                .IsSalesTaxAgency = _IsSalesTaxAgency
                .SalesTaxReturnRef_ListID = _SalesTaxReturnRef_ListID
                .SalesTaxReturnRef_FullName = _SalesTaxReturnRef_FullName
                .TaxRegistrationNumber = _TaxRegistrationNumber
                .ReportingPeriod = _ReportingPeriod
                .IsTaxTrackedOnPurchases = _IsTaxTrackedOnPurchases
                .TaxOnPurchasesAccountRef_ListID = _TaxOnPurchasesAccountRef_ListID
                .TaxOnPurchasesAccountRef_FullName = _TaxOnPurchasesAccountRef_FullName
                .IsTaxTrackedOnSales = _IsTaxTrackedOnSales
                .TaxOnSalesAccountRef_ListID = _TaxOnSalesAccountRef_ListID
                .TaxOnSalesAccountRef_FullName = _TaxOnSalesAccountRef_FullName
                .IsTaxOnTax = _IsTaxOnTax
                ' The ClassRef fields are stored as given. Nothing here ties them to the class
                ' used in an earlier Get call.
                .ClassRef_ListID = _ClassRef_ListID
                .ClassRef_FullName = _ClassRef_FullName
                .IsTaxAgency = _IsTaxAgency
                .JobTitle = _JobTitle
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
                ' CustomField1 through CustomField15 map by number to the matching parameters, so
                ' each slot holds exactly the text passed for it.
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
                ' ExternalGUID is stored as text, and its form is not checked.
                .ExternalGUID = _ExternalGUID
                .UserData = _UserData
                ' Operation is copied as text. Nothing in this method acts on its value.
                .Operation = _Operation
            End With
            ' vendorList must already exist; a Get call creates it. If it is Nothing, the Add
            ' throws and the catch below returns a blank Vendor.
            vendorList.Add(newVendor)
            ' The caller gets the same instance that was added to vendorList, so changes made to
            ' it later also show in the list.
            Return newVendor
        Catch ex As Exception
            ' Unlike the Get and Delete methods, errorMsg here gets the bare exception message,
            ' without the "Vendor table." prefix that the event text carries.
            errorMsg = ex.Message
            ' ErrorEvent is raised before the method returns. Because events are synchronous,
            ' handlers run while errorMsg already holds the message.
            RaiseEvent ErrorEvent("Vendor table. ErrorExceptionMessage: " & ex.Message)
            ' On failure the returned Vendor is a new blank one that is not in vendorList. Callers
            ' must check errorMsg or ErrorEvent, not test for Nothing.
            Return New Vendor()
        End Try
    End Function
#End Region
End Class
