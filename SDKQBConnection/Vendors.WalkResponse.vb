' Turns vendor response XML into Vendor objects and appends them to a list the caller supplies.
' WalkVendorQueryRs loads the XML from its argument or from the shared gResponse and picks the
' add, modify or query response element. It stores that element in gResponseNode, checks the
' shared gStatusCode, and passes each VendorRet node to WalkVendorRet. WalkVendorRet copies each
' field that is present, plus its child collections, into one Vendor. The shared gCancel flag is
' checked before parsing, before each vendor and at the start of each vendor, so a cancel can
' leave the list partly filled. Errors are logged and recorded through NewError and are not
' rethrown.
Imports System.Xml
Imports SDKDatabase
Imports System.Data.SqlClient
Imports Enumerations

Partial Public Class Vendors

    ''' <summary>
    ''' Handler signatures for the class's cancel, error, progress and status notifications; the
    ''' parsing code in this file raises none of them.
    ''' </summary>
    Public Delegate Sub CancelEventEventHandler()
    Public Delegate Sub ErrorEventEventHandler(ByVal _Message As String)
    ''' <summary>
    ''' Progress handlers receive how many records have been handled so far and how many there are
    ''' in total.
    ''' </summary>
    Public Delegate Sub RecordEventEventHandler(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    Public Delegate Sub StatusEventEventHandler(ByVal _Status As String)

#Region "Query Response"

    ''' <summary>
    ''' Fills _vendorList by appending to it, without clearing it first, so a caller can collect
    ''' several responses into one list. _Response overrides the shared gResponse text, and _AddRs
    ''' or _ModRs selects which response element to read. Any exception, including malformed XML or
    ''' a non-numeric status code, is caught here, so callers see only a list that may be short or
    ''' unchanged.
    ''' </summary>
    Private Sub WalkVendorQueryRs(ByVal _vendorList As List(Of Vendor), Optional ByVal _Response As String = "", Optional ByVal _AddRs As Boolean = False, Optional ByVal _ModRs As Boolean = False)
        Try
            ' A cancel requested before parsing starts leaves the list untouched.
            If gCancel = True Then Exit Sub
            Dim xmlDoc As New XmlDocument
            ' Only a non-empty _Response is used. Otherwise the text last stored in gResponse is
            ' parsed. LoadXml throws on text that is not well-formed XML, and the Catch below
            ' handles that.
            If _Response <> "" Then
                xmlDoc.LoadXml(_Response)
            Else
                xmlDoc.LoadXml(gResponse)
            End If
            Dim oRespList As XmlNodeList
            ' _AddRs is tested first, so if both flags are True the add response is read and
            ' _ModRs is ignored. With both False the query response is read.
            If _AddRs = True Then
                oRespList = xmlDoc.GetElementsByTagName("VendorAddRs")
            Else
                If _ModRs = True Then
                    oRespList = xmlDoc.GetElementsByTagName("VendorModRs")
                Else
                    oRespList = xmlDoc.GetElementsByTagName("VendorQueryRs")
                End If
            End If
            ' With no matching response element nothing is parsed and gResponseNode keeps whatever
            ' it held before.
            If oRespList.Count > 0 Then
                ' Only the first matching response element is kept. It goes into the shared
                ' gResponseNode, where other code in the class can reach it after this call.
                gResponseNode = oRespList.Item(0)
                ' The status comes from the shared gStatusCode, not from gResponseNode. A negative
                ' value takes the empty branch, so no vendors are added. Zero or any positive
                ' value goes on to parsing. If gStatusCode cannot be converted to Int32, the
                ' exception goes to the Catch and the list stays unchanged.
                If Convert.ToInt32(gStatusCode) < 0 Then
                Else
                    Dim oList As XmlNodeList
                    ' An XPath that starts with "//" searches the whole document that owns
                    ' gResponseNode, not only that element's subtree. As a result, VendorRet nodes
                    ' under any other response element in the same document are also picked up.
                    oList = gResponseNode.SelectNodes("//VendorRet")
                    For r As Int32 = 0 To oList.Count - 1
                        ' A cancel between vendors keeps the vendors already appended and skips
                        ' the rest.
                        If gCancel = True Then Exit Sub
                        Dim oNode As XmlNode = oList.Item(r)
                        ' WalkVendorRet catches its own exceptions, so one vendor that fails to
                        ' parse is left out while the loop goes on with the next one.
                        WalkVendorRet(oNode, _vendorList)
                    Next
                End If
            End If

        Catch ex As Exception
            ' The message is written to the log under gMyName and also recorded against
            ' TableNameQB through NewError. The exception is not rethrown.
            glog.LogEntry(gError, "Error Parsing Vendor Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkVendorQueryRs", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Builds one Vendor from a VendorRet node and appends it to _vendorList only if every step
    ''' succeeds. An exception anywhere in the node logs the error and drops this vendor, and the
    ''' caller continues with the next node. Each optional element is copied only when present, so
    ''' absent elements leave the Vendor's default values in place.
    ''' </summary>
    Private Sub WalkVendorRet(ByVal VendorRet As XmlNode, ByVal _vendorList As List(Of Vendor))
        Try
            ' A cancel checked here stops before any work on this vendor, so no partial Vendor is
            ' added.
            If gCancel = True Then Exit Sub
            ' A Nothing node is skipped quietly instead of raising an exception that would be
            ' logged as an error.
            If VendorRet Is Nothing Then Exit Sub
            Dim _Vendor As New Vendor
            With _Vendor

                ' ListID has to be read before the child collections below, because each child
                ' copies _Vendor.ListID into its PARENT_IDKEY. If this assignment were moved after
                ' them, the children would get an empty parent key.
                If Not VendorRet.SelectSingleNode("./ListID") Is Nothing Then .ListID = VendorRet.SelectSingleNode("./ListID").InnerText
                If Not VendorRet.SelectSingleNode("./TimeCreated") Is Nothing Then .TimeCreated = VendorRet.SelectSingleNode("./TimeCreated").InnerText
                If Not VendorRet.SelectSingleNode("./TimeModified") Is Nothing Then .TimeModified = VendorRet.SelectSingleNode("./TimeModified").InnerText
                If Not VendorRet.SelectSingleNode("./EditSequence") Is Nothing Then .EditSequence = VendorRet.SelectSingleNode("./EditSequence").InnerText
                If Not VendorRet.SelectSingleNode("./Name") Is Nothing Then .Name = VendorRet.SelectSingleNode("./Name").InnerText
                ' Every value is taken as the element's InnerText. Any conversion to a property's
                ' own type happens on assignment, and a failed conversion drops the whole vendor
                ' through the Catch.
                If Not VendorRet.SelectSingleNode("./IsActive") Is Nothing Then .IsActive = VendorRet.SelectSingleNode("./IsActive").InnerText
                If Not VendorRet.SelectSingleNode("./CompanyName") Is Nothing Then .CompanyName = VendorRet.SelectSingleNode("./CompanyName").InnerText
                If Not VendorRet.SelectSingleNode("./Salutation") Is Nothing Then .Salutation = VendorRet.SelectSingleNode("./Salutation").InnerText
                If Not VendorRet.SelectSingleNode("./FirstName") Is Nothing Then .FirstName = VendorRet.SelectSingleNode("./FirstName").InnerText
                If Not VendorRet.SelectSingleNode("./MiddleName") Is Nothing Then .MiddleName = VendorRet.SelectSingleNode("./MiddleName").InnerText
                If Not VendorRet.SelectSingleNode("./LastName") Is Nothing Then .LastName = VendorRet.SelectSingleNode("./LastName").InnerText
                ' Address parts are read only when the VendorAddress wrapper exists. Each part is
                ' still checked on its own, so a partial address sets only the parts that are
                ' present.
                If Not VendorRet.SelectSingleNode("./VendorAddress") Is Nothing Then
                    If Not VendorRet.SelectSingleNode("./VendorAddress/Addr1") Is Nothing Then .VendorAddress_Addr1 = VendorRet.SelectSingleNode("./VendorAddress/Addr1").InnerText
                    If Not VendorRet.SelectSingleNode("./VendorAddress/Addr2") Is Nothing Then .VendorAddress_Addr2 = VendorRet.SelectSingleNode("./VendorAddress/Addr2").InnerText
                    If Not VendorRet.SelectSingleNode("./VendorAddress/Addr3") Is Nothing Then .VendorAddress_Addr3 = VendorRet.SelectSingleNode("./VendorAddress/Addr3").InnerText
                    If Not VendorRet.SelectSingleNode("./VendorAddress/Addr4") Is Nothing Then .VendorAddress_Addr4 = VendorRet.SelectSingleNode("./VendorAddress/Addr4").InnerText
                    If Not VendorRet.SelectSingleNode("./VendorAddress/Addr5") Is Nothing Then .VendorAddress_Addr5 = VendorRet.SelectSingleNode("./VendorAddress/Addr5").InnerText
                    If Not VendorRet.SelectSingleNode("./VendorAddress/City") Is Nothing Then .VendorAddress_City = VendorRet.SelectSingleNode("./VendorAddress/City").InnerText
                    If Not VendorRet.SelectSingleNode("./VendorAddress/State") Is Nothing Then .VendorAddress_State = VendorRet.SelectSingleNode("./VendorAddress/State").InnerText
                    If Not VendorRet.SelectSingleNode("./VendorAddress/PostalCode") Is Nothing Then .VendorAddress_PostalCode = VendorRet.SelectSingleNode("./VendorAddress/PostalCode").InnerText
                    If Not VendorRet.SelectSingleNode("./VendorAddress/Country") Is Nothing Then .VendorAddress_Country = VendorRet.SelectSingleNode("./VendorAddress/Country").InnerText
                    If Not VendorRet.SelectSingleNode("./VendorAddress/Note") Is Nothing Then .VendorAddress_Note = VendorRet.SelectSingleNode("./VendorAddress/Note").InnerText
                End If
                If Not VendorRet.SelectSingleNode("./Phone") Is Nothing Then .Phone = VendorRet.SelectSingleNode("./Phone").InnerText
                If Not VendorRet.SelectSingleNode("./Mobile") Is Nothing Then .Mobile = VendorRet.SelectSingleNode("./Mobile").InnerText
                If Not VendorRet.SelectSingleNode("./Pager") Is Nothing Then .Pager = VendorRet.SelectSingleNode("./Pager").InnerText
                If Not VendorRet.SelectSingleNode("./AltPhone") Is Nothing Then .AltPhone = VendorRet.SelectSingleNode("./AltPhone").InnerText
                If Not VendorRet.SelectSingleNode("./Fax") Is Nothing Then .Fax = VendorRet.SelectSingleNode("./Fax").InnerText
                If Not VendorRet.SelectSingleNode("./Email") Is Nothing Then .Email = VendorRet.SelectSingleNode("./Email").InnerText
                If Not VendorRet.SelectSingleNode("./Cc") Is Nothing Then .Cc = VendorRet.SelectSingleNode("./Cc").InnerText
                If Not VendorRet.SelectSingleNode("./Contact") Is Nothing Then .Contact = VendorRet.SelectSingleNode("./Contact").InnerText
                If Not VendorRet.SelectSingleNode("./AltContact") Is Nothing Then .AltContact = VendorRet.SelectSingleNode("./AltContact").InnerText
                If Not VendorRet.SelectSingleNode("./NameOnCheck") Is Nothing Then .NameOnCheck = VendorRet.SelectSingleNode("./NameOnCheck").InnerText
                If Not VendorRet.SelectSingleNode("./Notes") Is Nothing Then .Notes = VendorRet.SelectSingleNode("./Notes").InnerText
                If Not VendorRet.SelectSingleNode("./AccountNumber") Is Nothing Then .AccountNumber = VendorRet.SelectSingleNode("./AccountNumber").InnerText
                ' Reference elements follow one pattern: the wrapper is checked, then ListID and
                ' FullName are each copied into a property named from the wrapper and the child,
                ' for example VendorTypeRef_ListID.
                If Not VendorRet.SelectSingleNode("./VendorTypeRef") Is Nothing Then
                    If Not VendorRet.SelectSingleNode("./VendorTypeRef/ListID") Is Nothing Then .VendorTypeRef_ListID = VendorRet.SelectSingleNode("./VendorTypeRef/ListID").InnerText
                    If Not VendorRet.SelectSingleNode("./VendorTypeRef/FullName") Is Nothing Then .VendorTypeRef_FullName = VendorRet.SelectSingleNode("./VendorTypeRef/FullName").InnerText
                End If
                If Not VendorRet.SelectSingleNode("./TermsRef") Is Nothing Then
                    If Not VendorRet.SelectSingleNode("./TermsRef/ListID") Is Nothing Then .TermsRef_ListID = VendorRet.SelectSingleNode("./TermsRef/ListID").InnerText
                    If Not VendorRet.SelectSingleNode("./TermsRef/FullName") Is Nothing Then .TermsRef_FullName = VendorRet.SelectSingleNode("./TermsRef/FullName").InnerText
                End If
                ' CreditLimit and Balance are copied as text exactly as they appear in the XML.
                ' Nothing is parsed or rounded here.
                If Not VendorRet.SelectSingleNode("./CreditLimit") Is Nothing Then .CreditLimit = VendorRet.SelectSingleNode("./CreditLimit").InnerText
                If Not VendorRet.SelectSingleNode("./VendorTaxIdent") Is Nothing Then .VendorTaxIdent = VendorRet.SelectSingleNode("./VendorTaxIdent").InnerText
                If Not VendorRet.SelectSingleNode("./IsVendorEligibleFor1099") Is Nothing Then .IsVendorEligibleFor1099 = VendorRet.SelectSingleNode("./IsVendorEligibleFor1099").InnerText
                If Not VendorRet.SelectSingleNode("./Balance") Is Nothing Then .Balance = VendorRet.SelectSingleNode("./Balance").InnerText
                If Not VendorRet.SelectSingleNode("./CurrencyRef") Is Nothing Then
                    If Not VendorRet.SelectSingleNode("./CurrencyRef/ListID") Is Nothing Then .CurrencyRef_ListID = VendorRet.SelectSingleNode("./CurrencyRef/ListID").InnerText
                    If Not VendorRet.SelectSingleNode("./CurrencyRef/FullName") Is Nothing Then .CurrencyRef_FullName = VendorRet.SelectSingleNode("./CurrencyRef/FullName").InnerText
                End If
                If Not VendorRet.SelectSingleNode("./BillingRateRef") Is Nothing Then
                    If Not VendorRet.SelectSingleNode("./BillingRateRef/ListID") Is Nothing Then .BillingRateRef_ListID = VendorRet.SelectSingleNode("./BillingRateRef/ListID").InnerText
                    If Not VendorRet.SelectSingleNode("./BillingRateRef/FullName") Is Nothing Then .BillingRateRef_FullName = VendorRet.SelectSingleNode("./BillingRateRef/FullName").InnerText
                End If
                If Not VendorRet.SelectSingleNode("./SalesTaxCodeRef") Is Nothing Then
                    If Not VendorRet.SelectSingleNode("./SalesTaxCodeRef/ListID") Is Nothing Then .SalesTaxCodeRef_ListID = VendorRet.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                    If Not VendorRet.SelectSingleNode("./SalesTaxCodeRef/FullName") Is Nothing Then .SalesTaxCodeRef_FullName = VendorRet.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                End If
                If Not VendorRet.SelectSingleNode("./SalesTaxCountry") Is Nothing Then .SalesTaxCountry = VendorRet.SelectSingleNode("./SalesTaxCountry").InnerText
                If Not VendorRet.SelectSingleNode("./IsSalesTaxAgency") Is Nothing Then .IsSalesTaxAgency = VendorRet.SelectSingleNode("./IsSalesTaxAgency").InnerText
                If Not VendorRet.SelectSingleNode("./SalesTaxReturnRef") Is Nothing Then
                    If Not VendorRet.SelectSingleNode("./SalesTaxReturnRef/ListID") Is Nothing Then .SalesTaxReturnRef_ListID = VendorRet.SelectSingleNode("./SalesTaxReturnRef/ListID").InnerText
                    If Not VendorRet.SelectSingleNode("./SalesTaxReturnRef/FullName") Is Nothing Then .SalesTaxReturnRef_FullName = VendorRet.SelectSingleNode("./SalesTaxReturnRef/FullName").InnerText
                End If
                If Not VendorRet.SelectSingleNode("./TaxRegistrationNumber") Is Nothing Then .TaxRegistrationNumber = VendorRet.SelectSingleNode("./TaxRegistrationNumber").InnerText
                If Not VendorRet.SelectSingleNode("./ReportingPeriod") Is Nothing Then .ReportingPeriod = VendorRet.SelectSingleNode("./ReportingPeriod").InnerText
                If Not VendorRet.SelectSingleNode("./IsTaxTrackedOnPurchases") Is Nothing Then .IsTaxTrackedOnPurchases = VendorRet.SelectSingleNode("./IsTaxTrackedOnPurchases").InnerText
                If Not VendorRet.SelectSingleNode("./TaxOnPurchasesAccountRef") Is Nothing Then
                    If Not VendorRet.SelectSingleNode("./TaxOnPurchasesAccountRef/ListID") Is Nothing Then .TaxOnPurchasesAccountRef_ListID = VendorRet.SelectSingleNode("./TaxOnPurchasesAccountRef/ListID").InnerText
                    If Not VendorRet.SelectSingleNode("./TaxOnPurchasesAccountRef/FullName") Is Nothing Then .TaxOnPurchasesAccountRef_FullName = VendorRet.SelectSingleNode("./TaxOnPurchasesAccountRef/FullName").InnerText
                End If
                If Not VendorRet.SelectSingleNode("./IsTaxTrackedOnSales") Is Nothing Then .IsTaxTrackedOnSales = VendorRet.SelectSingleNode("./IsTaxTrackedOnSales").InnerText
                If Not VendorRet.SelectSingleNode("./IsTaxAgency") Is Nothing Then .IsTaxAgency = VendorRet.SelectSingleNode("./IsTaxAgency").InnerText
                If Not VendorRet.SelectSingleNode("./TaxOnSalesAccountRef") Is Nothing Then
                    If Not VendorRet.SelectSingleNode("./TaxOnSalesAccountRef/ListID") Is Nothing Then .TaxOnSalesAccountRef_ListID = VendorRet.SelectSingleNode("./TaxOnSalesAccountRef/ListID").InnerText
                    If Not VendorRet.SelectSingleNode("./TaxOnSalesAccountRef/FullName") Is Nothing Then .TaxOnSalesAccountRef_FullName = VendorRet.SelectSingleNode("./TaxOnSalesAccountRef/FullName").InnerText
                End If
                If Not VendorRet.SelectSingleNode("./IsTaxOnTax") Is Nothing Then .IsTaxOnTax = VendorRet.SelectSingleNode("./IsTaxOnTax").InnerText
                If Not VendorRet.SelectSingleNode("./ClassRef") Is Nothing Then
                    If Not VendorRet.SelectSingleNode("./ClassRef/ListID") Is Nothing Then .ClassRef_ListID = VendorRet.SelectSingleNode("./ClassRef/ListID").InnerText
                    If Not VendorRet.SelectSingleNode("./ClassRef/FullName") Is Nothing Then .ClassRef_FullName = VendorRet.SelectSingleNode("./ClassRef/FullName").InnerText
                End If
                If Not VendorRet.SelectSingleNode("./JobTitle") Is Nothing Then .JobTitle = VendorRet.SelectSingleNode("./JobTitle").InnerText
                ' The ship address follows the same part-by-part pattern as VendorAddress and goes
                ' into the ShipAddress_ properties.
                If Not VendorRet.SelectSingleNode("./ShipAddress") Is Nothing Then
                    If Not VendorRet.SelectSingleNode("./ShipAddress/Addr1") Is Nothing Then .ShipAddress_Addr1 = VendorRet.SelectSingleNode("./ShipAddress/Addr1").InnerText
                    If Not VendorRet.SelectSingleNode("./ShipAddress/Addr2") Is Nothing Then .ShipAddress_Addr2 = VendorRet.SelectSingleNode("./ShipAddress/Addr2").InnerText
                    If Not VendorRet.SelectSingleNode("./ShipAddress/Addr3") Is Nothing Then .ShipAddress_Addr3 = VendorRet.SelectSingleNode("./ShipAddress/Addr3").InnerText
                    If Not VendorRet.SelectSingleNode("./ShipAddress/Addr4") Is Nothing Then .ShipAddress_Addr4 = VendorRet.SelectSingleNode("./ShipAddress/Addr4").InnerText
                    If Not VendorRet.SelectSingleNode("./ShipAddress/Addr5") Is Nothing Then .ShipAddress_Addr5 = VendorRet.SelectSingleNode("./ShipAddress/Addr5").InnerText
                    If Not VendorRet.SelectSingleNode("./ShipAddress/City") Is Nothing Then .ShipAddress_City = VendorRet.SelectSingleNode("./ShipAddress/City").InnerText
                    If Not VendorRet.SelectSingleNode("./ShipAddress/State") Is Nothing Then .ShipAddress_State = VendorRet.SelectSingleNode("./ShipAddress/State").InnerText
                    If Not VendorRet.SelectSingleNode("./ShipAddress/PostalCode") Is Nothing Then .ShipAddress_PostalCode = VendorRet.SelectSingleNode("./ShipAddress/PostalCode").InnerText
                    If Not VendorRet.SelectSingleNode("./ShipAddress/Country") Is Nothing Then .ShipAddress_Country = VendorRet.SelectSingleNode("./ShipAddress/Country").InnerText
                    If Not VendorRet.SelectSingleNode("./ShipAddress/Note") Is Nothing Then .ShipAddress_Note = VendorRet.SelectSingleNode("./ShipAddress/Note").InnerText
                End If
                ' ExternalGUID is copied like the other simple fields, only when the element is
                ' present.
                If Not VendorRet.SelectSingleNode("./ExternalGUID") Is Nothing Then .ExternalGUID = VendorRet.SelectSingleNode("./ExternalGUID").InnerText
                'DataExt
                Dim nodelist As XmlNodeList = Nothing
                ' Custom fields are filled by position, not by name. The first DataExtRet goes to
                ' CustomField1, the second to CustomField2, and so on.
                nodelist = VendorRet.SelectNodes("./DataExtRet")
                If Not nodelist Is Nothing Then
                    Dim r As Integer = 0
                    ' The Select has cases only for 0 through 14, so a vendor with 17 DataExtRet
                    ' entries fills CustomField1 to CustomField15 and the last two entries are
                    ' ignored.
                    For r = 0 To nodelist.Count - 1
                        Select Case r
                            Case 0
                                ' Each custom field is stored as name, a colon, then value. For
                                ' example, DataExtName "Region" with DataExtValue "West" gives
                                ' "Region:West". These two children are not null-checked, so a
                                ' DataExtRet missing either one throws, and this vendor is
                                ' dropped.
                                .CustomField1 = nodelist(r).SelectSingleNode("./DataExtName").InnerText & ":" & nodelist(r).SelectSingleNode("./DataExtValue").InnerText
                            Case 1
                                .CustomField2 = nodelist(r).SelectSingleNode("./DataExtName").InnerText & ":" & nodelist(r).SelectSingleNode("./DataExtValue").InnerText
                            Case 2
                                .CustomField3 = nodelist(r).SelectSingleNode("./DataExtName").InnerText & ":" & nodelist(r).SelectSingleNode("./DataExtValue").InnerText
                            Case 3
                                .CustomField4 = nodelist(r).SelectSingleNode("./DataExtName").InnerText & ":" & nodelist(r).SelectSingleNode("./DataExtValue").InnerText
                            Case 4
                                .CustomField5 = nodelist(r).SelectSingleNode("./DataExtName").InnerText & ":" & nodelist(r).SelectSingleNode("./DataExtValue").InnerText
                            Case 5
                                .CustomField6 = nodelist(r).SelectSingleNode("./DataExtName").InnerText & ":" & nodelist(r).SelectSingleNode("./DataExtValue").InnerText
                            Case 6
                                .CustomField7 = nodelist(r).SelectSingleNode("./DataExtName").InnerText & ":" & nodelist(r).SelectSingleNode("./DataExtValue").InnerText
                            Case 7
                                .CustomField8 = nodelist(r).SelectSingleNode("./DataExtName").InnerText & ":" & nodelist(r).SelectSingleNode("./DataExtValue").InnerText
                            Case 8
                                .CustomField9 = nodelist(r).SelectSingleNode("./DataExtName").InnerText & ":" & nodelist(r).SelectSingleNode("./DataExtValue").InnerText
                            Case 9
                                .CustomField10 = nodelist(r).SelectSingleNode("./DataExtName").InnerText & ":" & nodelist(r).SelectSingleNode("./DataExtValue").InnerText
                            Case 10
                                .CustomField11 = nodelist(r).SelectSingleNode("./DataExtName").InnerText & ":" & nodelist(r).SelectSingleNode("./DataExtValue").InnerText
                            Case 11
                                .CustomField12 = nodelist(r).SelectSingleNode("./DataExtName").InnerText & ":" & nodelist(r).SelectSingleNode("./DataExtValue").InnerText
                            Case 12
                                .CustomField13 = nodelist(r).SelectSingleNode("./DataExtName").InnerText & ":" & nodelist(r).SelectSingleNode("./DataExtValue").InnerText
                            Case 13
                                .CustomField14 = nodelist(r).SelectSingleNode("./DataExtName").InnerText & ":" & nodelist(r).SelectSingleNode("./DataExtValue").InnerText
                            Case 14
                                .CustomField15 = nodelist(r).SelectSingleNode("./DataExtName").InnerText & ":" & nodelist(r).SelectSingleNode("./DataExtValue").InnerText
                        End Select
                    Next
                End If
                'AdditionalContactRef
                Dim nodelist2 As XmlNodeList = Nothing
                ' Vendor-level additional contacts become AdditionalContact rows in
                ' _Vendor.additionalContactList, one for each AdditionalContactRef in document
                ' order.
                nodelist2 = VendorRet.SelectNodes("./AdditionalContactRef")
                If Not nodelist2 Is Nothing Then
                    Dim r As Integer = 0
                    Dim newObj As New AdditionalContact
                    For r = 0 To nodelist2.Count - 1
                        ' A fresh object is created for each node, so each list entry is a
                        ' separate instance rather than one shared object overwritten on every
                        ' pass.
                        newObj = New AdditionalContact
                        With newObj
                            If Not nodelist2(r).SelectSingleNode("./ContactName") Is Nothing Then .ContactName = nodelist2(r).SelectSingleNode("./ContactName").InnerText
                            If Not nodelist2(r).SelectSingleNode("./ContactValue") Is Nothing Then .ContactValue = nodelist2(r).SelectSingleNode("./ContactValue").InnerText
                            ' Each row is linked to the vendor through the vendor's ListID, which
                            ' was set above.
                            .PARENT_IDKEY = _Vendor.ListID
                        End With
                        _Vendor.additionalContactList.Add(newObj)
                    Next
                End If
                'ContactsRet
                Dim nodelist3 As XmlNodeList = Nothing
                ' Each ContactsRet becomes a ContactsRet object holding its own fields and its own
                ' list of additional contacts, and is added to _Vendor.contactsRetList.
                nodelist3 = VendorRet.SelectNodes("./ContactsRet")
                If Not nodelist3 Is Nothing Then
                    Dim r As Integer = 0
                    Dim newObj As New ContactsRet
                    For r = 0 To nodelist3.Count - 1
                        newObj = New ContactsRet
                        With newObj
                            ' The contact's ListID is read first, because its nested additional
                            ' contacts below use it as their parent key.
                            If Not nodelist3.Item(r).SelectSingleNode("./ListID") Is Nothing Then .ListID = nodelist3.Item(r).SelectSingleNode("./ListID").InnerText
                            If Not nodelist3.Item(r).SelectSingleNode("./TimeCreated") Is Nothing Then .TimeCreated = nodelist3.Item(r).SelectSingleNode("./TimeCreated").InnerText
                            If Not nodelist3.Item(r).SelectSingleNode("./TimeModified") Is Nothing Then .TimeModified = nodelist3.Item(r).SelectSingleNode("./TimeModified").InnerText
                            If Not nodelist3.Item(r).SelectSingleNode("./EditSequence") Is Nothing Then .EditSequence = nodelist3.Item(r).SelectSingleNode("./EditSequence").InnerText
                            If Not nodelist3.Item(r).SelectSingleNode("./Contact") Is Nothing Then .Contact = nodelist3.Item(r).SelectSingleNode("./Contact").InnerText
                            If Not nodelist3.Item(r).SelectSingleNode("./Salutation") Is Nothing Then .Salutation = nodelist3.Item(r).SelectSingleNode("./Salutation").InnerText
                            If Not nodelist3.Item(r).SelectSingleNode("./FirstName") Is Nothing Then .FirstName = nodelist3.Item(r).SelectSingleNode("./FirstName").InnerText
                            If Not nodelist3.Item(r).SelectSingleNode("./MiddleName") Is Nothing Then .MiddleName = nodelist3.Item(r).SelectSingleNode("./MiddleName").InnerText
                            If Not nodelist3.Item(r).SelectSingleNode("./LastName") Is Nothing Then .LastName = nodelist3.Item(r).SelectSingleNode("./LastName").InnerText
                            If Not nodelist3.Item(r).SelectSingleNode("./JobTitle") Is Nothing Then .JobTitle = nodelist3.Item(r).SelectSingleNode("./JobTitle").InnerText
                            'AdditionalContactRef
                            Dim nodelist30 As XmlNodeList = Nothing
                            ' Additional contacts nested inside a contact belong to that contact,
                            ' not to the vendor.
                            nodelist30 = nodelist3.Item(r).SelectNodes("./AdditionalContactRef")
                            If Not nodelist30 Is Nothing Then
                                Dim j As Integer = 0
                                Dim newObj30 As New AdditionalContact
                                For j = 0 To nodelist30.Count - 1
                                    newObj30 = New AdditionalContact
                                    With newObj30
                                        If Not nodelist30(j).SelectSingleNode("./ContactName") Is Nothing Then .ContactName = nodelist30(j).SelectSingleNode("./ContactName").InnerText
                                        If Not nodelist30(j).SelectSingleNode("./ContactValue") Is Nothing Then .ContactValue = nodelist30(j).SelectSingleNode("./ContactValue").InnerText
                                        ' The parent key here is the contact's ListID, not the
                                        ' vendor's, so a nested row is linked one level down. If
                                        ' the contact has no ListID element, the key is left at
                                        ' the contact's default value.
                                        .PARENT_IDKEY = newObj.ListID
                                    End With
                                    ' The With newObj30 block has ended, so this leading dot
                                    ' refers to the enclosing With newObj. The row is added to the
                                    ' contact's list, not to the vendor's.
                                    .additionalContactList.Add(newObj30)
                                Next
                            End If
                        End With
                        ' The contact is linked to the vendor through the vendor's ListID and
                        ' added only after its nested rows are filled.
                        newObj.PARENT_IDKEY = _Vendor.ListID
                        _Vendor.contactsRetList.Add(newObj)
                    Next
                End If
                'additionalnotesret
                Dim nodelist4 As XmlNodeList = Nothing
                ' Additional notes become AdditionalNotesRet rows keyed to the vendor's ListID, in
                ' document order.
                nodelist4 = VendorRet.SelectNodes("./AdditionalNotesRet")
                If Not nodelist4 Is Nothing Then
                    Dim r As Integer = 0
                    Dim newObj As New AdditionalNotesRet
                    For r = 0 To nodelist4.Count - 1
                        newObj = New AdditionalNotesRet
                        With newObj
                            If Not nodelist4.Item(r).SelectSingleNode("./NoteID") Is Nothing Then .NoteID = nodelist4.Item(r).SelectSingleNode("./NoteID").InnerText
                            If Not nodelist4.Item(r).SelectSingleNode("./DateNote") Is Nothing Then .DateNote = nodelist4.Item(r).SelectSingleNode("./DateNote").InnerText
                            ' The XML element is named Note, but it is stored in the Notes
                            ' property.
                            If Not nodelist4.Item(r).SelectSingleNode("./Note") Is Nothing Then .Notes = nodelist4.Item(r).SelectSingleNode("./Note").InnerText
                            .PARENT_IDKEY = _Vendor.ListID
                        End With
                        _Vendor.AdditionalNotesRetList.Add(newObj)
                    Next
                End If
                Dim nodelist5 As XmlNodeList = Nothing
                ' Prefill accounts become PrefillAccountRet rows that record both the parent
                ' vendor and their position.
                nodelist5 = VendorRet.SelectNodes("./PrefillAccountRef")
                If Not nodelist5 Is Nothing Then
                    Dim r As Integer = 0
                    Dim newObj As New PrefillAccountRet
                    For r = 0 To nodelist5.Count - 1
                        newObj = New PrefillAccountRet
                        With newObj
                            If Not nodelist5.Item(r).SelectSingleNode("./ListID") Is Nothing Then .ListID = nodelist5.Item(r).SelectSingleNode("./ListID").InnerText
                            If Not nodelist5.Item(r).SelectSingleNode("./FullName") Is Nothing Then .FullName = nodelist5.Item(r).SelectSingleNode("./FullName").InnerText
                            .PARENT_IDKEY = _Vendor.ListID
                            ' SeqNum is one-based and follows document order. The third
                            ' PrefillAccountRef gets r = 2, so SeqNum = 3. This lets the original
                            ' order be rebuilt after storage.
                            .SeqNum = r + 1
                        End With
                        _Vendor.prefillAccountRetList.Add(newObj)
                    Next
                End If

            End With
            ' The vendor is appended only after all fields and child lists are built, so the
            ' caller's list never holds a half-filled Vendor from a failed parse.
            _vendorList.Add(_Vendor)

        Catch ex As Exception
            ' This failure is logged under gAppName and recorded with NewError. Because the
            ' exception is not rethrown, the calling loop continues with the next VendorRet.
            glog.LogEntry(gError, ex.Message, gAppName, False)
            NewError(TableNameQB, "WalkVendorRet", ex.Message, "", Nothing)
        End Try
    End Sub

#End Region

End Class
