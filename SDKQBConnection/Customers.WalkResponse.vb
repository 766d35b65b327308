' Turns customer response XML into Customer objects. WalkCustomerQueryRs loads the response text
' and picks the first CustomerQueryRs, CustomerAddRs or CustomerModRs element. It then hands each
' CustomerRet element to WalkCustomerRet, which fills one Customer and appends it to the caller's
' list. Child elements become sub-records on that Customer: ship-to addresses, additional
' contacts, contacts with their own additional contacts, and additional notes. Each sub-record is
' keyed back to its parent's ListID and numbered with a 1-based SeqNum. Both methods rely on
' shared state (gCancel, gResponse, gStatusCode, gResponseNode, gError,
' gSupportSubTablesPopulate), stop early when gCancel is set, and record failures in gError
' instead of throwing.
Option Strict Off
Imports System.Xml
Imports DataAccessNS.DatabaseUtilitiesClass
Imports Enumerations
Imports SDKQBConnection.DataClasses

Partial Public Class Customers

    ''' <summary>
    ''' Delegate signatures for progress notifications: a bare cancel signal, an error carrying its
    ''' message text, a record update carrying how many records were sent out of the total, and a
    ''' status carrying a status text.
    ''' </summary>
    Public Delegate Sub CancelEventEventHandler()
    Public Delegate Sub ErrorEventEventHandler(_Message As String)
    Public Delegate Sub RecordEventEventHandler(_CountSent As Integer, _CountTotal As Integer)
    Public Delegate Sub StatusEventEventHandler(_Status As String)

#Region "QuickBooks SDK Response methods"
    ''' <summary>
    ''' Parses one response and appends a Customer to _customerList for every CustomerRet found. It
    ''' reads _Response when given, otherwise the shared gResponse. _AddRs and _ModRs select which
    ''' response element to look for, and the default is the query response. Nothing is returned;
    ''' the caller inspects _customerList for results and gError for failure. The list is only
    ''' appended to, never cleared, so records from earlier calls stay in it.
    ''' </summary>
    Private Sub WalkCustomerQueryRs(_customerList As List(Of Customer), Optional _Response As String = "", Optional _AddRs As Boolean = False, Optional _ModRs As Boolean = False)
        Try
            ' A cancel requested before the call starts leaves the list untouched and does not
            ' load the XML.
            If gCancel Then Exit Sub
            Dim qbXML As New XmlDocument
            ' An empty _Response string means "use gResponse". A caller therefore cannot pass an
            ' empty document on purpose; it would silently parse gResponse instead.
            If _Response <> "" Then
                qbXML.LoadXml(_Response)
            Else
                qbXML.LoadXml(gResponse)
            End If

            Dim gResponseList As XmlNodeList
            ' _AddRs is checked first, so if both flags are True the add response wins and _ModRs
            ' is ignored. With both False the query response tag is used.
            If _AddRs Then
                gResponseList = qbXML.GetElementsByTagName("CustomerAddRs")
            ElseIf _ModRs Then
                gResponseList = qbXML.GetElementsByTagName("CustomerModRs")
            Else
                gResponseList = qbXML.GetElementsByTagName("CustomerQueryRs")
            End If

            ' A document without the expected response element produces no records and no error.
            ' _customerList and gError are left exactly as they were.
            If gResponseList.Count > 0 Then
                ' Only the first matching response element is used. It is stored in the shared
                ' gResponseNode, so other code reading that field sees the element from the last
                ' parse.
                gResponseNode = gResponseList.Item(0)
                ' The status code is converted to an integer and only non-negative values let the
                ' records be walked. For example, "0" or "500" proceed, while "-1" skips all
                ' records. A status that cannot be converted throws, and the catch below records
                ' the message in gError.
                If Convert.ToInt32(gStatusCode) >= 0 Then
                    ' The leading // in the XPath makes the search start at the document root
                    ' rather than at gResponseNode. As a result, CustomerRet elements anywhere in
                    ' the document are walked, not only those inside the first response element.
                    Dim customerNodes As XmlNodeList = gResponseNode.SelectNodes("//CustomerRet")
                    Dim counter As Integer
                    For counter = 0 To customerNodes.Count - 1
                        ' Cancel is checked before each record. Records already appended stay in
                        ' _customerList, so a cancelled run leaves a partial list.
                        If gCancel Then
                            Exit For
                        End If
                        Dim CustomerRet As XmlNode = customerNodes.Item(counter)
                        ' WalkCustomerRet catches its own exceptions. A record that fails to parse
                        ' is skipped and the loop moves on to the next CustomerRet.
                        WalkCustomerRet(CustomerRet, _customerList)
                    Next
                End If

            End If
        Catch ex As Exception
            ' Exceptions from loading or reading the XML are not rethrown; only the message is
            ' kept in gError. Callers must check gError to tell a failed parse apart from an empty
            ' result.
            gError = ex.Message
        End Try
    End Sub
    ''' <summary>
    ''' Builds one Customer from a CustomerRet node and appends it to _customerList. Every scalar
    ''' field is assigned only when its child element exists; otherwise the Customer keeps its
    ''' default value. Each lookup uses a relative ./ path, so only the node's own children are
    ''' read. Repeating child elements are gathered into the Customer's sub-lists in document order.
    ''' </summary>
    Private Sub WalkCustomerRet(CustomerRet As XmlNode, _customerList As List(Of Customer))
        Try
            ' Checked once per record; a cancel does not interrupt a record that is already being
            ' built.
            If gCancel Then Exit Sub
            ' A null node is ignored, so nothing is added for it.
            If CustomerRet Is Nothing Then Exit Sub
            Dim _customer As New Customer
            With _customer
                ' ListID is read first because every sub-record below copies it into PARENT_IDKEY.
                ' If the element is missing, the sub-records get whatever default ListID the
                ' Customer holds. Each field performs the same XPath lookup twice: once for the
                ' existence test and once to read InnerText.
                If CustomerRet.SelectSingleNode("./ListID") IsNot Nothing Then .ListID = CustomerRet.SelectSingleNode("./ListID").InnerText
                If CustomerRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then .TimeCreated = CustomerRet.SelectSingleNode("./TimeCreated").InnerText
                If CustomerRet.SelectSingleNode("./TimeModified") IsNot Nothing Then .TimeModified = CustomerRet.SelectSingleNode("./TimeModified").InnerText
                If CustomerRet.SelectSingleNode("./EditSequence") IsNot Nothing Then .EditSequence = CustomerRet.SelectSingleNode("./EditSequence").InnerText
                If CustomerRet.SelectSingleNode("./Name") IsNot Nothing Then .Name = CustomerRet.SelectSingleNode("./Name").InnerText
                If CustomerRet.SelectSingleNode("./FullName") IsNot Nothing Then .FullName = CustomerRet.SelectSingleNode("./FullName").InnerText
                ' With Option Strict Off, the InnerText string is assigned to the property through
                ' implicit conversion. If a property is not a String and the text cannot be
                ' converted, the exception drops this whole record in the catch below.
                If CustomerRet.SelectSingleNode("./IsActive") IsNot Nothing Then .IsActive = CustomerRet.SelectSingleNode("./IsActive").InnerText
                ' Reference elements are tested as a whole first and then each of their ListID and
                ' FullName children separately. A reference with only a FullName therefore sets
                ' only the FullName property.
                If CustomerRet.SelectSingleNode("./ClassRef") IsNot Nothing Then
                    If CustomerRet.SelectSingleNode("./ClassRef/ListID") IsNot Nothing Then .ClassRef_ListID = CustomerRet.SelectSingleNode("./ClassRef/ListID").InnerText
                    If CustomerRet.SelectSingleNode("./ClassRef/FullName") IsNot Nothing Then .ClassRef_FullName = CustomerRet.SelectSingleNode("./ClassRef/FullName").InnerText
                End If
                If CustomerRet.SelectSingleNode("./ParentRef") IsNot Nothing Then
                    If CustomerRet.SelectSingleNode("./ParentRef/ListID") IsNot Nothing Then .ParentRef_ListID = CustomerRet.SelectSingleNode("./ParentRef/ListID").InnerText
                    If CustomerRet.SelectSingleNode("./ParentRef/FullName") IsNot Nothing Then .ParentRef_FullName = CustomerRet.SelectSingleNode("./ParentRef/FullName").InnerText
                End If
                If CustomerRet.SelectSingleNode("./Sublevel") IsNot Nothing Then .Sublevel = CustomerRet.SelectSingleNode("./Sublevel").InnerText
                If CustomerRet.SelectSingleNode("./CompanyName") IsNot Nothing Then .CompanyName = CustomerRet.SelectSingleNode("./CompanyName").InnerText
                If CustomerRet.SelectSingleNode("./Salutation") IsNot Nothing Then .Salutation = CustomerRet.SelectSingleNode("./Salutation").InnerText
                If CustomerRet.SelectSingleNode("./FirstName") IsNot Nothing Then .FirstName = CustomerRet.SelectSingleNode("./FirstName").InnerText
                If CustomerRet.SelectSingleNode("./MiddleName") IsNot Nothing Then .MiddleName = CustomerRet.SelectSingleNode("./MiddleName").InnerText
                If CustomerRet.SelectSingleNode("./LastName") IsNot Nothing Then .LastName = CustomerRet.SelectSingleNode("./LastName").InnerText
                If CustomerRet.SelectSingleNode("./Suffix") IsNot Nothing Then .Suffix = CustomerRet.SelectSingleNode("./Suffix").InnerText
                If CustomerRet.SelectSingleNode("./BillAddress") IsNot Nothing Then
                    If CustomerRet.SelectSingleNode("./BillAddress/Addr1") IsNot Nothing Then .BillAddress_Addr1 = CustomerRet.SelectSingleNode("./BillAddress/Addr1").InnerText
                    If CustomerRet.SelectSingleNode("./BillAddress/Addr2") IsNot Nothing Then .BillAddress_Addr2 = CustomerRet.SelectSingleNode("./BillAddress/Addr2").InnerText
                    If CustomerRet.SelectSingleNode("./BillAddress/Addr3") IsNot Nothing Then .BillAddress_Addr3 = CustomerRet.SelectSingleNode("./BillAddress/Addr3").InnerText
                    If CustomerRet.SelectSingleNode("./BillAddress/Addr4") IsNot Nothing Then .BillAddress_Addr4 = CustomerRet.SelectSingleNode("./BillAddress/Addr4").InnerText
                    If CustomerRet.SelectSingleNode("./BillAddress/Addr5") IsNot Nothing Then .BillAddress_Addr5 = CustomerRet.SelectSingleNode("./BillAddress/Addr5").InnerText
                    If CustomerRet.SelectSingleNode("./BillAddress/City") IsNot Nothing Then .BillAddress_City = CustomerRet.SelectSingleNode("./BillAddress/City").InnerText
                    If CustomerRet.SelectSingleNode("./BillAddress/State") IsNot Nothing Then .BillAddress_State = CustomerRet.SelectSingleNode("./BillAddress/State").InnerText
                    If CustomerRet.SelectSingleNode("./BillAddress/PostalCode") IsNot Nothing Then .BillAddress_PostalCode = CustomerRet.SelectSingleNode("./BillAddress/PostalCode").InnerText
                    If CustomerRet.SelectSingleNode("./BillAddress/Country") IsNot Nothing Then .BillAddress_Country = CustomerRet.SelectSingleNode("./BillAddress/Country").InnerText
                    If CustomerRet.SelectSingleNode("./BillAddress/Note") IsNot Nothing Then .BillAddress_Note = CustomerRet.SelectSingleNode("./BillAddress/Note").InnerText
                End If
                If CustomerRet.SelectSingleNode("./ShipAddress") IsNot Nothing Then
                    If CustomerRet.SelectSingleNode("./ShipAddress/Addr1") IsNot Nothing Then .ShipAddress_Addr1 = CustomerRet.SelectSingleNode("./ShipAddress/Addr1").InnerText
                    If CustomerRet.SelectSingleNode("./ShipAddress/Addr2") IsNot Nothing Then .ShipAddress_Addr2 = CustomerRet.SelectSingleNode("./ShipAddress/Addr2").InnerText
                    If CustomerRet.SelectSingleNode("./ShipAddress/Addr3") IsNot Nothing Then .ShipAddress_Addr3 = CustomerRet.SelectSingleNode("./ShipAddress/Addr3").InnerText
                    If CustomerRet.SelectSingleNode("./ShipAddress/Addr4") IsNot Nothing Then .ShipAddress_Addr4 = CustomerRet.SelectSingleNode("./ShipAddress/Addr4").InnerText
                    If CustomerRet.SelectSingleNode("./ShipAddress/Addr5") IsNot Nothing Then .ShipAddress_Addr5 = CustomerRet.SelectSingleNode("./ShipAddress/Addr5").InnerText
                    If CustomerRet.SelectSingleNode("./ShipAddress/City") IsNot Nothing Then .ShipAddress_City = CustomerRet.SelectSingleNode("./ShipAddress/City").InnerText
                    If CustomerRet.SelectSingleNode("./ShipAddress/State") IsNot Nothing Then .ShipAddress_State = CustomerRet.SelectSingleNode("./ShipAddress/State").InnerText
                    If CustomerRet.SelectSingleNode("./ShipAddress/PostalCode") IsNot Nothing Then .ShipAddress_PostalCode = CustomerRet.SelectSingleNode("./ShipAddress/PostalCode").InnerText
                    If CustomerRet.SelectSingleNode("./ShipAddress/Country") IsNot Nothing Then .ShipAddress_Country = CustomerRet.SelectSingleNode("./ShipAddress/Country").InnerText
                    If CustomerRet.SelectSingleNode("./ShipAddress/Note") IsNot Nothing Then .ShipAddress_Note = CustomerRet.SelectSingleNode("./ShipAddress/Note").InnerText
                End If
                If CustomerRet.SelectSingleNode("./Phone") IsNot Nothing Then .Phone = CustomerRet.SelectSingleNode("./Phone").InnerText
                If CustomerRet.SelectSingleNode("./Mobile") IsNot Nothing Then .Mobile = CustomerRet.SelectSingleNode("./Mobile").InnerText
                If CustomerRet.SelectSingleNode("./Pager") IsNot Nothing Then .Pager = CustomerRet.SelectSingleNode("./Pager").InnerText
                If CustomerRet.SelectSingleNode("./AltPhone") IsNot Nothing Then .AltPhone = CustomerRet.SelectSingleNode("./AltPhone").InnerText
                If CustomerRet.SelectSingleNode("./Fax") IsNot Nothing Then .Fax = CustomerRet.SelectSingleNode("./Fax").InnerText
                If CustomerRet.SelectSingleNode("./Email") IsNot Nothing Then .Email = CustomerRet.SelectSingleNode("./Email").InnerText
                If CustomerRet.SelectSingleNode("./Contact") IsNot Nothing Then .Contact = CustomerRet.SelectSingleNode("./Contact").InnerText
                If CustomerRet.SelectSingleNode("./AltContact") IsNot Nothing Then .AltContact = CustomerRet.SelectSingleNode("./AltContact").InnerText
                If CustomerRet.SelectSingleNode("./CustomerTypeRef") IsNot Nothing Then
                    If CustomerRet.SelectSingleNode("./CustomerTypeRef/ListID") IsNot Nothing Then .CustomerTypeRef_ListID = CustomerRet.SelectSingleNode("./CustomerTypeRef/ListID").InnerText
                    If CustomerRet.SelectSingleNode("./CustomerTypeRef/FullName") IsNot Nothing Then .CustomerTypeRef_FullName = CustomerRet.SelectSingleNode("./CustomerTypeRef/FullName").InnerText
                End If
                If CustomerRet.SelectSingleNode("./TermsRef") IsNot Nothing Then
                    If CustomerRet.SelectSingleNode("./TermsRef/ListID") IsNot Nothing Then .TermsRef_ListID = CustomerRet.SelectSingleNode("./TermsRef/ListID").InnerText
                    If CustomerRet.SelectSingleNode("./TermsRef/FullName") IsNot Nothing Then .TermsRef_FullName = CustomerRet.SelectSingleNode("./TermsRef/FullName").InnerText
                End If
                If CustomerRet.SelectSingleNode("./SalesRepRef") IsNot Nothing Then
                    If CustomerRet.SelectSingleNode("./SalesRepRef/ListID") IsNot Nothing Then .SalesRepRef_ListID = CustomerRet.SelectSingleNode("./SalesRepRef/ListID").InnerText
                    If CustomerRet.SelectSingleNode("./SalesRepRef/FullName") IsNot Nothing Then .SalesRepRef_FullName = CustomerRet.SelectSingleNode("./SalesRepRef/FullName").InnerText
                End If
                ' Balance, TotalBalance and CreditLimit are taken as raw text. Any numeric
                ' conversion happens only through the property assignment itself.
                If CustomerRet.SelectSingleNode("./Balance") IsNot Nothing Then .Balance = CustomerRet.SelectSingleNode("./Balance").InnerText
                If CustomerRet.SelectSingleNode("./TotalBalance") IsNot Nothing Then .TotalBalance = CustomerRet.SelectSingleNode("./TotalBalance").InnerText
                If CustomerRet.SelectSingleNode("./SalesTaxCodeRef") IsNot Nothing Then
                    If CustomerRet.SelectSingleNode("./SalesTaxCodeRef/ListID") IsNot Nothing Then .SalesTaxCodeRef_ListID = CustomerRet.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                    If CustomerRet.SelectSingleNode("./SalesTaxCodeRef/FullName") IsNot Nothing Then .SalesTaxCodeRef_FullName = CustomerRet.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                End If
                If CustomerRet.SelectSingleNode("./ItemSalesTaxRef") IsNot Nothing Then
                    If CustomerRet.SelectSingleNode("./ItemSalesTaxRef/ListID") IsNot Nothing Then .ItemSalesTaxRef_ListID = CustomerRet.SelectSingleNode("./ItemSalesTaxRef/ListID").InnerText
                    If CustomerRet.SelectSingleNode("./ItemSalesTaxRef/FullName") IsNot Nothing Then .ItemSalesTaxRef_FullName = CustomerRet.SelectSingleNode("./ItemSalesTaxRef/FullName").InnerText
                End If
                If CustomerRet.SelectSingleNode("./SalesTaxCountry") IsNot Nothing Then .SalesTaxCountry = CustomerRet.SelectSingleNode("./SalesTaxCountry").InnerText
                If CustomerRet.SelectSingleNode("./ResaleNumber") IsNot Nothing Then .ResaleNumber = CustomerRet.SelectSingleNode("./ResaleNumber").InnerText
                If CustomerRet.SelectSingleNode("./AccountNumber") IsNot Nothing Then .AccountNumber = CustomerRet.SelectSingleNode("./AccountNumber").InnerText
                If CustomerRet.SelectSingleNode("./CreditLimit") IsNot Nothing Then .CreditLimit = CustomerRet.SelectSingleNode("./CreditLimit").InnerText
                If CustomerRet.SelectSingleNode("./PreferredPaymentMethodRef") IsNot Nothing Then
                    ' The PreferredPaymentMethodRef children are stored in the
                    ' PFDPaymentMethodRef_ properties; the property names differ from the element
                    ' name.
                    If CustomerRet.SelectSingleNode("./PreferredPaymentMethodRef/ListID") IsNot Nothing Then .PFDPaymentMethodRef_ListID = CustomerRet.SelectSingleNode("./PreferredPaymentMethodRef/ListID").InnerText
                    If CustomerRet.SelectSingleNode("./PreferredPaymentMethodRef/FullName") IsNot Nothing Then .PFDPaymentMethodRef_FullName = CustomerRet.SelectSingleNode("./PreferredPaymentMethodRef/FullName").InnerText
                End If
                ' The CreditCardInfo fields have no guard on the parent element. When
                ' CreditCardInfo is absent, each child lookup simply returns Nothing and the field
                ' keeps its default.
                If CustomerRet.SelectSingleNode("./CreditCardInfo/CreditCardNumber") IsNot Nothing Then .CreditCardNumber = CustomerRet.SelectSingleNode("./CreditCardInfo/CreditCardNumber").InnerText
                If CustomerRet.SelectSingleNode("./CreditCardInfo/ExpirationMonth") IsNot Nothing Then .ExpirationMonth = CustomerRet.SelectSingleNode("./CreditCardInfo/ExpirationMonth").InnerText
                If CustomerRet.SelectSingleNode("./CreditCardInfo/ExpirationYear") IsNot Nothing Then .ExpirationYear = CustomerRet.SelectSingleNode("./CreditCardInfo/ExpirationYear").InnerText
                If CustomerRet.SelectSingleNode("./CreditCardInfo/NameOnCard") IsNot Nothing Then .NameOnCard = CustomerRet.SelectSingleNode("./CreditCardInfo/NameOnCard").InnerText
                If CustomerRet.SelectSingleNode("./CreditCardInfo/CreditCardAddress") IsNot Nothing Then .CreditCardAddress = CustomerRet.SelectSingleNode("./CreditCardInfo/CreditCardAddress").InnerText
                If CustomerRet.SelectSingleNode("./CreditCardInfo/CreditCardPostalCode") IsNot Nothing Then .CreditCardPostalCode = CustomerRet.SelectSingleNode("./CreditCardInfo/CreditCardPostalCode").InnerText
                If CustomerRet.SelectSingleNode("./JobStatus") IsNot Nothing Then .JobStatus = CustomerRet.SelectSingleNode("./JobStatus").InnerText
                If CustomerRet.SelectSingleNode("./JobStartDate") IsNot Nothing Then .JobStartDate = CustomerRet.SelectSingleNode("./JobStartDate").InnerText
                If CustomerRet.SelectSingleNode("./JobProjectedEndDate") IsNot Nothing Then .JobProjectedEndDate = CustomerRet.SelectSingleNode("./JobProjectedEndDate").InnerText
                If CustomerRet.SelectSingleNode("./JobEndDate") IsNot Nothing Then .JobEndDate = CustomerRet.SelectSingleNode("./JobEndDate").InnerText
                If CustomerRet.SelectSingleNode("./JobDesc") IsNot Nothing Then .JobDesc = CustomerRet.SelectSingleNode("./JobDesc").InnerText
                If CustomerRet.SelectSingleNode("./JobTypeRef") IsNot Nothing Then
                    If CustomerRet.SelectSingleNode("./JobTypeRef/ListID") IsNot Nothing Then .JobTypeRef_ListID = CustomerRet.SelectSingleNode("./JobTypeRef/ListID").InnerText
                    If CustomerRet.SelectSingleNode("./JobTypeRef/FullName") IsNot Nothing Then .JobTypeRef_FullName = CustomerRet.SelectSingleNode("./JobTypeRef/FullName").InnerText
                End If
                If CustomerRet.SelectSingleNode("./Notes") IsNot Nothing Then .Notes = CustomerRet.SelectSingleNode("./Notes").InnerText
                If CustomerRet.SelectSingleNode("./PriceLevelRef") IsNot Nothing Then
                    If CustomerRet.SelectSingleNode("./PriceLevelRef/ListID") IsNot Nothing Then .PriceLevelRef_ListID = CustomerRet.SelectSingleNode("./PriceLevelRef/ListID").InnerText
                    If CustomerRet.SelectSingleNode("./PriceLevelRef/FullName") IsNot Nothing Then .PriceLevelRef_FullName = CustomerRet.SelectSingleNode("./PriceLevelRef/FullName").InnerText
                End If
                If CustomerRet.SelectSingleNode("./TaxRegistrationNumber") IsNot Nothing Then .TaxRegistrationNumber = CustomerRet.SelectSingleNode("./TaxRegistrationNumber").InnerText
                If CustomerRet.SelectSingleNode("./CurrencyRef") IsNot Nothing Then
                    If CustomerRet.SelectSingleNode("./CurrencyRef/ListID") IsNot Nothing Then .CurrencyRef_ListID = CustomerRet.SelectSingleNode("./CurrencyRef/ListID").InnerText
                    If CustomerRet.SelectSingleNode("./CurrencyRef/FullName") IsNot Nothing Then .CurrencyRef_FullName = CustomerRet.SelectSingleNode("./CurrencyRef/FullName").InnerText
                End If
                If CustomerRet.SelectSingleNode("./DeliveryMethod") IsNot Nothing Then .DeliveryMethod = CustomerRet.SelectSingleNode("./DeliveryMethod").InnerText
                If CustomerRet.SelectSingleNode("./JobTitle") IsNot Nothing Then .JobTitle = CustomerRet.SelectSingleNode("./JobTitle").InnerText
                If CustomerRet.SelectSingleNode("./Cc") IsNot Nothing Then .Cc = CustomerRet.SelectSingleNode("./Cc").InnerText
                If CustomerRet.SelectSingleNode("./PreferredDeliveryMethod") IsNot Nothing Then .PreferredDeliveryMethod = CustomerRet.SelectSingleNode("./PreferredDeliveryMethod").InnerText
                If CustomerRet.SelectSingleNode("./ExternalGUID") IsNot Nothing Then .ExternalGUID = CustomerRet.SelectSingleNode("./ExternalGUID").InnerText
                'Custom Field
                Dim XmldoclistCustom As XmlNodeList = CustomerRet.SelectNodes("./DataExtRet")
                If (XmldoclistCustom IsNot Nothing) Then

                    ' The table name, the DataExtRet nodes and the fifteen CustomField properties
                    ' are passed to SetCustomFieldByTableNameQB. That call is the only place
                    ' custom field values from the response come into play here.
                    SetCustomFieldByTableNameQB(TableNameQB, XmldoclistCustom, .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, .CustomField6, .CustomField7, .CustomField8, .CustomField9, .CustomField10, .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)
                End If
                ' Ship-to addresses are collected only when gSupportSubTablesPopulate is set. The
                ' additional contact, contact and note lists below are always collected.
                If ( _
gSupportSubTablesPopulate) Then
                    Dim xmlDocLstShipToAddress As XmlNodeList
                    xmlDocLstShipToAddress = CustomerRet.SelectNodes("./ShipToAddress")
                    If xmlDocLstShipToAddress IsNot Nothing Then
                        Dim iShipToAddressRet As Integer = 0
                        ' This initial instance is replaced at the top of every pass. A fresh
                        ' object per address is what keeps each list entry distinct. Reusing one
                        ' object would leave every entry pointing at the last address read.
                        Dim shipToAddress As New ShipToAddressRet

                        For iShipToAddressRet = 0 To xmlDocLstShipToAddress.Count - 1
                            shipToAddress = New ShipToAddressRet
                            Dim _shipToAddressRet As XmlNode = xmlDocLstShipToAddress.Item(iShipToAddressRet)
                            With shipToAddress
                                If _shipToAddressRet.SelectSingleNode("./Name") IsNot Nothing Then .Name = _shipToAddressRet.SelectSingleNode("./Name").InnerText
                                If _shipToAddressRet.SelectSingleNode("./Addr1") IsNot Nothing Then .Addr1 = _shipToAddressRet.SelectSingleNode("./Addr1").InnerText
                                If _shipToAddressRet.SelectSingleNode("./Addr2") IsNot Nothing Then .Addr2 = _shipToAddressRet.SelectSingleNode("./Addr2").InnerText
                                If _shipToAddressRet.SelectSingleNode("./Addr3") IsNot Nothing Then .Addr3 = _shipToAddressRet.SelectSingleNode("./Addr3").InnerText
                                If _shipToAddressRet.SelectSingleNode("./Addr4") IsNot Nothing Then .Addr4 = _shipToAddressRet.SelectSingleNode("./Addr4").InnerText
                                If _shipToAddressRet.SelectSingleNode("./Addr5") IsNot Nothing Then .Addr5 = _shipToAddressRet.SelectSingleNode("./Addr5").InnerText
                                If _shipToAddressRet.SelectSingleNode("./City") IsNot Nothing Then .City = _shipToAddressRet.SelectSingleNode("./City").InnerText
                                If _shipToAddressRet.SelectSingleNode("./State") IsNot Nothing Then .State = _shipToAddressRet.SelectSingleNode("./State").InnerText
                                If _shipToAddressRet.SelectSingleNode("./PostalCode") IsNot Nothing Then .PostalCode = _shipToAddressRet.SelectSingleNode("./PostalCode").InnerText
                                If _shipToAddressRet.SelectSingleNode("./Country") IsNot Nothing Then .Country = _shipToAddressRet.SelectSingleNode("./Country").InnerText
                                ' The Note element is stored in the Notes property.
                                If _shipToAddressRet.SelectSingleNode("./Note") IsNot Nothing Then .Notes = _shipToAddressRet.SelectSingleNode("./Note").InnerText
                                If _shipToAddressRet.SelectSingleNode("./DefaultShipTo") IsNot Nothing Then .DefaultShipTo = _shipToAddressRet.SelectSingleNode("./DefaultShipTo").InnerText
                            End With
                            ' Each address is tied to the customer's ListID and numbered from 1 in
                            ' document order. For example, three ShipToAddress children get SeqNum
                            ' 1, 2 and 3, all with the same PARENT_IDKEY.
                            shipToAddress.PARENT_IDKEY = _customer.ListID
                            shipToAddress.SeqNum = iShipToAddressRet + 1
                            _customer.shipToAddressRetList.Add(shipToAddress)
                        Next
                    End If
                End If
                ' Despite its name, this list holds the customer's AdditionalContactRef nodes, and
                ' the loop variables reuse the ship-to names. Each entry keeps only ContactName
                ' and ContactValue.
                Dim xmlShipToAddressRet As XmlNodeList
                xmlShipToAddressRet = CustomerRet.SelectNodes("./AdditionalContactRef")
                If xmlShipToAddressRet IsNot Nothing Then
                    Dim iShipToAddressRet As Integer = 0
                    Dim additionalContactRef As New AdditionalContact

                    For iShipToAddressRet = 0 To xmlShipToAddressRet.Count - 1
                        additionalContactRef = New AdditionalContact
                        Dim _shipToAddressRet As XmlNode = xmlShipToAddressRet.Item(iShipToAddressRet)
                        With additionalContactRef
                            If _shipToAddressRet.SelectSingleNode("./ContactName") IsNot Nothing Then .ContactName = _shipToAddressRet.SelectSingleNode("./ContactName").InnerText
                            If _shipToAddressRet.SelectSingleNode("./ContactValue") IsNot Nothing Then .ContactValue = _shipToAddressRet.SelectSingleNode("./ContactValue").InnerText
                        End With

                        additionalContactRef.PARENT_IDKEY = _customer.ListID
                        ' SeqNum restarts at 1 for each customer and for each kind of sub-list, so
                        ' it is unique only within one parent's list.
                        additionalContactRef.SeqNum = iShipToAddressRet + 1
                        _customer.additionalContactList.Add(additionalContactRef)
                    Next
                End If
                Dim xmlContactsRet As XmlNodeList
                xmlContactsRet = CustomerRet.SelectNodes("./ContactsRet")
                If xmlContactsRet IsNot Nothing Then
                    Dim iContactsRet As Integer = 0
                    Dim contactsItem As New ContactsRet
                    Dim _contactsRet As XmlNode

                    For iContactsRet = 0 To xmlContactsRet.Count - 1
                        contactsItem = New ContactsRet
                        _contactsRet = xmlContactsRet.Item(iContactsRet)
                        With contactsItem
                            ' The contact's own ListID is set before its nested loop runs. The
                            ' nested additional contacts below copy it as their PARENT_IDKEY, so
                            ' this order must be kept.
                            If _contactsRet.SelectSingleNode("./ListID") IsNot Nothing Then .ListID = _contactsRet.SelectSingleNode("./ListID").InnerText
                            If _contactsRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then .TimeCreated = _contactsRet.SelectSingleNode("./TimeCreated").InnerText
                            If _contactsRet.SelectSingleNode("./TimeModified") IsNot Nothing Then .TimeModified = _contactsRet.SelectSingleNode("./TimeModified").InnerText
                            If _contactsRet.SelectSingleNode("./EditSequence") IsNot Nothing Then .EditSequence = _contactsRet.SelectSingleNode("./EditSequence").InnerText
                            If _contactsRet.SelectSingleNode("./Contact") IsNot Nothing Then .Contact = _contactsRet.SelectSingleNode("./Contact").InnerText
                            If _contactsRet.SelectSingleNode("./Salutation") IsNot Nothing Then .Salutation = _contactsRet.SelectSingleNode("./Salutation").InnerText
                            If _contactsRet.SelectSingleNode("./FirstName") IsNot Nothing Then .FirstName = _contactsRet.SelectSingleNode("./FirstName").InnerText
                            If _contactsRet.SelectSingleNode("./MiddleName") IsNot Nothing Then .MiddleName = _contactsRet.SelectSingleNode("./MiddleName").InnerText
                            If _contactsRet.SelectSingleNode("./LastName") IsNot Nothing Then .LastName = _contactsRet.SelectSingleNode("./LastName").InnerText
                            If _contactsRet.SelectSingleNode("./JobTitle") IsNot Nothing Then .JobTitle = _contactsRet.SelectSingleNode("./JobTitle").InnerText

                            Dim xmlContactsRetLst As XmlNodeList
                            xmlContactsRetLst = _contactsRet.SelectNodes("./AdditionalContactRef")
                            If xmlContactsRetLst IsNot Nothing Then
                                Dim iContactsRetLst As Integer = 0
                                Dim contactsRetLst As New AdditionalContact
                                Dim _contactsRetLst As XmlNode

                                ' Each contact's AdditionalContactRef children get their own
                                ' numbering. It starts at 1 for every contact.
                                For iContactsRetLst = 0 To xmlContactsRetLst.Count - 1
                                    contactsRetLst = New AdditionalContact
                                    _contactsRetLst = xmlContactsRetLst.Item(iContactsRetLst)
                                    With contactsRetLst
                                        If _contactsRetLst.SelectSingleNode("./ContactName") IsNot Nothing Then .ContactName = _contactsRetLst.SelectSingleNode("./ContactName").InnerText
                                        If _contactsRetLst.SelectSingleNode("./ContactValue") IsNot Nothing Then .ContactValue = _contactsRetLst.SelectSingleNode("./ContactValue").InnerText
                                    End With

                                    ' Nested additional contacts point at the contact's ListID,
                                    ' not the customer's. The customer-level additional contacts
                                    ' above use the customer's ListID instead.
                                    contactsRetLst.PARENT_IDKEY = contactsItem.ListID
                                    contactsRetLst.SeqNum = iContactsRetLst + 1
                                    contactsItem.additionalContactList.Add(contactsRetLst)
                                Next
                            End If
                        End With
                        ' The contact itself is keyed to the customer and appended only after its
                        ' nested list is complete.
                        contactsItem.PARENT_IDKEY = _customer.ListID
                        contactsItem.SeqNum = iContactsRet + 1
                        _customer.contactsRetList.Add(contactsItem)
                    Next
                End If
                Dim xmlAdditionalNotes As XmlNodeList
                xmlAdditionalNotes = CustomerRet.SelectNodes("./AdditionalNotesRet")
                If xmlAdditionalNotes IsNot Nothing Then
                    Dim iAdditionalNotes As Integer = 0
                    Dim additionalNotes As New AdditionalNotesRet

                    For iAdditionalNotes = 0 To xmlAdditionalNotes.Count - 1
                        additionalNotes = New AdditionalNotesRet
                        Dim _additionalNotesRet As XmlNode = xmlAdditionalNotes.Item(iAdditionalNotes)
                        With additionalNotes
                            If _additionalNotesRet.SelectSingleNode("./NoteID") IsNot Nothing Then .NoteID = _additionalNotesRet.SelectSingleNode("./NoteID").InnerText
                            ' The Date element goes into DateNote and the Note element into Notes,
                            ' both as text.
                            If _additionalNotesRet.SelectSingleNode("./Date") IsNot Nothing Then .DateNote = _additionalNotesRet.SelectSingleNode("./Date").InnerText
                            If _additionalNotesRet.SelectSingleNode("./Note") IsNot Nothing Then .Notes = _additionalNotesRet.SelectSingleNode("./Note").InnerText
                        End With
                        additionalNotes.PARENT_IDKEY = _customer.ListID
                        additionalNotes.SeqNum = iAdditionalNotes + 1
                        _customer.additionalNotesRetList.Add(additionalNotes)
                    Next
                End If
            End With
            ' The customer is appended only after every field and sub-list has been read. An
            ' exception anywhere above leaves this record out of _customerList.
            _customerList.Add(_customer)
        Catch ex As Exception
            ' The first argument is gError as it stood before this failure, and the new message
            ' and stack trace go into the second. The previous error text and the current
            ' exception are logged together.
            glog.LogEntry(gError, "Trace:" & ex.StackTrace & ". " & ex.Message, gAppName, False)
            ' The failure is also recorded through NewError under the table name and this method's
            ' name. gError is then overwritten, so it holds the last record's failure message.
            NewError(TableNameQB, "WalkCustomerRet", ex.Message, "", Nothing)
            gError = ex.Message
        End Try
    End Sub
#End Region

End Class
