Imports System.Xml

Partial Public Class CreditMemos

    ''' <summary>
    ''' Builds one CreditMemo from a single CreditMemoRet node and appends it to _creditMemoList.
    ''' The memo is appended only after the header, custom fields, linked transactions, lines and
    ''' groups have all been read. Any exception therefore leaves the list without this record. The
    ''' error is logged and recorded, and the method returns normally without rethrowing. Elements
    ''' absent from the XML leave the matching property at its default, and every value read is the
    ''' element's InnerText.
    ''' </summary>
    Private Sub WalkCreditMemoRet(ByVal CreditMemoRet As Xml.XmlNode, ByVal _creditMemoList As List(Of CreditMemo))
        ' One Try covers the whole record, so there is no recovery per field or per line. The
        ' first failing read anywhere below abandons every remaining header field, line and group
        ' of this memo. Each call handles a single CreditMemoRet node, so a failure here does not
        ' touch memos handled by other calls.
        Try

            ' Cancellation is checked once per record, before any work starts, so a memo already
            ' being read is finished. A record skipped here is not added and no error is recorded.
            If gCancel = True Then Exit Sub
            ' A missing node adds nothing to the list and records no error.
            If CreditMemoRet Is Nothing Then Exit Sub

            ' A fresh CreditMemo is made for each call, so nothing carries over from a previous
            ' record. Any property not set below keeps whatever the CreditMemo constructor or its
            ' field initialisers give it. The Add calls further down use linkedTxnList,
            ' creditMemoLineRetList and creditMemoLineGroupRetList on this instance, so those
            ' lists must already exist on a new object. Otherwise the first Add throws and the
            ' memo is dropped in the Catch.
            Dim tmpCreditMemo As New CreditMemo
            ' Inside this With, a leading dot means tmpCreditMemo. The exceptions are the nested
            ' With blocks for linked transactions, lines and groups, where the dot switches to the
            ' inner object until that block's End With.
            With tmpCreditMemo
                ' TxnID is read first because every child collection below copies it into
                ' PARENT_IDKEY. It must be set on tmpCreditMemo before those loops run.
                If CreditMemoRet.SelectSingleNode("./TxnID") IsNot Nothing Then .TxnID = CreditMemoRet.SelectSingleNode("./TxnID").InnerText
                ' Values are copied as raw text from InnerText, and no dates or numbers are parsed
                ' here. If a property's type is not String, Visual Basic converts the text on
                ' assignment. Text it cannot convert throws into the Catch and drops the memo.
                If CreditMemoRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then .TimeCreated = CreditMemoRet.SelectSingleNode("./TimeCreated").InnerText
                ' Each field calls SelectSingleNode twice, once to test and once to read. Both
                ' calls return the first matching child in document order, so if an element
                ' appears twice only the first copy is kept.
                If CreditMemoRet.SelectSingleNode("./TimeModified") IsNot Nothing Then .TimeModified = CreditMemoRet.SelectSingleNode("./TimeModified").InnerText
                ' An element that exists but is empty, such as an empty EditSequence element,
                ' passes the test and sets the property to an empty string, which overwrites its
                ' default. Only a wholly absent element leaves the default in place.
                If CreditMemoRet.SelectSingleNode("./EditSequence") IsNot Nothing Then .EditSequence = CreditMemoRet.SelectSingleNode("./EditSequence").InnerText
                ' The paths are XPath relative to the CreditMemoRet node and carry no namespace
                ' prefix, so they match only child elements in no namespace. If the elements sat
                ' in a default namespace, none would match and every property would stay at its
                ' default.
                If CreditMemoRet.SelectSingleNode("./TxnNumber") IsNot Nothing Then .TxnNumber = CreditMemoRet.SelectSingleNode("./TxnNumber").InnerText
                ' Reference elements are read in two steps. The parent element is tested first,
                ' then ListID and FullName are each taken only if present, so a reference carrying
                ' only one of them fills only that property.
                If CreditMemoRet.SelectSingleNode("./CustomerRef") IsNot Nothing Then
                    ' The outer test on CustomerRef only saves the two inner lookups. Each inner
                    ' path repeats the full ./CustomerRef/ prefix, so without the outer test the
                    ' result would be the same.
                    If CreditMemoRet.SelectSingleNode("./CustomerRef/ListID") IsNot Nothing Then .CustomerRef_ListID = CreditMemoRet.SelectSingleNode("./CustomerRef/ListID").InnerText
                    If CreditMemoRet.SelectSingleNode("./CustomerRef/FullName") IsNot Nothing Then .CustomerRef_FullName = CreditMemoRet.SelectSingleNode("./CustomerRef/FullName").InnerText
                End If
                ' The header ClassRef fills the memo's ClassRef_ properties. Each line reads its
                ' own ClassRef into the line object, and the two are neither merged nor defaulted
                ' from each other.
                If CreditMemoRet.SelectSingleNode("./ClassRef") IsNot Nothing Then
                    ' ListID and FullName are copied as separate texts. Nothing here checks that
                    ' they name the same record, so a mismatched pair is stored exactly as given.
                    If CreditMemoRet.SelectSingleNode("./ClassRef/ListID") IsNot Nothing Then .ClassRef_ListID = CreditMemoRet.SelectSingleNode("./ClassRef/ListID").InnerText
                    If CreditMemoRet.SelectSingleNode("./ClassRef/FullName") IsNot Nothing Then .ClassRef_FullName = CreditMemoRet.SelectSingleNode("./ClassRef/FullName").InnerText
                End If
                ' Every Ref element in the header follows the same ListID and FullName pattern. A
                ' new reference added here needs the outer test, two inner reads and a matching
                ' pair of properties on CreditMemo.
                If CreditMemoRet.SelectSingleNode("./ARAccountRef") IsNot Nothing Then
                    If CreditMemoRet.SelectSingleNode("./ARAccountRef/ListID") IsNot Nothing Then .ARAccountRef_ListID = CreditMemoRet.SelectSingleNode("./ARAccountRef/ListID").InnerText
                    If CreditMemoRet.SelectSingleNode("./ARAccountRef/FullName") IsNot Nothing Then .ARAccountRef_FullName = CreditMemoRet.SelectSingleNode("./ARAccountRef/FullName").InnerText
                End If
                If CreditMemoRet.SelectSingleNode("./TemplateRef") IsNot Nothing Then
                    If CreditMemoRet.SelectSingleNode("./TemplateRef/ListID") IsNot Nothing Then .TemplateRef_ListID = CreditMemoRet.SelectSingleNode("./TemplateRef/ListID").InnerText
                    If CreditMemoRet.SelectSingleNode("./TemplateRef/FullName") IsNot Nothing Then .TemplateRef_FullName = CreditMemoRet.SelectSingleNode("./TemplateRef/FullName").InnerText
                End If
                ' TxnDate, DueDate and ShipDate are stored exactly as the XML text. No date format
                ' is checked in this method, so an unusual format passes through unchanged.
                If CreditMemoRet.SelectSingleNode("./TxnDate") IsNot Nothing Then .TxnDate = CreditMemoRet.SelectSingleNode("./TxnDate").InnerText
                If CreditMemoRet.SelectSingleNode("./RefNumber") IsNot Nothing Then .RefNumber = CreditMemoRet.SelectSingleNode("./RefNumber").InnerText
                ' Address parts are copied independently. A BillAddress with only Addr1 and City
                ' sets just those two properties and leaves the rest at their defaults.
                If CreditMemoRet.SelectSingleNode("./BillAddress") IsNot Nothing Then
                    ' Each address part is looked up by its own full path from the memo node, so
                    ' the two addresses never mix. For example, ./BillAddress/City cannot match a
                    ' City element under ShipAddress.
                    If CreditMemoRet.SelectSingleNode("./BillAddress/Addr1") IsNot Nothing Then .BillAddress_Addr1 = CreditMemoRet.SelectSingleNode("./BillAddress/Addr1").InnerText
                    If CreditMemoRet.SelectSingleNode("./BillAddress/Addr2") IsNot Nothing Then .BillAddress_Addr2 = CreditMemoRet.SelectSingleNode("./BillAddress/Addr2").InnerText
                    If CreditMemoRet.SelectSingleNode("./BillAddress/Addr3") IsNot Nothing Then .BillAddress_Addr3 = CreditMemoRet.SelectSingleNode("./BillAddress/Addr3").InnerText
                    If CreditMemoRet.SelectSingleNode("./BillAddress/Addr4") IsNot Nothing Then .BillAddress_Addr4 = CreditMemoRet.SelectSingleNode("./BillAddress/Addr4").InnerText
                    ' Only Addr1 to Addr5, City, State, PostalCode, Country and Note are read. Any
                    ' other child of BillAddress is ignored without notice.
                    If CreditMemoRet.SelectSingleNode("./BillAddress/Addr5") IsNot Nothing Then .BillAddress_Addr5 = CreditMemoRet.SelectSingleNode("./BillAddress/Addr5").InnerText
                    If CreditMemoRet.SelectSingleNode("./BillAddress/City") IsNot Nothing Then .BillAddress_City = CreditMemoRet.SelectSingleNode("./BillAddress/City").InnerText
                    ' State and PostalCode are stored as free text with no format check, so a
                    ' postal code of any shape passes through.
                    If CreditMemoRet.SelectSingleNode("./BillAddress/State") IsNot Nothing Then .BillAddress_State = CreditMemoRet.SelectSingleNode("./BillAddress/State").InnerText
                    If CreditMemoRet.SelectSingleNode("./BillAddress/PostalCode") IsNot Nothing Then .BillAddress_PostalCode = CreditMemoRet.SelectSingleNode("./BillAddress/PostalCode").InnerText
                    If CreditMemoRet.SelectSingleNode("./BillAddress/Country") IsNot Nothing Then .BillAddress_Country = CreditMemoRet.SelectSingleNode("./BillAddress/Country").InnerText
                    If CreditMemoRet.SelectSingleNode("./BillAddress/Note") IsNot Nothing Then .BillAddress_Note = CreditMemoRet.SelectSingleNode("./BillAddress/Note").InnerText
                End If
                ' Same layout as BillAddress, written to the ShipAddress_ properties.
                If CreditMemoRet.SelectSingleNode("./ShipAddress") IsNot Nothing Then
                    ' ShipAddress is tested separately from BillAddress. A memo with only a
                    ' shipping address fills just the ShipAddress_ properties and leaves every
                    ' BillAddress_ property at its default.
                    If CreditMemoRet.SelectSingleNode("./ShipAddress/Addr1") IsNot Nothing Then .ShipAddress_Addr1 = CreditMemoRet.SelectSingleNode("./ShipAddress/Addr1").InnerText
                    If CreditMemoRet.SelectSingleNode("./ShipAddress/Addr2") IsNot Nothing Then .ShipAddress_Addr2 = CreditMemoRet.SelectSingleNode("./ShipAddress/Addr2").InnerText
                    If CreditMemoRet.SelectSingleNode("./ShipAddress/Addr3") IsNot Nothing Then .ShipAddress_Addr3 = CreditMemoRet.SelectSingleNode("./ShipAddress/Addr3").InnerText
                    If CreditMemoRet.SelectSingleNode("./ShipAddress/Addr4") IsNot Nothing Then .ShipAddress_Addr4 = CreditMemoRet.SelectSingleNode("./ShipAddress/Addr4").InnerText
                    If CreditMemoRet.SelectSingleNode("./ShipAddress/Addr5") IsNot Nothing Then .ShipAddress_Addr5 = CreditMemoRet.SelectSingleNode("./ShipAddress/Addr5").InnerText
                    If CreditMemoRet.SelectSingleNode("./ShipAddress/City") IsNot Nothing Then .ShipAddress_City = CreditMemoRet.SelectSingleNode("./ShipAddress/City").InnerText
                    If CreditMemoRet.SelectSingleNode("./ShipAddress/State") IsNot Nothing Then .ShipAddress_State = CreditMemoRet.SelectSingleNode("./ShipAddress/State").InnerText
                    If CreditMemoRet.SelectSingleNode("./ShipAddress/PostalCode") IsNot Nothing Then .ShipAddress_PostalCode = CreditMemoRet.SelectSingleNode("./ShipAddress/PostalCode").InnerText
                    If CreditMemoRet.SelectSingleNode("./ShipAddress/Country") IsNot Nothing Then .ShipAddress_Country = CreditMemoRet.SelectSingleNode("./ShipAddress/Country").InnerText
                    If CreditMemoRet.SelectSingleNode("./ShipAddress/Note") IsNot Nothing Then .ShipAddress_Note = CreditMemoRet.SelectSingleNode("./ShipAddress/Note").InnerText
                End If
                ' Flags such as IsPending, IsToBePrinted and IsTaxIncluded are copied as their
                ' element text. Their values are not checked here.
                If CreditMemoRet.SelectSingleNode("./IsPending") IsNot Nothing Then .IsPending = CreditMemoRet.SelectSingleNode("./IsPending").InnerText
                If CreditMemoRet.SelectSingleNode("./PONumber") IsNot Nothing Then .PONumber = CreditMemoRet.SelectSingleNode("./PONumber").InnerText
                If CreditMemoRet.SelectSingleNode("./TermsRef") IsNot Nothing Then
                    If CreditMemoRet.SelectSingleNode("./TermsRef/ListID") IsNot Nothing Then .TermsRef_ListID = CreditMemoRet.SelectSingleNode("./TermsRef/ListID").InnerText
                    If CreditMemoRet.SelectSingleNode("./TermsRef/FullName") IsNot Nothing Then .TermsRef_FullName = CreditMemoRet.SelectSingleNode("./TermsRef/FullName").InnerText
                End If
                If CreditMemoRet.SelectSingleNode("./DueDate") IsNot Nothing Then .DueDate = CreditMemoRet.SelectSingleNode("./DueDate").InnerText
                If CreditMemoRet.SelectSingleNode("./SalesRepRef") IsNot Nothing Then
                    If CreditMemoRet.SelectSingleNode("./SalesRepRef/ListID") IsNot Nothing Then .SalesRepRef_ListID = CreditMemoRet.SelectSingleNode("./SalesRepRef/ListID").InnerText
                    If CreditMemoRet.SelectSingleNode("./SalesRepRef/FullName") IsNot Nothing Then .SalesRepRef_FullName = CreditMemoRet.SelectSingleNode("./SalesRepRef/FullName").InnerText
                End If
                If CreditMemoRet.SelectSingleNode("./FOB") IsNot Nothing Then .FOB = CreditMemoRet.SelectSingleNode("./FOB").InnerText
                If CreditMemoRet.SelectSingleNode("./ShipDate") IsNot Nothing Then .ShipDate = CreditMemoRet.SelectSingleNode("./ShipDate").InnerText
                If CreditMemoRet.SelectSingleNode("./ShipMethodRef") IsNot Nothing Then
                    If CreditMemoRet.SelectSingleNode("./ShipMethodRef/ListID") IsNot Nothing Then .ShipMethodRef_ListID = CreditMemoRet.SelectSingleNode("./ShipMethodRef/ListID").InnerText
                    If CreditMemoRet.SelectSingleNode("./ShipMethodRef/FullName") IsNot Nothing Then .ShipMethodRef_FullName = CreditMemoRet.SelectSingleNode("./ShipMethodRef/FullName").InnerText
                End If
                ' Subtotal, SalesTaxTotal, TotalAmount and CreditRemaining are read independently.
                ' This method does not check that they add up, so a record whose totals disagree
                ' is stored as given.
                If CreditMemoRet.SelectSingleNode("./Subtotal") IsNot Nothing Then .Subtotal = CreditMemoRet.SelectSingleNode("./Subtotal").InnerText
                If CreditMemoRet.SelectSingleNode("./ItemSalesTaxRef") IsNot Nothing Then
                    ' The header sales tax item fills the memo's ItemSalesTaxRef_ properties.
                    ' Line-level SalesTaxCodeRef values are read into each line separately and do
                    ' not affect these.
                    If CreditMemoRet.SelectSingleNode("./ItemSalesTaxRef/ListID") IsNot Nothing Then .ItemSalesTaxRef_ListID = CreditMemoRet.SelectSingleNode("./ItemSalesTaxRef/ListID").InnerText
                    If CreditMemoRet.SelectSingleNode("./ItemSalesTaxRef/FullName") IsNot Nothing Then .ItemSalesTaxRef_FullName = CreditMemoRet.SelectSingleNode("./ItemSalesTaxRef/FullName").InnerText
                End If
                If CreditMemoRet.SelectSingleNode("./SalesTaxPercentage") IsNot Nothing Then .SalesTaxPercentage = CreditMemoRet.SelectSingleNode("./SalesTaxPercentage").InnerText
                If CreditMemoRet.SelectSingleNode("./SalesTaxTotal") IsNot Nothing Then .SalesTaxTotal = CreditMemoRet.SelectSingleNode("./SalesTaxTotal").InnerText
                If CreditMemoRet.SelectSingleNode("./TotalAmount") IsNot Nothing Then .TotalAmount = CreditMemoRet.SelectSingleNode("./TotalAmount").InnerText
                If CreditMemoRet.SelectSingleNode("./CreditRemaining") IsNot Nothing Then .CreditRemaining = CreditMemoRet.SelectSingleNode("./CreditRemaining").InnerText
                ' Currency data is optional. A memo without CurrencyRef or ExchangeRate leaves
                ' those properties at their defaults, and the amounts above are taken as written,
                ' with no conversion by ExchangeRate here.
                If CreditMemoRet.SelectSingleNode("./CurrencyRef") IsNot Nothing Then
                    If CreditMemoRet.SelectSingleNode("./CurrencyRef/ListID") IsNot Nothing Then .CurrencyRef_ListID = CreditMemoRet.SelectSingleNode("./CurrencyRef/ListID").InnerText
                    If CreditMemoRet.SelectSingleNode("./CurrencyRef/FullName") IsNot Nothing Then .CurrencyRef_FullName = CreditMemoRet.SelectSingleNode("./CurrencyRef/FullName").InnerText
                End If
                If CreditMemoRet.SelectSingleNode("./ExchangeRate") IsNot Nothing Then .ExchangeRate = CreditMemoRet.SelectSingleNode("./ExchangeRate").InnerText
                ' This value is read from its own element, not computed from CreditRemaining and
                ' ExchangeRate. Either one can be absent without affecting the other.
                If CreditMemoRet.SelectSingleNode("./CreditRemainingInHomeCurrency") IsNot Nothing Then .CreditRemainingInHomeCurrency = CreditMemoRet.SelectSingleNode("./CreditRemainingInHomeCurrency").InnerText
                If CreditMemoRet.SelectSingleNode("./Memo") IsNot Nothing Then .Memo = CreditMemoRet.SelectSingleNode("./Memo").InnerText
                If CreditMemoRet.SelectSingleNode("./CustomerMsgRef") IsNot Nothing Then
                    If CreditMemoRet.SelectSingleNode("./CustomerMsgRef/ListID") IsNot Nothing Then .CustomerMsgRef_ListID = CreditMemoRet.SelectSingleNode("./CustomerMsgRef/ListID").InnerText
                    If CreditMemoRet.SelectSingleNode("./CustomerMsgRef/FullName") IsNot Nothing Then .CustomerMsgRef_FullName = CreditMemoRet.SelectSingleNode("./CustomerMsgRef/FullName").InnerText
                End If
                If CreditMemoRet.SelectSingleNode("./IsToBePrinted") IsNot Nothing Then .IsToBePrinted = CreditMemoRet.SelectSingleNode("./IsToBePrinted").InnerText
                If CreditMemoRet.SelectSingleNode("./IsToBeEmailed") IsNot Nothing Then .IsToBeEmailed = CreditMemoRet.SelectSingleNode("./IsToBeEmailed").InnerText
                ' IsTaxIncluded is stored as text and is not used here to adjust any amount.
                ' Subtotal and SalesTaxTotal stay exactly as they were read.
                If CreditMemoRet.SelectSingleNode("./IsTaxIncluded") IsNot Nothing Then .IsTaxIncluded = CreditMemoRet.SelectSingleNode("./IsTaxIncluded").InnerText
                If CreditMemoRet.SelectSingleNode("./CustomerSalesTaxCodeRef") IsNot Nothing Then
                    ' The element is CustomerSalesTaxCodeRef, but the properties are named
                    ' CustSalesTaxCodeRef_. Searching for one name will not find the other.
                    If CreditMemoRet.SelectSingleNode("./CustomerSalesTaxCodeRef/ListID") IsNot Nothing Then .CustSalesTaxCodeRef_ListID = CreditMemoRet.SelectSingleNode("./CustomerSalesTaxCodeRef/ListID").InnerText
                    If CreditMemoRet.SelectSingleNode("./CustomerSalesTaxCodeRef/FullName") IsNot Nothing Then .CustSalesTaxCodeRef_FullName = CreditMemoRet.SelectSingleNode("./CustomerSalesTaxCodeRef/FullName").InnerText
                End If
                ' Other and ExternalGUID are the last single-value header fields. Everything after
                ' this point fills custom fields and child collections.
                If CreditMemoRet.SelectSingleNode("./Other") IsNot Nothing Then .Other = CreditMemoRet.SelectSingleNode("./Other").InnerText
                If CreditMemoRet.SelectSingleNode("./ExternalGUID") IsNot Nothing Then .ExternalGUID = CreditMemoRet.SelectSingleNode("./ExternalGUID").InnerText

                ' Custom fields are assigned by position, not by name. The first DataExtRet goes
                ' to CustomField1, the second to CustomField2, and so on. Only the first fifteen
                ' are kept, and any further DataExtRet elements are dropped without notice. Each
                ' value is stored as the name, a colon, then the value, so a DataExtName of Region
                ' with a DataExtValue of North becomes "Region:North".
                Dim CMdataExtRetList As XmlNodeList = CreditMemoRet.SelectNodes("./DataExtRet")
                If CMdataExtRetList IsNot Nothing Then
                    ' With no DataExtRet elements, Count is 0 and the loop body never runs, so
                    ' every custom field keeps its default.
                    For i = 0 To CMdataExtRetList.Count - 1
                        ' Item(i) walks the list in document order. Reordering DataExtRet elements
                        ' in the XML therefore moves their values between CustomField slots, even
                        ' when their names stay the same.
                        Dim CMdataExtRet As XmlNode = CMdataExtRetList.Item(i)
                        ' Index 0 maps to CustomField1 and index 14 to CustomField15. Indexes 15
                        ' and above match no Case and leave nothing behind.
                        Select Case i
                            ' Only fifteen literal cases exist and there is no Case Else. A
                            ' CustomField16 property would need a new Case 15 here and in each of
                            ' the three other positional blocks further down.
                            Case 0
                                ' Both DataExtName and DataExtValue must be present. If either is
                                ' missing, SelectSingleNode returns Nothing and the InnerText
                                ' access throws. The Catch below then drops the whole credit memo,
                                ' not just this field.
                                .CustomField1 = CMdataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & CMdataExtRet.SelectSingleNode("./DataExtValue").InnerText
                            ' Take two DataExtRet elements named Region and Rep, with values North
                            ' and 7. Case 0 sets CustomField1 to Region:North, and this case then
                            ' sets CustomField2 to Rep:7.
                            Case 1
                                ' The name and value are joined without escaping, so name Start
                                ' with value 10:30 gives Start:10:30. If a name itself contains a
                                ' colon, the stored text no longer shows where the name ends.
                                .CustomField2 = CMdataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & CMdataExtRet.SelectSingleNode("./DataExtValue").InnerText
                            Case 2
                                .CustomField3 = CMdataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & CMdataExtRet.SelectSingleNode("./DataExtValue").InnerText
                            Case 3
                                .CustomField4 = CMdataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & CMdataExtRet.SelectSingleNode("./DataExtValue").InnerText
                            ' Index 4 is the fifth DataExtRet and fills CustomField5. The slot
                            ' number is always the index plus one.
                            Case 4
                                .CustomField5 = CMdataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & CMdataExtRet.SelectSingleNode("./DataExtValue").InnerText
                            Case 5
                                .CustomField6 = CMdataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & CMdataExtRet.SelectSingleNode("./DataExtValue").InnerText
                            Case 6
                                ' With exactly seven DataExtRet elements, this is the last
                                ' assignment made, and CustomField8 to CustomField15 keep their
                                ' defaults.
                                .CustomField7 = CMdataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & CMdataExtRet.SelectSingleNode("./DataExtValue").InnerText
                            Case 7
                                .CustomField8 = CMdataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & CMdataExtRet.SelectSingleNode("./DataExtValue").InnerText
                            Case 8
                                .CustomField9 = CMdataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & CMdataExtRet.SelectSingleNode("./DataExtValue").InnerText
                            ' From here the property names have two digits, but the rule is
                            ' unchanged: index 9 fills CustomField10.
                            Case 9
                                .CustomField10 = CMdataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & CMdataExtRet.SelectSingleNode("./DataExtValue").InnerText
                            Case 10
                                .CustomField11 = CMdataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & CMdataExtRet.SelectSingleNode("./DataExtValue").InnerText
                            Case 11
                                .CustomField12 = CMdataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & CMdataExtRet.SelectSingleNode("./DataExtValue").InnerText
                            Case 12
                                .CustomField13 = CMdataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & CMdataExtRet.SelectSingleNode("./DataExtValue").InnerText
                            Case 13
                                .CustomField14 = CMdataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & CMdataExtRet.SelectSingleNode("./DataExtValue").InnerText
                            Case 14
                                ' The assignment sits inside the Case, so a sixteenth or later
                                ' DataExtRet is never read. A later one lacking DataExtName or
                                ' DataExtValue therefore does not throw and does not drop the
                                ' memo, unlike a malformed one among the first fifteen.
                                .CustomField15 = CMdataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & CMdataExtRet.SelectSingleNode("./DataExtValue").InnerText
                        End Select
                    Next
                End If

                ' Linked transactions are kept in document order. When there are none, the loop
                ' body never runs and the memo's linkedTxnList gains nothing.
                Dim linkedTxnList As XmlNodeList = CreditMemoRet.SelectNodes("./LinkedTxn")
                ' The linked-transaction block depends only on TxnID having been read at the top
                ' of the outer With. The header fields and custom fields before it do not feed
                ' into it.
                If linkedTxnList IsNot Nothing Then
                    Dim ilinkedTxn As New LinkedTxn
                    ' Each For here starts its counter afresh at 0, so the numbering does not
                    ' continue from the custom-field loop.
                    For i = 0 To linkedTxnList.Count - 1
                        ' Each pass needs a fresh object because the list stores references.
                        ' Reusing one instance would leave every entry pointing at the last linked
                        ' transaction read. The instance created on the declaration line is never
                        ' added.
                        ilinkedTxn = New LinkedTxn
                        ' Item(i) is the i-th LinkedTxn directly under this memo. LinkedTxn
                        ' elements nested deeper are not matched by the ./ path.
                        Dim lLinkedTxn As XmlNode = linkedTxnList.Item(i)
                        With ilinkedTxn
                            ' Inside this With, .TxnID is the linked transaction's own TxnID from
                            ' the LinkedTxn element. If the element lacks it, the object is still
                            ' added with this property at its default.
                            If lLinkedTxn.SelectSingleNode("./TxnID") IsNot Nothing Then .TxnID = lLinkedTxn.SelectSingleNode("./TxnID").InnerText
                            ' TxnType, LinkType and Amount are kept as text. Nothing here checks
                            ' the link type, or that the amount agrees with the memo's totals.
                            If lLinkedTxn.SelectSingleNode("./TxnType") IsNot Nothing Then .TxnType = lLinkedTxn.SelectSingleNode("./TxnType").InnerText
                            If lLinkedTxn.SelectSingleNode("./TxnDate") IsNot Nothing Then .TxnDate = lLinkedTxn.SelectSingleNode("./TxnDate").InnerText
                            If lLinkedTxn.SelectSingleNode("./RefNumber") IsNot Nothing Then .RefNumber = lLinkedTxn.SelectSingleNode("./RefNumber").InnerText
                            If lLinkedTxn.SelectSingleNode("./LinkType") IsNot Nothing Then .LinkType = lLinkedTxn.SelectSingleNode("./LinkType").InnerText
                            ' A LinkedTxn with none of these six child elements still yields an
                            ' entry. That entry carries only PARENT_IDKEY and SeqNum.
                            If lLinkedTxn.SelectSingleNode("./Amount") IsNot Nothing Then .Amount = lLinkedTxn.SelectSingleNode("./Amount").InnerText

                        End With
                        ' This line sits outside the inner With, so .TxnID here reads the credit
                        ' memo's TxnID, not the linked transaction's. Each linked transaction is
                        ' keyed to its parent memo this way. If the memo had no TxnID element, the
                        ' key keeps whatever default the property holds.
                        ilinkedTxn.PARENT_IDKEY = .TxnID
                        ' For three LinkedTxn elements, i runs from 0 to 2 and SeqNum becomes 1, 2
                        ' and 3, matching their order in the XML.
                        ilinkedTxn.SeqNum = i + 1
                        ' .linkedTxnList resolves through the outer With to the memo's list, not
                        ' to a member of the linked transaction just built.
                        .linkedTxnList.Add(ilinkedTxn)
                    Next
                End If

                ' Only CreditMemoLineRet elements that are direct children of the memo match this
                ' relative path. Lines nested inside a CreditMemoLineGroupRet are not matched here
                ' and are read with their group further down, so no line is collected twice.
                Dim CreditMemoLineRetList As XmlNodeList = CreditMemoRet.SelectNodes("./CreditMemoLineRet")
                ' Top-level lines are collected before groups. This order decides only the order
                ' of work, because lines and groups go to separate lists, each with its own
                ' SeqNum.
                If CreditMemoLineRetList IsNot Nothing Then
                    Dim iLineRet As New CreditMemoLineRet
                    ' Take line L1, then group G, then line L2 in the XML. This loop sees only L1
                    ' and L2, which get SeqNum 1 and 2, while G's member lines are numbered in the
                    ' group block.
                    For i = 0 To CreditMemoLineRetList.Count - 1
                        ' A new line object per pass, for the same reason as the linked
                        ' transactions: each list entry must be a distinct instance.
                        iLineRet = New CreditMemoLineRet
                        Dim lLineRet As XmlNode = CreditMemoLineRetList.Item(i)
                        ' Until End With, a leading dot means the line object. Properties such as
                        ' .ClassRef_ListID and .Desc are set on the line and never on the memo,
                        ' even where the memo has a property of the same name.
                        With iLineRet
                            ' This field mapping for a top-level line is repeated field for field
                            ' for lines inside a group further down. A change to one block has to
                            ' be made in the other as well, or the two kinds of line will be read
                            ' differently.
                            If lLineRet.SelectSingleNode("./TxnLineID") IsNot Nothing Then .TxnLineID = lLineRet.SelectSingleNode("./TxnLineID").InnerText
                            ' A line without ItemRef is still read and added, with both ItemRef_
                            ' properties at their defaults.
                            If lLineRet.SelectSingleNode("./ItemRef") IsNot Nothing Then
                                ' The ListID is stored as read. Nothing in this method looks it
                                ' up, so an unknown ListID is kept unchanged.
                                If lLineRet.SelectSingleNode("./ItemRef/ListID") IsNot Nothing Then .ItemRef_ListID = lLineRet.SelectSingleNode("./ItemRef/ListID").InnerText
                                If lLineRet.SelectSingleNode("./ItemRef/FullName") IsNot Nothing Then .ItemRef_FullName = lLineRet.SelectSingleNode("./ItemRef/FullName").InnerText
                            End If
                            If lLineRet.SelectSingleNode("./Desc") IsNot Nothing Then .Desc = lLineRet.SelectSingleNode("./Desc").InnerText
                            ' Quantity, Rate and Amount are copied independently. Amount is not
                            ' recomputed from Quantity and Rate here, so the stored values are
                            ' exactly those in the XML.
                            If lLineRet.SelectSingleNode("./Quantity") IsNot Nothing Then .Quantity = lLineRet.SelectSingleNode("./Quantity").InnerText
                            If lLineRet.SelectSingleNode("./UnitOfMeasure") IsNot Nothing Then .UnitOfMeasure = lLineRet.SelectSingleNode("./UnitOfMeasure").InnerText
                            If lLineRet.SelectSingleNode("./OverrideUOMSetRef") IsNot Nothing Then
                                ' OverrideUOMSetRef and UnitOfMeasure are read independently, so a
                                ' line can carry either one without the other.
                                If lLineRet.SelectSingleNode("./OverrideUOMSetRef/ListID") IsNot Nothing Then .OverrideUOMSetRef_ListID = lLineRet.SelectSingleNode("./OverrideUOMSetRef/ListID").InnerText
                                If lLineRet.SelectSingleNode("./OverrideUOMSetRef/FullName") IsNot Nothing Then .OverrideUOMSetRef_FullName = lLineRet.SelectSingleNode("./OverrideUOMSetRef/FullName").InnerText
                            End If
                            ' Rate and RatePercent are both read if present. Nothing here prefers
                            ' one of them or clears the other.
                            If lLineRet.SelectSingleNode("./Rate") IsNot Nothing Then .Rate = lLineRet.SelectSingleNode("./Rate").InnerText
                            If lLineRet.SelectSingleNode("./RatePercent") IsNot Nothing Then .RatePercent = lLineRet.SelectSingleNode("./RatePercent").InnerText
                            If lLineRet.SelectSingleNode("./ClassRef") IsNot Nothing Then
                                If lLineRet.SelectSingleNode("./ClassRef/ListID") IsNot Nothing Then .ClassRef_ListID = lLineRet.SelectSingleNode("./ClassRef/ListID").InnerText
                                If lLineRet.SelectSingleNode("./ClassRef/FullName") IsNot Nothing Then .ClassRef_FullName = lLineRet.SelectSingleNode("./ClassRef/FullName").InnerText
                            End If
                            If lLineRet.SelectSingleNode("./Amount") IsNot Nothing Then .Amount = lLineRet.SelectSingleNode("./Amount").InnerText
                            If lLineRet.SelectSingleNode("./TaxAmount") IsNot Nothing Then .TaxAmount = lLineRet.SelectSingleNode("./TaxAmount").InnerText
                            If lLineRet.SelectSingleNode("./InventorySiteRef") IsNot Nothing Then
                                ' InventorySiteRef and InventorySiteLocationRef map to the
                                ' shortened InvSiteRef_ and InvSiteLocRef_ properties. The same
                                ' naming is used for grouped lines below.
                                If lLineRet.SelectSingleNode("./InventorySiteRef/ListID") IsNot Nothing Then .InvSiteRef_ListID = lLineRet.SelectSingleNode("./InventorySiteRef/ListID").InnerText
                                If lLineRet.SelectSingleNode("./InventorySiteRef/FullName") IsNot Nothing Then .InvSiteRef_FullName = lLineRet.SelectSingleNode("./InventorySiteRef/FullName").InnerText
                            End If
                            ' InventorySiteLocationRef is tested independently of
                            ' InventorySiteRef. A line can carry a location without a site, or the
                            ' reverse, and each fills only its own pair of properties.
                            If lLineRet.SelectSingleNode("./InventorySiteLocationRef") IsNot Nothing Then
                                If lLineRet.SelectSingleNode("./InventorySiteLocationRef/ListID") IsNot Nothing Then .InvSiteLocRef_ListID = lLineRet.SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText
                                If lLineRet.SelectSingleNode("./InventorySiteLocationRef/FullName") IsNot Nothing Then .InvSiteLocRef_FullName = lLineRet.SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText
                            End If
                            ' SerialNumber and LotNumber are each read if present. Nothing here
                            ' requires one, forbids both, or ties them to an ItemRef.
                            If lLineRet.SelectSingleNode("./SerialNumber") IsNot Nothing Then .SerialNumber = lLineRet.SelectSingleNode("./SerialNumber").InnerText
                            If lLineRet.SelectSingleNode("./LotNumber") IsNot Nothing Then .LotNumber = lLineRet.SelectSingleNode("./LotNumber").InnerText
                            ' A line's ServiceDate is separate from the memo's TxnDate and
                            ' ShipDate and is not defaulted from them.
                            If lLineRet.SelectSingleNode("./ServiceDate") IsNot Nothing Then .ServiceDate = lLineRet.SelectSingleNode("./ServiceDate").InnerText
                            ' The line-level tax code fills SalesTaxCodeRef_. The header's
                            ' CustomerSalesTaxCodeRef fills the memo's CustSalesTaxCodeRef_
                            ' properties, and the two are never combined here.
                            If lLineRet.SelectSingleNode("./SalesTaxCodeRef") IsNot Nothing Then
                                If lLineRet.SelectSingleNode("./SalesTaxCodeRef/ListID") IsNot Nothing Then .SalesTaxCodeRef_ListID = lLineRet.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                                If lLineRet.SelectSingleNode("./SalesTaxCodeRef/FullName") IsNot Nothing Then .SalesTaxCodeRef_FullName = lLineRet.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                            End If
                            If lLineRet.SelectSingleNode("./IsTaxable") IsNot Nothing Then .IsTaxable = lLineRet.SelectSingleNode("./IsTaxable").InnerText
                            ' Other1 and Other2 are free text, copied as they stand.
                            If lLineRet.SelectSingleNode("./Other1") IsNot Nothing Then .Other1 = lLineRet.SelectSingleNode("./Other1").InnerText
                            If lLineRet.SelectSingleNode("./Other2") IsNot Nothing Then .Other2 = lLineRet.SelectSingleNode("./Other2").InnerText

                            ' Card details are optional at three levels: the CreditCardTxnInfo
                            ' wrapper, then CreditCardTxnInputInfo and CreditCardTxnResultInfo,
                            ' each tested on its own. A line can carry input details without
                            ' result details, or the reverse, and only the parts present are
                            ' filled.
                            If lLineRet.SelectSingleNode("./CreditCardTxnInfo") IsNot Nothing Then

                                ' The inner paths repeat the full CreditCardTxnInfo prefix. A
                                ' CreditCardTxnInputInfo element placed directly under the line,
                                ' outside that wrapper, is therefore never read.
                                If lLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo") IsNot Nothing Then
                                    ' The card number is copied as written into
                                    ' CCTII_CreditCardNumber. No masking or formatting is applied
                                    ' in this method.
                                    If lLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardNumber") IsNot Nothing Then .CCTII_CreditCardNumber = lLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardNumber").InnerText
                                    ' ExpirationMonth and ExpirationYear are stored as separate
                                    ' text values. They are not combined or range-checked here.
                                    If lLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/ExpirationMonth") IsNot Nothing Then .CCTII_ExpirationMonth = lLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/ExpirationMonth").InnerText
                                    If lLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/ExpirationYear") IsNot Nothing Then .CCTII_ExpirationYear = lLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/ExpirationYear").InnerText
                                    If lLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/NameOnCard") IsNot Nothing Then .CCTII_NameOnCard = lLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/NameOnCard").InnerText
                                    If lLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardAddress") IsNot Nothing Then .CCTII_CreditCardAddress = lLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardAddress").InnerText
                                    If lLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardPostalCode") IsNot Nothing Then .CCTII_CreditCardPostalCode = lLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardPostalCode").InnerText
                                    If lLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CommercialCardCode") IsNot Nothing Then .CCTII_CommercialCardCode = lLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CommercialCardCode").InnerText
                                    If lLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/TransactionMode") IsNot Nothing Then .CCTII_TransactionMode = lLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/TransactionMode").InnerText
                                    If lLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardTxnType") IsNot Nothing Then .CCTII_CreditCardTxnType = lLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardTxnType").InnerText
                                End If

                                ' Result fields fill the CCTRI_ properties, while the input fields
                                ' above fill CCTII_. Each result field is copied only if its own
                                ' element exists.
                                If lLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo") IsNot Nothing Then
                                    ' A result block holding only ResultCode fills
                                    ' CCTRI_ResultCode and leaves the other thirteen CCTRI_
                                    ' properties read below at their defaults.
                                    If lLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ResultCode") IsNot Nothing Then .CCTRI_ResultCode = lLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ResultCode").InnerText
                                    If lLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ResultMessage") IsNot Nothing Then .CCTRI_ResultMessage = lLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ResultMessage").InnerText
                                    If lLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/CreditCardTransID") IsNot Nothing Then .CCTRI_CreditCardTransID = lLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/CreditCardTransID").InnerText
                                    If lLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/MerchantAccountNumber") IsNot Nothing Then .CCTRI_MerchantAccountNumber = lLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/MerchantAccountNumber").InnerText
                                    If lLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AuthorizationCode") IsNot Nothing Then .CCTRI_AuthorizationCode = lLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AuthorizationCode").InnerText
                                    ' AVSStreet and AVSZip are kept as two separate text results,
                                    ' and this method neither combines nor interprets them.
                                    If lLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AVSStreet") IsNot Nothing Then .CCTRI_AVSStreet = lLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AVSStreet").InnerText
                                    If lLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AVSZip") IsNot Nothing Then .CCTRI_AVSZip = lLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AVSZip").InnerText
                                    If lLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/CardSecurityCodeMatch") IsNot Nothing Then .CCTRI_CardSecurityCodeMatch = lLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/CardSecurityCodeMatch").InnerText
                                    If lLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ReconBatchID") IsNot Nothing Then .CCTRI_ReconBatchID = lLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ReconBatchID").InnerText
                                    If lLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/PaymentGroupingCode") IsNot Nothing Then .CCTRI_PaymentGroupingCode = lLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/PaymentGroupingCode").InnerText
                                    If lLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/PaymentStatus") IsNot Nothing Then .CCTRI_PaymentStatus = lLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/PaymentStatus").InnerText
                                    ' TxnAuthorizationTime and TxnAuthorizationStamp come from two
                                    ' separate elements and are stored separately. Neither is
                                    ' derived from the other.
                                    If lLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/TxnAuthorizationTime") IsNot Nothing Then .CCTRI_TxnAuthorizationTime = lLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/TxnAuthorizationTime").InnerText
                                    If lLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/TxnAuthorizationStamp") IsNot Nothing Then .CCTRI_TxnAuthorizationStamp = lLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/TxnAuthorizationStamp").InnerText
                                    If lLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ClientTransID") IsNot Nothing Then .CCTRI_ClientTransID = lLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ClientTransID").InnerText

                                End If
                            End If

                            '../CreditMemoLineRet/DataExtRet
                            Dim dataExtRetList As XmlNodeList = lLineRet.SelectNodes("./DataExtRet")
                            ' A line's own DataExtRet elements fill that line's CustomField1 to
                            ' CustomField15 by the same positional rule as the memo header, at
                            ' most fifteen, each as name:value. They are separate from the memo's
                            ' custom fields.
                            If dataExtRetList IsNot Nothing Then
                                ' A separate counter name is required because Visual Basic does
                                ' not let an inner For reuse the control variable of the enclosing
                                ' For i loop, which is still running here.
                                For ii = 0 To dataExtRetList.Count - 1
                                    Dim dataExtRet As XmlNode = dataExtRetList.Item(ii)
                                    ' The index ii alone chooses the slot. The line's first
                                    ' DataExtRet fills the line's CustomField1 even when the memo
                                    ' header has already filled its own CustomField1.
                                    Select Case ii
                                        Case 0
                                            ' For a line whose only DataExtRet is named Colour
                                            ' with value Red, this sets the line's CustomField1 to
                                            ' Colour:Red. The line's CustomField2 to CustomField15
                                            ' keep their defaults.
                                            .CustomField1 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 1
                                            .CustomField2 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 2
                                            .CustomField3 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 3
                                            .CustomField4 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 4
                                            .CustomField5 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 5
                                            .CustomField6 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 6
                                            .CustomField7 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 7
                                            .CustomField8 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 8
                                            .CustomField9 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 9
                                            .CustomField10 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 10
                                            .CustomField11 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 11
                                            .CustomField12 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 12
                                            .CustomField13 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 13
                                            .CustomField14 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 14
                                            ' The line has the same ceiling as the header. Its
                                            ' sixteenth and later DataExtRet elements are never
                                            ' read, so a malformed one there does not throw.
                                            .CustomField15 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                    End Select
                                Next
                            End If

                        End With
                        ' Lines are keyed to the memo's TxnID. tmpCreditMemo is named explicitly
                        ' here, and it reads the same value .TxnID would give through the outer
                        ' With.
                        iLineRet.PARENT_IDKEY = tmpCreditMemo.TxnID
                        ' SeqNum is the 1-based position in document order, and it restarts for
                        ' each list. Top-level lines, linked transactions, groups and the lines
                        ' inside each group are numbered independently. For example, with two
                        ' top-level lines and one group holding three lines, the top-level lines
                        ' get 1 and 2, the group gets 1, and its lines get 1, 2 and 3.
                        iLineRet.SeqNum = i + 1

                        ' A line is added only after its fields, card details and custom fields
                        ' are all filled. An exception partway through a line leaves it out of
                        ' this list, and the Catch then discards the whole memo.
                        tmpCreditMemo.creditMemoLineRetList.Add(iLineRet)
                    Next
                End If

                '../CreditMemoRet/CreditMemoLineGroupRet
                Dim CreditMemoLineGroupRetList As XmlNodeList = CreditMemoRet.SelectNodes("./CreditMemoLineGroupRet")
                ' Groups are read after all plain lines, and the two kinds go into separate lists,
                ' creditMemoLineRetList and creditMemoLineGroupRetList. How lines and groups were
                ' interleaved in the XML is not kept; each list only records its own order.
                If CreditMemoLineGroupRetList IsNot Nothing Then
                    Dim iLineGroupRet As New CreditMemoLineGroupRet
                    ' Here i counts groups only. With two CreditMemoLineGroupRet elements, the
                    ' groups get SeqNum 1 and 2, however many plain lines came before them.
                    For i = 0 To CreditMemoLineGroupRetList.Count - 1
                        ' A new group object per pass so that each group in the list keeps its own
                        ' fields and its own member-line list.
                        iLineGroupRet = New CreditMemoLineGroupRet
                        Dim lLineGroupRet As XmlNode = CreditMemoLineGroupRetList.Item(i)
                        ' Within this With, a leading dot means the group. Inside the member-line
                        ' With further down it means the line, and it goes back to the group after
                        ' that End With.
                        With iLineGroupRet
                            ' The group's TxnLineID must be read before the member-line loop
                            ' below, which copies it into GroupPARENT_IDKEY on every member line.
                            If lLineGroupRet.SelectSingleNode("./TxnLineID") IsNot Nothing Then .TxnLineID = lLineGroupRet.SelectSingleNode("./TxnLineID").InnerText
                            ' A group fills ItemGroupRef_ properties from ItemGroupRef, where a
                            ' line reads ItemRef. No ItemRef_ values are set on the group here.
                            If lLineGroupRet.SelectSingleNode("./ItemGroupRef") IsNot Nothing Then
                                If lLineGroupRet.SelectSingleNode("./ItemGroupRef/ListID") IsNot Nothing Then .ItemGroupRef_ListID = lLineGroupRet.SelectSingleNode("./ItemGroupRef/ListID").InnerText
                                If lLineGroupRet.SelectSingleNode("./ItemGroupRef/FullName") IsNot Nothing Then .ItemGroupRef_FullName = lLineGroupRet.SelectSingleNode("./ItemGroupRef/FullName").InnerText
                            End If
                            If lLineGroupRet.SelectSingleNode("./Desc") IsNot Nothing Then .Desc = lLineGroupRet.SelectSingleNode("./Desc").InnerText
                            ' The group's Quantity and TotalAmount are stored as given. They are
                            ' not derived from the member lines read below or checked against
                            ' them.
                            If lLineGroupRet.SelectSingleNode("./Quantity") IsNot Nothing Then .Quantity = lLineGroupRet.SelectSingleNode("./Quantity").InnerText
                            ' This flag is copied as text like the others. It does not decide
                            ' whether member lines are read, so they are collected in either case.
                            If lLineGroupRet.SelectSingleNode("./IsPrintItemsInGroup") IsNot Nothing Then .IsPrintItemsInGroup = lLineGroupRet.SelectSingleNode("./IsPrintItemsInGroup").InnerText
                            If lLineGroupRet.SelectSingleNode("./TotalAmount") IsNot Nothing Then .TotalAmount = lLineGroupRet.SelectSingleNode("./TotalAmount").InnerText
                            ' A group's ServiceDate is not copied down to its member lines. Each
                            ' member line keeps only the ServiceDate from its own element.
                            If lLineGroupRet.SelectSingleNode("./ServiceDate") IsNot Nothing Then .ServiceDate = lLineGroupRet.SelectSingleNode("./ServiceDate").InnerText
                            If lLineGroupRet.SelectSingleNode("./OverrideUOMSetRef") IsNot Nothing Then
                                If lLineGroupRet.SelectSingleNode("./OverrideUOMSetRef/ListID") IsNot Nothing Then .OverrideUOMSetRef_ListID = lLineGroupRet.SelectSingleNode("./OverrideUOMSetRef/ListID").InnerText
                                If lLineGroupRet.SelectSingleNode("./OverrideUOMSetRef/FullName") IsNot Nothing Then .OverrideUOMSetRef_FullName = lLineGroupRet.SelectSingleNode("./OverrideUOMSetRef/FullName").InnerText
                            End If
                            ' The group reads fewer fields than a line. No Rate, Amount, tax code,
                            ' inventory site or card details are taken at group level.
                            If lLineGroupRet.SelectSingleNode("./UnitOfMeasure") IsNot Nothing Then .UnitOfMeasure = lLineGroupRet.SelectSingleNode("./UnitOfMeasure").InnerText

                            ' These are the group's own custom fields, taken only from DataExtRet
                            ' elements directly under the group. Those of its member lines are
                            ' read separately for each line further down.
                            Dim dataExtRetList As XmlNodeList = lLineGroupRet.SelectNodes("./DataExtRet")
                            ' Because the path starts with ./, a DataExtRet inside a member line
                            ' is not matched here. Only those sitting directly under the group
                            ' element are.
                            If dataExtRetList IsNot Nothing Then
                                ' This ii loop ends before the member-line loop starts, so that
                                ' later loop can use the same name. Only nested loops need
                                ' distinct counters, which is why the member line's custom fields
                                ' use iii.
                                For ii = 0 To dataExtRetList.Count - 1
                                    Dim dataExtRet As XmlNode = dataExtRetList.Item(ii)
                                    Select Case ii
                                        Case 0
                                            ' For a group whose first DataExtRet is named Kit with
                                            ' value A, the group's CustomField1 becomes Kit:A. Its
                                            ' member lines do not inherit this value.
                                            .CustomField1 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 1
                                            .CustomField2 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 2
                                            .CustomField3 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 3
                                            .CustomField4 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 4
                                            .CustomField5 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 5
                                            .CustomField6 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 6
                                            .CustomField7 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 7
                                            .CustomField8 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 8
                                            .CustomField9 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 9
                                            .CustomField10 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 10
                                            .CustomField11 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 11
                                            .CustomField12 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 12
                                            .CustomField13 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 13
                                            .CustomField14 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 14
                                            .CustomField15 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                    End Select
                                Next
                            End If

                            ' Member lines are the CreditMemoLineRet children of this group. They
                            ' are stored on the group's own list, never on the memo's
                            ' creditMemoLineRetList.
                            Dim groupLineRetList As XmlNodeList = lLineGroupRet.SelectNodes("./CreditMemoLineRet")
                            ' Member lines are collected from this group only. A line belonging to
                            ' another group sits under a different CreditMemoLineGroupRet node and
                            ' is never matched here.
                            If groupLineRetList IsNot Nothing Then
                                Dim iCreditMemoLineRet As New CreditMemoLineRet
                                ' Here ii counts member lines within this group and restarts at 0
                                ' for each group. That restart gives every group its own SeqNum
                                ' sequence.
                                For ii = 0 To groupLineRetList.Count - 1
                                    ' A new line object per member line, so lines from the same
                                    ' group do not share one instance.
                                    iCreditMemoLineRet = New CreditMemoLineRet
                                    Dim lCreditMemoLineRet As XmlNode = groupLineRetList.Item(ii)
                                    ' Inside this With, a leading dot means the member line. The
                                    ' group's fields are reached only through iLineGroupRet, as
                                    ' the keys set after End With show.
                                    With iCreditMemoLineRet
                                        ' Mirrors the top-level line mapping above, field for
                                        ' field, including the card details and custom fields.
                                        If lCreditMemoLineRet.SelectSingleNode("./TxnLineID") IsNot Nothing Then .TxnLineID = lCreditMemoLineRet.SelectSingleNode("./TxnLineID").InnerText
                                        ' A member line's ItemRef is stored on the line itself.
                                        ' The group's ItemGroupRef is not copied to it.
                                        If lCreditMemoLineRet.SelectSingleNode("./ItemRef") IsNot Nothing Then
                                            If lCreditMemoLineRet.SelectSingleNode("./ItemRef/ListID") IsNot Nothing Then .ItemRef_ListID = lCreditMemoLineRet.SelectSingleNode("./ItemRef/ListID").InnerText
                                            If lCreditMemoLineRet.SelectSingleNode("./ItemRef/FullName") IsNot Nothing Then .ItemRef_FullName = lCreditMemoLineRet.SelectSingleNode("./ItemRef/FullName").InnerText
                                        End If
                                        If lCreditMemoLineRet.SelectSingleNode("./Desc") IsNot Nothing Then .Desc = lCreditMemoLineRet.SelectSingleNode("./Desc").InnerText
                                        ' This is the member line's own Quantity. It is not
                                        ' multiplied by the group's Quantity in this method.
                                        If lCreditMemoLineRet.SelectSingleNode("./Quantity") IsNot Nothing Then .Quantity = lCreditMemoLineRet.SelectSingleNode("./Quantity").InnerText
                                        If lCreditMemoLineRet.SelectSingleNode("./UnitOfMeasure") IsNot Nothing Then .UnitOfMeasure = lCreditMemoLineRet.SelectSingleNode("./UnitOfMeasure").InnerText
                                        If lCreditMemoLineRet.SelectSingleNode("./OverrideUOMSetRef") IsNot Nothing Then
                                            If lCreditMemoLineRet.SelectSingleNode("./OverrideUOMSetRef/ListID") IsNot Nothing Then .OverrideUOMSetRef_ListID = lCreditMemoLineRet.SelectSingleNode("./OverrideUOMSetRef/ListID").InnerText
                                            If lCreditMemoLineRet.SelectSingleNode("./OverrideUOMSetRef/FullName") IsNot Nothing Then .OverrideUOMSetRef_FullName = lCreditMemoLineRet.SelectSingleNode("./OverrideUOMSetRef/FullName").InnerText
                                        End If
                                        If lCreditMemoLineRet.SelectSingleNode("./Rate") IsNot Nothing Then .Rate = lCreditMemoLineRet.SelectSingleNode("./Rate").InnerText
                                        If lCreditMemoLineRet.SelectSingleNode("./RatePercent") IsNot Nothing Then .RatePercent = lCreditMemoLineRet.SelectSingleNode("./RatePercent").InnerText
                                        If lCreditMemoLineRet.SelectSingleNode("./ClassRef") IsNot Nothing Then
                                            If lCreditMemoLineRet.SelectSingleNode("./ClassRef/ListID") IsNot Nothing Then .ClassRef_ListID = lCreditMemoLineRet.SelectSingleNode("./ClassRef/ListID").InnerText
                                            If lCreditMemoLineRet.SelectSingleNode("./ClassRef/FullName") IsNot Nothing Then .ClassRef_FullName = lCreditMemoLineRet.SelectSingleNode("./ClassRef/FullName").InnerText
                                        End If
                                        ' This is the member line's own Amount. The group's
                                        ' TotalAmount read above is kept separately and is not
                                        ' summed from these.
                                        If lCreditMemoLineRet.SelectSingleNode("./Amount") IsNot Nothing Then .Amount = lCreditMemoLineRet.SelectSingleNode("./Amount").InnerText
                                        If lCreditMemoLineRet.SelectSingleNode("./TaxAmount") IsNot Nothing Then .TaxAmount = lCreditMemoLineRet.SelectSingleNode("./TaxAmount").InnerText
                                        If lCreditMemoLineRet.SelectSingleNode("./InventorySiteRef") IsNot Nothing Then
                                            If lCreditMemoLineRet.SelectSingleNode("./InventorySiteRef/ListID") IsNot Nothing Then .InvSiteRef_ListID = lCreditMemoLineRet.SelectSingleNode("./InventorySiteRef/ListID").InnerText
                                            If lCreditMemoLineRet.SelectSingleNode("./InventorySiteRef/FullName") IsNot Nothing Then .InvSiteRef_FullName = lCreditMemoLineRet.SelectSingleNode("./InventorySiteRef/FullName").InnerText
                                        End If
                                        If lCreditMemoLineRet.SelectSingleNode("./InventorySiteLocationRef") IsNot Nothing Then
                                            If lCreditMemoLineRet.SelectSingleNode("./InventorySiteLocationRef/ListID") IsNot Nothing Then .InvSiteLocRef_ListID = lCreditMemoLineRet.SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText
                                            If lCreditMemoLineRet.SelectSingleNode("./InventorySiteLocationRef/FullName") IsNot Nothing Then .InvSiteLocRef_FullName = lCreditMemoLineRet.SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText
                                        End If
                                        If lCreditMemoLineRet.SelectSingleNode("./SerialNumber") IsNot Nothing Then .SerialNumber = lCreditMemoLineRet.SelectSingleNode("./SerialNumber").InnerText
                                        If lCreditMemoLineRet.SelectSingleNode("./LotNumber") IsNot Nothing Then .LotNumber = lCreditMemoLineRet.SelectSingleNode("./LotNumber").InnerText
                                        If lCreditMemoLineRet.SelectSingleNode("./ServiceDate") IsNot Nothing Then .ServiceDate = lCreditMemoLineRet.SelectSingleNode("./ServiceDate").InnerText
                                        If lCreditMemoLineRet.SelectSingleNode("./SalesTaxCodeRef") IsNot Nothing Then
                                            If lCreditMemoLineRet.SelectSingleNode("./SalesTaxCodeRef/ListID") IsNot Nothing Then .SalesTaxCodeRef_ListID = lCreditMemoLineRet.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                                            If lCreditMemoLineRet.SelectSingleNode("./SalesTaxCodeRef/FullName") IsNot Nothing Then .SalesTaxCodeRef_FullName = lCreditMemoLineRet.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                                        End If
                                        If lCreditMemoLineRet.SelectSingleNode("./IsTaxable") IsNot Nothing Then .IsTaxable = lCreditMemoLineRet.SelectSingleNode("./IsTaxable").InnerText
                                        If lCreditMemoLineRet.SelectSingleNode("./Other1") IsNot Nothing Then .Other1 = lCreditMemoLineRet.SelectSingleNode("./Other1").InnerText
                                        If lCreditMemoLineRet.SelectSingleNode("./Other2") IsNot Nothing Then .Other2 = lCreditMemoLineRet.SelectSingleNode("./Other2").InnerText

                                        ' Same three-level optional structure as the card details
                                        ' on top-level lines, filling the same CCTII_ and CCTRI_
                                        ' properties.
                                        If lCreditMemoLineRet.SelectSingleNode("./CreditCardTxnInfo") IsNot Nothing Then
                                            If lCreditMemoLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo") IsNot Nothing Then
                                                If lCreditMemoLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardNumber") IsNot Nothing Then .CCTII_CreditCardNumber = lCreditMemoLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardNumber").InnerText
                                                If lCreditMemoLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/ExpirationMonth") IsNot Nothing Then .CCTII_ExpirationMonth = lCreditMemoLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/ExpirationMonth").InnerText
                                                If lCreditMemoLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/ExpirationYear") IsNot Nothing Then .CCTII_ExpirationYear = lCreditMemoLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/ExpirationYear").InnerText
                                                If lCreditMemoLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/NameOnCard") IsNot Nothing Then .CCTII_NameOnCard = lCreditMemoLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/NameOnCard").InnerText
                                                If lCreditMemoLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardAddress") IsNot Nothing Then .CCTII_CreditCardAddress = lCreditMemoLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardAddress").InnerText
                                                If lCreditMemoLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardPostalCode") IsNot Nothing Then .CCTII_CreditCardPostalCode = lCreditMemoLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardPostalCode").InnerText
                                                If lCreditMemoLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CommercialCardCode") IsNot Nothing Then .CCTII_CommercialCardCode = lCreditMemoLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CommercialCardCode").InnerText
                                                If lCreditMemoLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/TransactionMode") IsNot Nothing Then .CCTII_TransactionMode = lCreditMemoLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/TransactionMode").InnerText
                                                If lCreditMemoLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardTxnType") IsNot Nothing Then .CCTII_CreditCardTxnType = lCreditMemoLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardTxnType").InnerText
                                            End If

                                            If lCreditMemoLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo") IsNot Nothing Then
                                                If lCreditMemoLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ResultCode") IsNot Nothing Then .CCTRI_ResultCode = lCreditMemoLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ResultCode").InnerText
                                                If lCreditMemoLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ResultMessage") IsNot Nothing Then .CCTRI_ResultMessage = lCreditMemoLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ResultMessage").InnerText
                                                If lCreditMemoLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/CreditCardTransID") IsNot Nothing Then .CCTRI_CreditCardTransID = lCreditMemoLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/CreditCardTransID").InnerText
                                                If lCreditMemoLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/MerchantAccountNumber") IsNot Nothing Then .CCTRI_MerchantAccountNumber = lCreditMemoLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/MerchantAccountNumber").InnerText
                                                If lCreditMemoLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AuthorizationCode") IsNot Nothing Then .CCTRI_AuthorizationCode = lCreditMemoLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AuthorizationCode").InnerText
                                                If lCreditMemoLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AVSStreet") IsNot Nothing Then .CCTRI_AVSStreet = lCreditMemoLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AVSStreet").InnerText
                                                If lCreditMemoLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AVSZip") IsNot Nothing Then .CCTRI_AVSZip = lCreditMemoLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AVSZip").InnerText
                                                If lCreditMemoLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/CardSecurityCodeMatch") IsNot Nothing Then .CCTRI_CardSecurityCodeMatch = lCreditMemoLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/CardSecurityCodeMatch").InnerText
                                                If lCreditMemoLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ReconBatchID") IsNot Nothing Then .CCTRI_ReconBatchID = lCreditMemoLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ReconBatchID").InnerText
                                                If lCreditMemoLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/PaymentGroupingCode") IsNot Nothing Then .CCTRI_PaymentGroupingCode = lCreditMemoLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/PaymentGroupingCode").InnerText
                                                If lCreditMemoLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/PaymentStatus") IsNot Nothing Then .CCTRI_PaymentStatus = lCreditMemoLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/PaymentStatus").InnerText
                                                If lCreditMemoLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/TxnAuthorizationTime") IsNot Nothing Then .CCTRI_TxnAuthorizationTime = lCreditMemoLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/TxnAuthorizationTime").InnerText
                                                If lCreditMemoLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/TxnAuthorizationStamp") IsNot Nothing Then .CCTRI_TxnAuthorizationStamp = lCreditMemoLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/TxnAuthorizationStamp").InnerText
                                                If lCreditMemoLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ClientTransID") IsNot Nothing Then .CCTRI_ClientTransID = lCreditMemoLineRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ClientTransID").InnerText

                                            End If
                                        End If

                                        '../CreditMemoLineRet/DataExtRet
                                        Dim creditMemoLineRetDataExtList As XmlNodeList = lCreditMemoLineRet.SelectNodes("./DataExtRet")
                                        ' Same positional rule for a grouped line: at most fifteen
                                        ' custom fields, each as name:value. A DataExtRet lacking
                                        ' its name or value ends the whole memo in the Catch.
                                        If creditMemoLineRetDataExtList IsNot Nothing Then
                                            ' A third counter name is needed because ii is still
                                            ' the running member-line counter of the enclosing
                                            ' loop, so this inner loop cannot reuse it.
                                            For iii = 0 To creditMemoLineRetDataExtList.Count - 1
                                                Dim dataExtRet As XmlNode = creditMemoLineRetDataExtList.Item(iii)
                                                ' The index iii alone picks the slot. A member
                                                ' line's first DataExtRet fills that line's
                                                ' CustomField1, whatever the group's own custom
                                                ' fields hold.
                                                Select Case iii
                                                    Case 0
                                                        ' For a member line with a DataExtRet named Size
                                                        ' with value L, CustomField1 becomes Size:L on that
                                                        ' line only.
                                                        .CustomField1 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                                    Case 1
                                                        .CustomField2 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                                    Case 2
                                                        .CustomField3 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                                    Case 3
                                                        .CustomField4 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                                    Case 4
                                                        .CustomField5 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                                    Case 5
                                                        .CustomField6 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                                    Case 6
                                                        .CustomField7 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                                    Case 7
                                                        .CustomField8 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                                    Case 8
                                                        .CustomField9 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                                    Case 9
                                                        .CustomField10 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                                    Case 10
                                                        .CustomField11 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                                    Case 11
                                                        .CustomField12 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                                    Case 12
                                                        .CustomField13 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                                    Case 13
                                                        .CustomField14 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                                    Case 14
                                                        ' As in the other three positional blocks, iii
                                                        ' values of 15 and up match no Case, so their
                                                        ' DataExtName and DataExtValue are never read.
                                                        .CustomField15 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                                End Select
                                            Next
                                        End If


                                    End With
                                    ' Grouped lines still point at the memo through PARENT_IDKEY,
                                    ' in addition to the group key set next.
                                    iCreditMemoLineRet.PARENT_IDKEY = tmpCreditMemo.TxnID
                                    ' Lines inside a group carry two keys: the memo's TxnID and
                                    ' the group's TxnLineID. The group's TxnLineID is read near
                                    ' the top of the group block, and it has to stay ahead of this
                                    ' loop or this key will not yet hold it. Top-level lines never
                                    ' set this key, which is what tells them apart from grouped
                                    ' lines.
                                    iCreditMemoLineRet.GroupPARENT_IDKEY = iLineGroupRet.TxnLineID
                                    ' Numbering restarts at 1 inside every group, so two grouped
                                    ' lines of the same memo can share a SeqNum. GroupPARENT_IDKEY
                                    ' is what tells them apart.
                                    iCreditMemoLineRet.SeqNum = ii + 1


                                    ' The line goes into the group's own creditMemoLineRetList.
                                    ' For a group of three member lines, that list ends with three
                                    ' entries carrying SeqNum 1, 2 and 3, each with the group's
                                    ' TxnLineID as GroupPARENT_IDKEY.
                                    iLineGroupRet.creditMemoLineRetList.Add(iCreditMemoLineRet)
                                Next
                            End If

                        End With
                        ' Groups take the memo's TxnID as their parent key and their own 1-based
                        ' position among the memo's groups as SeqNum.
                        iLineGroupRet.PARENT_IDKEY = tmpCreditMemo.TxnID
                        ' For the memo's third group, i is 2, so SeqNum is 3.
                        iLineGroupRet.SeqNum = i + 1
                        ' The group is added to the memo only after all its member lines are
                        ' attached, so the memo receives it with its line list already complete.
                        tmpCreditMemo.creditMemoLineGroupRetList.Add(iLineGroupRet)
                    Next
                End If
            End With


            ' This is reached only when nothing above threw, so the list never holds a memo whose
            ' reading was cut short.
            _creditMemoList.Add(tmpCreditMemo)

        Catch ex As Exception

            ' The exception is logged and not rethrown. The caller sees a normal return, and only
            ' the log and the recorded error show that this memo was skipped.
            glog.LogEntry(gError, ex.Message, gAppName, False)

            ' The method name is passed as literal text and has to be kept in step if the method
            ' is renamed.
            NewError(TableNameQB, "WalkCreditMemoRet", ex.Message, "", Nothing)

        End Try

    End Sub

End Class
