' Turns one invoice element of an XML response into an Invoice object and appends it to a list the
' caller supplies. WalkInvoiceRet first reads the header fields by relative XPath. It then builds
' three child collections: linked transactions, invoice lines, and line groups, each group holding
' its own nested lines. Every child gets PARENT_IDKEY from the invoice's TxnID and a 1-based
' SeqNum from its position, and nested group lines also get GroupPARENT_IDKEY from the group's
' TxnLineID, so those IDs must be read before the children are built. DataExtRet custom fields are
' handed to SetCustomFieldByTableNameQB. Any exception is logged and swallowed, and the invoice is
' then not added.
Option Strict Off
Option Explicit On

Imports System.Xml
Imports Enumerations

Partial Public Class Invoices

#Region "Walk"

    ''' <summary>
    ''' Takes one invoice node and the list to fill, and returns nothing; the list is changed in
    ''' place and is the only output. A Nothing node or a set gCancel adds nothing. If the list
    ''' itself is Nothing, the Add at the end throws, and the Catch below logs and swallows that
    ''' exception like any other.
    ''' </summary>
    Private Sub WalkInvoiceRet(ByVal InvoiceRet As XmlNode, ByVal _invoiceList As List(Of Invoice))
        ' Everything runs inside one Try, so a failure at any single field abandons the whole
        ' invoice rather than just that field. Child lists built before the failure are dropped
        ' along with the unfinished Invoice.
        Try
            'Go through all the elements of InvoiceRet
            '--------------------------------------------------------------------------------------
            If gCancel Then Exit Sub
            ' gCancel, tested just above, is checked before any work, so when it is set the call
            ' returns at once and the list is left untouched. A Nothing node returns the same way,
            ' before any XPath call could fail on it.
            If InvoiceRet Is Nothing Then Exit Sub
            ' A fresh Invoice is made for each call. Any element missing from the XML leaves the
            ' matching property at the default Invoice starts with, so an absent element and an
            ' element with empty text can end up with different values.
            Dim _invoice As New Invoice
            ' Each header field follows one pattern: look up the direct child by the relative path
            ' ./Name, and assign its InnerText only if that child exists. Under Option Strict Off,
            ' assigning that text to a property that is not a String converts it implicitly, and
            ' text that will not convert throws into the Catch.
            With _invoice
                'Get value of TxnID
                If Not InvoiceRet.SelectSingleNode("./TxnID") Is Nothing Then .TxnID = InvoiceRet.SelectSingleNode("./TxnID").InnerText

                'Get value of TimeCreated
                If Not InvoiceRet.SelectSingleNode("./TimeCreated") Is Nothing Then .TimeCreated = InvoiceRet.SelectSingleNode("./TimeCreated").InnerText

                'Get value of TimeModified
                If Not InvoiceRet.SelectSingleNode("./TimeModified") Is Nothing Then .TimeModified = InvoiceRet.SelectSingleNode("./TimeModified").InnerText

                'Get value of EditSequence
                If Not InvoiceRet.SelectSingleNode("./EditSequence") Is Nothing Then .EditSequence = InvoiceRet.SelectSingleNode("./EditSequence").InnerText

                'Get value of TxnNumber
                If Not InvoiceRet.SelectSingleNode("./TxnNumber") Is Nothing Then .TxnNumber = InvoiceRet.SelectSingleNode("./TxnNumber").InnerText

                'Get value of CustomerRef
                If Not InvoiceRet.SelectSingleNode("./CustomerRef") Is Nothing Then
                    ' Reached only when a CustomerRef element exists. ListID and FullName are read
                    ' independently, so a reference carrying only FullName sets
                    ' CustomerRef_FullName and leaves CustomerRef_ListID at its default.
                    If Not InvoiceRet.SelectSingleNode("./CustomerRef/ListID") Is Nothing Then .CustomerRef_ListID = InvoiceRet.SelectSingleNode("./CustomerRef/ListID").InnerText
                    If Not InvoiceRet.SelectSingleNode("./CustomerRef/FullName") Is Nothing Then .CustomerRef_FullName = InvoiceRet.SelectSingleNode("./CustomerRef/FullName").InnerText
                End If

                'Get value of ClassRef
                If Not InvoiceRet.SelectSingleNode("./ClassRef") Is Nothing Then
                    ' This uses the same two-level lookup as CustomerRef. The outer test on
                    ' ./ClassRef skips both inner lookups when the reference is absent, and the
                    ' inner paths match only ListID and FullName directly inside ClassRef.
                    If Not InvoiceRet.SelectSingleNode("./ClassRef/ListID") Is Nothing Then .ClassRef_ListID = InvoiceRet.SelectSingleNode("./ClassRef/ListID").InnerText
                    If Not InvoiceRet.SelectSingleNode("./ClassRef/FullName") Is Nothing Then .ClassRef_FullName = InvoiceRet.SelectSingleNode("./ClassRef/FullName").InnerText
                End If

                'Get value of ARAccountRef
                If Not InvoiceRet.SelectSingleNode("./ARAccountRef") Is Nothing Then
                    ' SelectSingleNode returns the first match in document order. If ARAccountRef
                    ' appeared more than once, only the first occurrence's ListID and FullName
                    ' would be read, and the rest would be ignored.
                    If Not InvoiceRet.SelectSingleNode("./ARAccountRef/ListID") Is Nothing Then .ARAccountRef_ListID = InvoiceRet.SelectSingleNode("./ARAccountRef/ListID").InnerText
                    If Not InvoiceRet.SelectSingleNode("./ARAccountRef/FullName") Is Nothing Then .ARAccountRef_FullName = InvoiceRet.SelectSingleNode("./ARAccountRef/FullName").InnerText
                End If

                'Get value of TemplateRef
                If Not InvoiceRet.SelectSingleNode("./TemplateRef") Is Nothing Then
                    ' Each field evaluates its XPath twice, once for the test and once for the
                    ' value. Both calls find the same node because nothing in this method changes
                    ' the document between them.
                    If Not InvoiceRet.SelectSingleNode("./TemplateRef/ListID") Is Nothing Then .TemplateRef_ListID = InvoiceRet.SelectSingleNode("./TemplateRef/ListID").InnerText
                    If Not InvoiceRet.SelectSingleNode("./TemplateRef/FullName") Is Nothing Then .TemplateRef_FullName = InvoiceRet.SelectSingleNode("./TemplateRef/FullName").InnerText
                End If

                'Get value of TxnDate
                If Not InvoiceRet.SelectSingleNode("./TxnDate") Is Nothing Then .TxnDate = InvoiceRet.SelectSingleNode("./TxnDate").InnerText

                'Get value of RefNumber
                If Not InvoiceRet.SelectSingleNode("./RefNumber") Is Nothing Then .RefNumber = InvoiceRet.SelectSingleNode("./RefNumber").InnerText

                'Get value of BillAddress
                If Not InvoiceRet.SelectSingleNode("./BillAddress") Is Nothing Then
                    ' Address parts are read one by one with no dependency between them. For
                    ' example, an address carrying only Addr1 and City fills those two and leaves
                    ' Addr2 to Addr5, State, PostalCode, Country and Note at their defaults.
                    If Not InvoiceRet.SelectSingleNode("./BillAddress/Addr1") Is Nothing Then .BillAddress_Addr1 = InvoiceRet.SelectSingleNode("./BillAddress/Addr1").InnerText
                    If Not InvoiceRet.SelectSingleNode("./BillAddress/Addr2") Is Nothing Then .BillAddress_Addr2 = InvoiceRet.SelectSingleNode("./BillAddress/Addr2").InnerText
                    If Not InvoiceRet.SelectSingleNode("./BillAddress/Addr3") Is Nothing Then .BillAddress_Addr3 = InvoiceRet.SelectSingleNode("./BillAddress/Addr3").InnerText
                    If Not InvoiceRet.SelectSingleNode("./BillAddress/Addr4") Is Nothing Then .BillAddress_Addr4 = InvoiceRet.SelectSingleNode("./BillAddress/Addr4").InnerText
                    If Not InvoiceRet.SelectSingleNode("./BillAddress/Addr5") Is Nothing Then .BillAddress_Addr5 = InvoiceRet.SelectSingleNode("./BillAddress/Addr5").InnerText
                    If Not InvoiceRet.SelectSingleNode("./BillAddress/City") Is Nothing Then .BillAddress_City = InvoiceRet.SelectSingleNode("./BillAddress/City").InnerText
                    If Not InvoiceRet.SelectSingleNode("./BillAddress/State") Is Nothing Then .BillAddress_State = InvoiceRet.SelectSingleNode("./BillAddress/State").InnerText
                    If Not InvoiceRet.SelectSingleNode("./BillAddress/PostalCode") Is Nothing Then .BillAddress_PostalCode = InvoiceRet.SelectSingleNode("./BillAddress/PostalCode").InnerText
                    If Not InvoiceRet.SelectSingleNode("./BillAddress/Country") Is Nothing Then .BillAddress_Country = InvoiceRet.SelectSingleNode("./BillAddress/Country").InnerText
                    If Not InvoiceRet.SelectSingleNode("./BillAddress/Note") Is Nothing Then .BillAddress_Note = InvoiceRet.SelectSingleNode("./BillAddress/Note").InnerText
                End If

                'Get value of ShipAddress
                If Not InvoiceRet.SelectSingleNode("./ShipAddress") Is Nothing Then
                    ' ShipAddress mirrors BillAddress part for part but writes the separate
                    ' ShipAddress_ properties, so nothing read for the billing address carries
                    ' over into the shipping one.
                    If Not InvoiceRet.SelectSingleNode("./ShipAddress/Addr1") Is Nothing Then .ShipAddress_Addr1 = InvoiceRet.SelectSingleNode("./ShipAddress/Addr1").InnerText
                    If Not InvoiceRet.SelectSingleNode("./ShipAddress/Addr2") Is Nothing Then .ShipAddress_Addr2 = InvoiceRet.SelectSingleNode("./ShipAddress/Addr2").InnerText
                    If Not InvoiceRet.SelectSingleNode("./ShipAddress/Addr3") Is Nothing Then .ShipAddress_Addr3 = InvoiceRet.SelectSingleNode("./ShipAddress/Addr3").InnerText
                    If Not InvoiceRet.SelectSingleNode("./ShipAddress/Addr4") Is Nothing Then .ShipAddress_Addr4 = InvoiceRet.SelectSingleNode("./ShipAddress/Addr4").InnerText
                    If Not InvoiceRet.SelectSingleNode("./ShipAddress/Addr5") Is Nothing Then .ShipAddress_Addr5 = InvoiceRet.SelectSingleNode("./ShipAddress/Addr5").InnerText
                    If Not InvoiceRet.SelectSingleNode("./ShipAddress/City") Is Nothing Then .ShipAddress_City = InvoiceRet.SelectSingleNode("./ShipAddress/City").InnerText
                    If Not InvoiceRet.SelectSingleNode("./ShipAddress/State") Is Nothing Then .ShipAddress_State = InvoiceRet.SelectSingleNode("./ShipAddress/State").InnerText
                    If Not InvoiceRet.SelectSingleNode("./ShipAddress/PostalCode") Is Nothing Then .ShipAddress_PostalCode = InvoiceRet.SelectSingleNode("./ShipAddress/PostalCode").InnerText
                    If Not InvoiceRet.SelectSingleNode("./ShipAddress/Country") Is Nothing Then .ShipAddress_Country = InvoiceRet.SelectSingleNode("./ShipAddress/Country").InnerText
                    If Not InvoiceRet.SelectSingleNode("./ShipAddress/Note") Is Nothing Then .ShipAddress_Note = InvoiceRet.SelectSingleNode("./ShipAddress/Note").InnerText
                End If

                'Get value of IsPending
                If Not InvoiceRet.SelectSingleNode("./IsPending") Is Nothing Then .IsPending = InvoiceRet.SelectSingleNode("./IsPending").InnerText

                'Get value of IsFinanceCharge
                If Not InvoiceRet.SelectSingleNode("./IsFinanceCharge") Is Nothing Then .IsFinanceCharge = InvoiceRet.SelectSingleNode("./IsFinanceCharge").InnerText

                'Get value of PONumber
                If Not InvoiceRet.SelectSingleNode("./PONumber") Is Nothing Then .PONumber = InvoiceRet.SelectSingleNode("./PONumber").InnerText

                'Get value of TermsRef
                If Not InvoiceRet.SelectSingleNode("./TermsRef") Is Nothing Then
                    ' TermsRef is read like the other references: the parent element is tested
                    ' first, then each child on its own.
                    If Not InvoiceRet.SelectSingleNode("./TermsRef/ListID") Is Nothing Then .TermsRef_ListID = InvoiceRet.SelectSingleNode("./TermsRef/ListID").InnerText
                    If Not InvoiceRet.SelectSingleNode("./TermsRef/FullName") Is Nothing Then .TermsRef_FullName = InvoiceRet.SelectSingleNode("./TermsRef/FullName").InnerText
                End If

                'Get value of DueDate
                If Not InvoiceRet.SelectSingleNode("./DueDate") Is Nothing Then .DueDate = InvoiceRet.SelectSingleNode("./DueDate").InnerText

                'Get value of SalesRepRef
                If Not InvoiceRet.SelectSingleNode("./SalesRepRef") Is Nothing Then
                    If Not InvoiceRet.SelectSingleNode("./SalesRepRef/ListID") Is Nothing Then .SalesRepRef_ListID = InvoiceRet.SelectSingleNode("./SalesRepRef/ListID").InnerText
                    If Not InvoiceRet.SelectSingleNode("./SalesRepRef/FullName") Is Nothing Then .SalesRepRef_FullName = InvoiceRet.SelectSingleNode("./SalesRepRef/FullName").InnerText
                End If


                'Get value of FOB
                If Not InvoiceRet.SelectSingleNode("./FOB") Is Nothing Then .FOB = InvoiceRet.SelectSingleNode("./FOB").InnerText

                'Get value of ShipDate
                If Not InvoiceRet.SelectSingleNode("./ShipDate") Is Nothing Then .ShipDate = InvoiceRet.SelectSingleNode("./ShipDate").InnerText

                'Get value of ShipMethodRef
                If Not InvoiceRet.SelectSingleNode("./ShipMethodRef") Is Nothing Then
                    ' ShipMethodRef is read with the same parent-then-children test, so a missing
                    ' ShipMethodRef leaves both ShipMethodRef_ properties untouched.
                    If Not InvoiceRet.SelectSingleNode("./ShipMethodRef/ListID") Is Nothing Then .ShipMethodRef_ListID = InvoiceRet.SelectSingleNode("./ShipMethodRef/ListID").InnerText
                    If Not InvoiceRet.SelectSingleNode("./ShipMethodRef/FullName") Is Nothing Then .ShipMethodRef_FullName = InvoiceRet.SelectSingleNode("./ShipMethodRef/FullName").InnerText
                End If


                'Get value of Subtotal
                If Not InvoiceRet.SelectSingleNode("./Subtotal") Is Nothing Then .Subtotal = InvoiceRet.SelectSingleNode("./Subtotal").InnerText

                'Get value of ItemSalesTaxRef
                If Not InvoiceRet.SelectSingleNode("./ItemSalesTaxRef") Is Nothing Then
                    ' ItemSalesTaxRef is read before the percentage and total that follow. The
                    ' reads do not depend on each other, so their order here has no effect on the
                    ' values.
                    If Not InvoiceRet.SelectSingleNode("./ItemSalesTaxRef/ListID") Is Nothing Then .ItemSalesTaxRef_ListID = InvoiceRet.SelectSingleNode("./ItemSalesTaxRef/ListID").InnerText
                    If Not InvoiceRet.SelectSingleNode("./ItemSalesTaxRef/FullName") Is Nothing Then .ItemSalesTaxRef_FullName = InvoiceRet.SelectSingleNode("./ItemSalesTaxRef/FullName").InnerText
                End If

                'Get value of SalesTaxPercentage
                If Not InvoiceRet.SelectSingleNode("./SalesTaxPercentage") Is Nothing Then .SalesTaxPercentage = InvoiceRet.SelectSingleNode("./SalesTaxPercentage").InnerText

                'Get value of SalesTaxTotal
                If Not InvoiceRet.SelectSingleNode("./SalesTaxTotal") Is Nothing Then .SalesTaxTotal = InvoiceRet.SelectSingleNode("./SalesTaxTotal").InnerText

                'Get value of AppliedAmount
                If Not InvoiceRet.SelectSingleNode("./AppliedAmount") Is Nothing Then .AppliedAmount = InvoiceRet.SelectSingleNode("./AppliedAmount").InnerText

                'Get value of BalanceRemaining
                If Not InvoiceRet.SelectSingleNode("./BalanceRemaining") Is Nothing Then .BalanceRemaining = InvoiceRet.SelectSingleNode("./BalanceRemaining").InnerText

                'Get value of CurrencyRef
                If Not InvoiceRet.SelectSingleNode("./CurrencyRef") Is Nothing Then
                    ' CurrencyRef ListID and FullName are read independently, like every other
                    ' reference in this block.
                    If Not InvoiceRet.SelectSingleNode("./CurrencyRef/ListID") Is Nothing Then .CurrencyRef_ListID = InvoiceRet.SelectSingleNode("./CurrencyRef/ListID").InnerText
                    If Not InvoiceRet.SelectSingleNode("./CurrencyRef/FullName") Is Nothing Then .CurrencyRef_FullName = InvoiceRet.SelectSingleNode("./CurrencyRef/FullName").InnerText
                End If

                'Get value of ExchangeRate
                If Not InvoiceRet.SelectSingleNode("./ExchangeRate") Is Nothing Then .ExchangeRate = InvoiceRet.SelectSingleNode("./ExchangeRate").InnerText

                'Get value of BalRemainingInHomeCurrency
                If Not InvoiceRet.SelectSingleNode("./BalRemainingInHomeCurrency") Is Nothing Then .BalRemainingInHomeCurrency = InvoiceRet.SelectSingleNode("./BalRemainingInHomeCurrency").InnerText

                'Get value of Memo
                If Not InvoiceRet.SelectSingleNode("./Memo") Is Nothing Then .Memo = InvoiceRet.SelectSingleNode("./Memo").InnerText

                'Get value of IsPaid
                If Not InvoiceRet.SelectSingleNode("./IsPaid") Is Nothing Then .IsPaid = InvoiceRet.SelectSingleNode("./IsPaid").InnerText

                'Get value of CustomerMsgRef
                If Not InvoiceRet.SelectSingleNode("./CustomerMsgRef") Is Nothing Then
                    ' CustomerMsgRef follows the same two-level pattern. Only its first occurrence
                    ' is read, because SelectSingleNode stops at the first match.
                    If Not InvoiceRet.SelectSingleNode("./CustomerMsgRef/ListID") Is Nothing Then .CustomerMsgRef_ListID = InvoiceRet.SelectSingleNode("./CustomerMsgRef/ListID").InnerText
                    If Not InvoiceRet.SelectSingleNode("./CustomerMsgRef/FullName") Is Nothing Then .CustomerMsgRef_FullName = InvoiceRet.SelectSingleNode("./CustomerMsgRef/FullName").InnerText
                End If

                'Get value of IsToBePrinted
                If Not InvoiceRet.SelectSingleNode("./IsToBePrinted") Is Nothing Then .IsToBePrinted = InvoiceRet.SelectSingleNode("./IsToBePrinted").InnerText

                'Get value of IsToBeEmailed
                If Not InvoiceRet.SelectSingleNode("./IsToBeEmailed") Is Nothing Then .IsToBeEmailed = InvoiceRet.SelectSingleNode("./IsToBeEmailed").InnerText

                'Get value of IsTaxIncluded
                If Not InvoiceRet.SelectSingleNode("./IsTaxIncluded") Is Nothing Then .IsTaxIncluded = InvoiceRet.SelectSingleNode("./IsTaxIncluded").InnerText

                'Get value of CustomerSalesTaxCodeRef
                If Not InvoiceRet.SelectSingleNode("./CustomerSalesTaxCodeRef") Is Nothing Then
                    ' The XML element is CustomerSalesTaxCodeRef, but the target properties are
                    ' named CustSalesTaxCodeRef_. A search by element name will not find where
                    ' these properties are set.
                    If Not InvoiceRet.SelectSingleNode("./CustomerSalesTaxCodeRef/ListID") Is Nothing Then .CustSalesTaxCodeRef_ListID = InvoiceRet.SelectSingleNode("./CustomerSalesTaxCodeRef/ListID").InnerText
                    If Not InvoiceRet.SelectSingleNode("./CustomerSalesTaxCodeRef/FullName") Is Nothing Then .CustSalesTaxCodeRef_FullName = InvoiceRet.SelectSingleNode("./CustomerSalesTaxCodeRef/FullName").InnerText
                End If

                'Get value of SuggestedDiscountAmount
                If Not InvoiceRet.SelectSingleNode("./SuggestedDiscountAmount") Is Nothing Then .SuggestedDiscountAmount = InvoiceRet.SelectSingleNode("./SuggestedDiscountAmount").InnerText

                'Get value of SuggestedDiscountDate
                If Not InvoiceRet.SelectSingleNode("./SuggestedDiscountDate") Is Nothing Then .SuggestedDiscountDate = InvoiceRet.SelectSingleNode("./SuggestedDiscountDate").InnerText

                'Get value of Other
                If Not InvoiceRet.SelectSingleNode("./Other") Is Nothing Then .Other = InvoiceRet.SelectSingleNode("./Other").InnerText

                'Get value of ExternalGUID
                If Not InvoiceRet.SelectSingleNode("./ExternalGUID") Is Nothing Then .ExternalGUID = InvoiceRet.SelectSingleNode("./ExternalGUID").InnerText

                ' Header custom fields come only from DataExtRet elements directly under the
                ' invoice. Those inside line or group nodes are handled separately below, with the
                ' table name Item.
                Dim _nodeList As XmlNodeList
                _nodeList = InvoiceRet.SelectNodes("./DataExtRet")
                If Not _nodeList Is Nothing Then
                    ' All header DataExtRet nodes are passed at once with TableNameQB and the
                    ' fifteen CustomField properties. If the helper's parameters are ByRef, VB
                    ' copies each property in and writes the returned value back to it after the
                    ' call, which is how the invoice would receive the values.
                    SetCustomFieldByTableNameQB(TableNameQB, _nodeList, .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, .CustomField6, .CustomField7, .CustomField8, .CustomField9, .CustomField10, .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)
                End If

                '------------------------------------------
                'The section below exhibits the existence of complex types which contain
                'zero or more occourances of elements within them.
                '------------------------------------------

                'Get value of LinkedTxn zero or more occourances
                Dim LinkedTxnNodeList As XmlNodeList
                ' SelectNodes returns every direct LinkedTxn child in document order. When there
                ' are none, Count is 0 and the For loop from 0 to -1 runs no times, leaving
                ' linkedTxnList as it was.
                LinkedTxnNodeList = InvoiceRet.SelectNodes("./LinkedTxn")
                If Not LinkedTxnNodeList Is Nothing Then
                    Dim _LinkedTxn As New LinkedTxn
                    Dim LinkedTxnCounter As Integer = 0
                    For LinkedTxnCounter = 0 To LinkedTxnNodeList.Count - 1
                        ' A new object is needed on each pass. Add stores the reference, so
                        ' reusing one instance would leave every list entry pointing at the same
                        ' object, holding the last node's values.
                        _LinkedTxn = New LinkedTxn
                        ' Item(counter) is 0-based, which matches the loop range 0 To Count - 1.
                        Dim _node As XmlNode = LinkedTxnNodeList.Item(LinkedTxnCounter)
                        With _LinkedTxn
                            'Get value of TxnID
                            If Not _node.SelectSingleNode("./TxnID") Is Nothing Then .TxnID = _node.SelectSingleNode("./TxnID").InnerText
                            'Get value of TxnType
                            If Not _node.SelectSingleNode("./TxnType") Is Nothing Then .TxnType = _node.SelectSingleNode("./TxnType").InnerText
                            'Get value of TxnDate
                            If Not _node.SelectSingleNode("./TxnDate") Is Nothing Then .TxnDate = _node.SelectSingleNode("./TxnDate").InnerText
                            'Get value of RefNumber
                            If Not _node.SelectSingleNode("./RefNumber") Is Nothing Then .RefNumber = _node.SelectSingleNode("./RefNumber").InnerText
                            'Get value of LinkType
                            If Not _node.SelectSingleNode("./LinkType") Is Nothing Then .LinkType = _node.SelectSingleNode("./LinkType").InnerText
                            'Get value of Amount
                            If Not _node.SelectSingleNode("./Amount") Is Nothing Then .Amount = _node.SelectSingleNode("./Amount").InnerText
                        End With
                        ' TxnID was read from the header earlier in this same With block, so it is
                        ' already set when the child is linked. If the invoice had no TxnID
                        ' element, the child gets whatever default TxnID holds.
                        _LinkedTxn.PARENT_IDKEY = _invoice.TxnID
                        ' SeqNum is the 1-based position among the LinkedTxn elements. The first
                        ' one, at counter 0, gets 1, and the third, at counter 2, gets 3.
                        _LinkedTxn.SeqNum = LinkedTxnCounter + 1
                        _invoice.linkedTxnList.Add(_LinkedTxn)
                    Next LinkedTxnCounter
                End If

                'Get value of InvoiceLineRet zero or more occourances
                Dim InvoiceLineRetNodeList As XmlNodeList
                ' ./InvoiceLineRet matches only lines directly under the invoice. Lines inside an
                ' InvoiceLineGroupRet are not matched here; they are gathered in the group loop
                ' below, so no line is listed twice.
                InvoiceLineRetNodeList = InvoiceRet.SelectNodes("./InvoiceLineRet")
                If Not InvoiceLineRetNodeList Is Nothing Then
                    Dim InvoiceLineRetCounter As Integer = 0
                    Dim _InvoiceLineRet As New InvoiceLineRet
                    For InvoiceLineRetCounter = 0 To InvoiceLineRetNodeList.Count - 1
                        ' A new line object is made on each pass for the same reason as in the
                        ' LinkedTxn loop: every entry in the list must be its own object.
                        _InvoiceLineRet = New InvoiceLineRet
                        Dim _node As XmlNode = InvoiceLineRetNodeList.Item(InvoiceLineRetCounter)
                        With _InvoiceLineRet
                            'Get value of TxnLineID
                            If Not _node.SelectSingleNode("./TxnLineID") Is Nothing Then .TxnLineID = _node.SelectSingleNode("./TxnLineID").InnerText
                            'Get value of ItemRef
                            If Not _node.SelectSingleNode("./ItemRef") Is Nothing Then
                                ' ItemRef is read with the parent-then-children test, so a line
                                ' without an ItemRef leaves both ItemRef_ properties at their
                                ' defaults.
                                If Not _node.SelectSingleNode("./ItemRef/ListID") Is Nothing Then .ItemRef_ListID = _node.SelectSingleNode("./ItemRef/ListID").InnerText
                                If Not _node.SelectSingleNode("./ItemRef/FullName") Is Nothing Then .ItemRef_FullName = _node.SelectSingleNode("./ItemRef/FullName").InnerText
                            End If
                            'Get value of Desc
                            If Not _node.SelectSingleNode("./Desc") Is Nothing Then .Desc = _node.SelectSingleNode("./Desc").InnerText
                            'Get value of Quantity
                            If Not _node.SelectSingleNode("./Quantity") Is Nothing Then .Quantity = _node.SelectSingleNode("./Quantity").InnerText
                            'Get value of UnitOfMeasure
                            If Not _node.SelectSingleNode("./UnitOfMeasure") Is Nothing Then .UnitOfMeasure = _node.SelectSingleNode("./UnitOfMeasure").InnerText
                            'Get value of Rate
                            If Not _node.SelectSingleNode("./Rate") Is Nothing Then .Rate = _node.SelectSingleNode("./Rate").InnerText
                            'Get value of RatePercent
                            If Not _node.SelectSingleNode("./RatePercent") Is Nothing Then .RatePercent = _node.SelectSingleNode("./RatePercent").InnerText
                            'Get value of ClassRef
                            If Not _node.SelectSingleNode("./ClassRef") Is Nothing Then
                                If Not _node.SelectSingleNode("./ClassRef/ListID") Is Nothing Then .ClassRef_ListID = _node.SelectSingleNode("./ClassRef/ListID").InnerText
                                If Not _node.SelectSingleNode("./ClassRef/FullName") Is Nothing Then .ClassRef_FullName = _node.SelectSingleNode("./ClassRef/FullName").InnerText
                            End If
                            'Get value of Amount
                            If Not _node.SelectSingleNode("./Amount") Is Nothing Then .Amount = _node.SelectSingleNode("./Amount").InnerText
                            'Get value of TaxAmount
                            If Not _node.SelectSingleNode("./TaxAmount") Is Nothing Then .TaxAmount = _node.SelectSingleNode("./TaxAmount").InnerText
                            'Get value of InvSiteRef
                            If Not _node.SelectSingleNode("./InventorySiteRef") Is Nothing Then
                                ' The element InventorySiteRef fills the properties named
                                ' InvSiteRef_, so the element name and the property name differ
                                ' here.
                                If Not _node.SelectSingleNode("./InventorySiteRef/ListID") Is Nothing Then .InvSiteRef_ListID = _node.SelectSingleNode("./InventorySiteRef/ListID").InnerText
                                If Not _node.SelectSingleNode("./InventorySiteRef/FullName") Is Nothing Then .InvSiteRef_FullName = _node.SelectSingleNode("./InventorySiteRef/FullName").InnerText
                            End If
                            'Get value of InvSiteLocRef
                            If Not _node.SelectSingleNode("./InventorySiteLocationRef") Is Nothing Then
                                ' The element InventorySiteLocationRef fills the properties named
                                ' InvSiteLocRef_.
                                If Not _node.SelectSingleNode("./InventorySiteLocationRef/ListID") Is Nothing Then .InvSiteLocRef_ListID = _node.SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText
                                If Not _node.SelectSingleNode("./InventorySiteLocationRef/FullName") Is Nothing Then .InvSiteLocRef_FullName = _node.SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText
                            End If
                            'Get value of SerialNumber
                            If Not _node.SelectSingleNode("./SerialNumber") Is Nothing Then .SerialNumber = _node.SelectSingleNode("./SerialNumber").InnerText
                            'Get value of LotNumber
                            If Not _node.SelectSingleNode("./LotNumber") Is Nothing Then .LotNumber = _node.SelectSingleNode("./LotNumber").InnerText
                            'Get value of ServiceDate
                            If Not _node.SelectSingleNode("./ServiceDate") Is Nothing Then .ServiceDate = _node.SelectSingleNode("./ServiceDate").InnerText
                            'Get value of SalesTaxCodeRef
                            If Not _node.SelectSingleNode("./SalesTaxCodeRef") Is Nothing Then
                                If Not _node.SelectSingleNode("./SalesTaxCodeRef/ListID") Is Nothing Then .SalesTaxCodeRef_ListID = _node.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                                If Not _node.SelectSingleNode("./SalesTaxCodeRef/FullName") Is Nothing Then .SalesTaxCodeRef_FullName = _node.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                            End If
                            'Get value of IsTaxable
                            If Not _node.SelectSingleNode("./IsTaxable") Is Nothing Then .IsTaxable = _node.SelectSingleNode("./IsTaxable").InnerText
                            'Get value of Other1
                            If Not _node.SelectSingleNode("./Other1") Is Nothing Then .Other1 = _node.SelectSingleNode("./Other1").InnerText
                            'Get value of Other2
                            If Not _node.SelectSingleNode("./Other2") Is Nothing Then .Other2 = _node.SelectSingleNode("./Other2").InnerText
                            'Get value of DataExt zero or more occourances
                            Dim DataExtRetNodeList2 As XmlNodeList
                            ' The path is relative to the line node, so only this line's own
                            ' DataExtRet children are collected, not the invoice's or another
                            ' line's.
                            DataExtRetNodeList2 = _node.SelectNodes("./DataExtRet")
                            If Not DataExtRetNodeList2 Is Nothing Then
                                ' Line custom fields pass the fixed table name Item instead of
                                ' TableNameQB. The helper therefore receives Item for every line,
                                ' while the header call above receives the invoice's table name.
                                SetCustomFieldByTableNameQB("Item", DataExtRetNodeList2, .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, .CustomField6, .CustomField7, .CustomField8, .CustomField9, .CustomField10, .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)
                            End If
                        End With
                        ' Each top-level line is tied to the invoice by its TxnID. These lines get
                        ' no GroupPARENT_IDKEY, which sets them apart from the nested lines below.
                        _InvoiceLineRet.PARENT_IDKEY = _invoice.TxnID
                        ' This SeqNum counts top-level lines only. For example, three lines and
                        ' two groups get 1 to 3 and 1 to 2 in separate sequences.
                        _InvoiceLineRet.SeqNum = InvoiceLineRetCounter + 1
                        _invoice.invoiceLineRetList.Add(_InvoiceLineRet)
                    Next InvoiceLineRetCounter
                End If

                'Get value of InvoiceLineGroupRet zero or more occourances
                Dim InvoiceLineGroupRetNodeList As XmlNodeList
                ' Groups are gathered separately from plain lines. The relative order of lines and
                ' groups in the XML is not recorded, only each one's position within its own kind.
                InvoiceLineGroupRetNodeList = InvoiceRet.SelectNodes("./InvoiceLineGroupRet")
                If Not InvoiceLineGroupRetNodeList Is Nothing Then
                    Dim InvoiceLineGroupRetCounter As Integer = 0
                    Dim _InvoiceLineGroupRet As New InvoiceLineGroupRet
                    For InvoiceLineGroupRetCounter = 0 To InvoiceLineGroupRetNodeList.Count - 1
                        ' A new group object is made on each pass, so every group keeps its own
                        ' fields and its own nested line list.
                        _InvoiceLineGroupRet = New InvoiceLineGroupRet
                        Dim _node As XmlNode = InvoiceLineGroupRetNodeList.Item(InvoiceLineGroupRetCounter)
                        With _InvoiceLineGroupRet
                            'Get value of TxnLineID
                            If Not _node.SelectSingleNode("./TxnLineID") Is Nothing Then .TxnLineID = _node.SelectSingleNode("./TxnLineID").InnerText
                            'Get value of ItemGroupRef
                            If Not _node.SelectSingleNode("./ItemGroupRef") Is Nothing Then
                                ' ItemGroupRef is read with the same two-level test as the other
                                ' references.
                                If Not _node.SelectSingleNode("./ItemGroupRef/ListID") Is Nothing Then .ItemGroupRef_ListID = _node.SelectSingleNode("./ItemGroupRef/ListID").InnerText
                                If Not _node.SelectSingleNode("./ItemGroupRef/FullName") Is Nothing Then .ItemGroupRef_FullName = _node.SelectSingleNode("./ItemGroupRef/FullName").InnerText
                            End If
                            'Get value of Desc
                            If Not _node.SelectSingleNode("./Desc") Is Nothing Then .Desc = _node.SelectSingleNode("./Desc").InnerText
                            'Get value of Quantity
                            If Not _node.SelectSingleNode("./Quantity") Is Nothing Then .Quantity = _node.SelectSingleNode("./Quantity").InnerText
                            'Get value of UnitOfMeasure
                            If Not _node.SelectSingleNode("./UnitOfMeasure") Is Nothing Then .UnitOfMeasure = _node.SelectSingleNode("./UnitOfMeasure").InnerText
                            'Get value of IsPrintItemsInGroup
                            If Not _node.SelectSingleNode("./IsPrintItemsInGroup") Is Nothing Then .IsPrintItemsInGroup = _node.SelectSingleNode("./IsPrintItemsInGroup").InnerText
                            'Get value of TotalAmount
                            If Not _node.SelectSingleNode("./TotalAmount") Is Nothing Then .TotalAmount = _node.SelectSingleNode("./TotalAmount").InnerText

                            'Get value of InvoiceLineRet zero or more occourances
                            Dim InvoiceLineRetNodeList2 As XmlNodeList
                            ' Nested lines are searched relative to the group node, so each group
                            ' collects only its own lines.
                            InvoiceLineRetNodeList2 = _node.SelectNodes("./InvoiceLineRet")
                            If Not InvoiceLineRetNodeList2 Is Nothing Then
                                Dim InvoiceLineRetCounter2 As Integer = 0
                                Dim _InvoiceLineRet As New InvoiceLineRet
                                For InvoiceLineRetCounter2 = 0 To InvoiceLineRetNodeList2.Count - 1
                                    ' A new object is made for each nested line, so entries in the
                                    ' group's list never share state.
                                    _InvoiceLineRet = New InvoiceLineRet
                                    Dim _node2 As XmlNode = InvoiceLineRetNodeList2.Item(InvoiceLineRetCounter2)
                                    With _InvoiceLineRet
                                        'Get value of TxnLineID
                                        If Not _node2.SelectSingleNode("./TxnLineID") Is Nothing Then .TxnLineID = _node2.SelectSingleNode("./TxnLineID").InnerText
                                        'Get value of ItemRef
                                        If Not _node2.SelectSingleNode("./ItemRef") Is Nothing Then
                                            If Not _node2.SelectSingleNode("./ItemRef/ListID") Is Nothing Then .ItemRef_ListID = _node2.SelectSingleNode("./ItemRef/ListID").InnerText
                                            If Not _node2.SelectSingleNode("./ItemRef/FullName") Is Nothing Then .ItemRef_FullName = _node2.SelectSingleNode("./ItemRef/FullName").InnerText
                                        End If
                                        'Get value of Desc
                                        If Not _node2.SelectSingleNode("./Desc") Is Nothing Then .Desc = _node2.SelectSingleNode("./Desc").InnerText
                                        'Get value of Quantity
                                        If Not _node2.SelectSingleNode("./Quantity") Is Nothing Then .Quantity = _node2.SelectSingleNode("./Quantity").InnerText
                                        'Get value of UnitOfMeasure
                                        If Not _node2.SelectSingleNode("./UnitOfMeasure") Is Nothing Then .UnitOfMeasure = _node2.SelectSingleNode("./UnitOfMeasure").InnerText
                                        'Get value of Rate
                                        If Not _node2.SelectSingleNode("./Rate") Is Nothing Then .Rate = _node2.SelectSingleNode("./Rate").InnerText
                                        'Get value of RatePercent
                                        If Not _node2.SelectSingleNode("./RatePercent") Is Nothing Then .RatePercent = _node2.SelectSingleNode("./RatePercent").InnerText
                                        'Get value of ClassRef
                                        If Not _node2.SelectSingleNode("./ClassRef") Is Nothing Then
                                            If Not _node2.SelectSingleNode("./ClassRef/ListID") Is Nothing Then .ClassRef_ListID = _node2.SelectSingleNode("./ClassRef/ListID").InnerText
                                            If Not _node2.SelectSingleNode("./ClassRef/FullName") Is Nothing Then .ClassRef_FullName = _node2.SelectSingleNode("./ClassRef/FullName").InnerText
                                        End If
                                        'Get value of Amount
                                        If Not _node2.SelectSingleNode("./Amount") Is Nothing Then .Amount = _node2.SelectSingleNode("./Amount").InnerText
                                        'Get value of TaxAmount
                                        If Not _node2.SelectSingleNode("./TaxAmount") Is Nothing Then .TaxAmount = _node2.SelectSingleNode("./TaxAmount").InnerText
                                        'Get value of InvSiteRef
                                        If Not _node2.SelectSingleNode("./InventorySiteRef") Is Nothing Then
                                            If Not _node2.SelectSingleNode("./InventorySiteRef/ListID") Is Nothing Then .InvSiteRef_ListID = _node2.SelectSingleNode("./InventorySiteRef/ListID").InnerText
                                            If Not _node2.SelectSingleNode("./InventorySiteRef/FullName") Is Nothing Then .InvSiteRef_FullName = _node2.SelectSingleNode("./InventorySiteRef/FullName").InnerText
                                        End If
                                        'Get value of InvSiteLocRef
                                        If Not _node2.SelectSingleNode("./InventorySiteLocationRef") Is Nothing Then
                                            If Not _node2.SelectSingleNode("./InventorySiteLocationRef/ListID") Is Nothing Then .InvSiteLocRef_ListID = _node2.SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText
                                            If Not _node2.SelectSingleNode("./InventorySiteLocationRef/FullName") Is Nothing Then .InvSiteLocRef_FullName = _node2.SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText
                                        End If
                                        'Get value of SerialNumber
                                        If Not _node2.SelectSingleNode("./SerialNumber") Is Nothing Then .SerialNumber = _node2.SelectSingleNode("./SerialNumber").InnerText
                                        'Get value of LotNumber
                                        If Not _node2.SelectSingleNode("./LotNumber") Is Nothing Then .LotNumber = _node2.SelectSingleNode("./LotNumber").InnerText
                                        'Get value of ServiceDate
                                        If Not _node2.SelectSingleNode("./ServiceDate") Is Nothing Then .ServiceDate = _node2.SelectSingleNode("./ServiceDate").InnerText
                                        'Get value of SalesTaxCodeRef
                                        If Not _node2.SelectSingleNode("./SalesTaxCodeRef") Is Nothing Then
                                            If Not _node2.SelectSingleNode("./SalesTaxCodeRef/ListID") Is Nothing Then .SalesTaxCodeRef_ListID = _node2.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                                            If Not _node2.SelectSingleNode("./SalesTaxCodeRef/FullName") Is Nothing Then .SalesTaxCodeRef_FullName = _node2.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                                        End If
                                        'Get value of IsTaxable
                                        If Not _node2.SelectSingleNode("./IsTaxable") Is Nothing Then .IsTaxable = _node2.SelectSingleNode("./IsTaxable").InnerText
                                        'Get value of Other1
                                        If Not _node2.SelectSingleNode("./Other1") Is Nothing Then .Other1 = _node2.SelectSingleNode("./Other1").InnerText
                                        'Get value of Other2
                                        If Not _node2.SelectSingleNode("./Other2") Is Nothing Then .Other2 = _node2.SelectSingleNode("./Other2").InnerText
                                        'Get value of DataExt zero or more occourances
                                        Dim DataExtRetNodeList2 As XmlNodeList
                                        DataExtRetNodeList2 = _node2.SelectNodes("./DataExtRet")
                                        If Not DataExtRetNodeList2 Is Nothing Then
                                            SetCustomFieldByTableNameQB("Item", DataExtRetNodeList2, .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, .CustomField6, .CustomField7, .CustomField8, .CustomField9, .CustomField10, .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)
                                        End If
                                    End With
                                    _InvoiceLineRet.PARENT_IDKEY = _invoice.TxnID
                                    ' GroupPARENT_IDKEY takes the group's TxnLineID, which is read
                                    ' at the top of this group's With block, before the nested
                                    ' loop. Moving that read below the loop would leave the link
                                    ' unset.
                                    _InvoiceLineRet.GroupPARENT_IDKEY = _InvoiceLineGroupRet.TxnLineID
                                    ' InvoiceLineRetCounter2 restarts at 0 for every group, so
                                    ' nested SeqNum runs 1, 2, and so on within each group. For
                                    ' example, two groups with two lines each give 1, 2 and 1, 2.
                                    _InvoiceLineRet.SeqNum = InvoiceLineRetCounter2 + 1
                                    ' Nested lines go into the group's own invoiceLineRetList, not
                                    ' the invoice's, so the invoice-level list holds only
                                    ' top-level lines.
                                    _InvoiceLineGroupRet.invoiceLineRetList.Add(_InvoiceLineRet)
                                Next InvoiceLineRetCounter2
                            End If

                            'Get value of DataExt zero or more occourances
                            Dim DataExtRetNodeList As XmlNodeList
                            ' ./DataExtRet relative to the group matches only the group's direct
                            ' children. The nested lines' extensions, already handled above, are
                            ' not read again for the group.
                            DataExtRetNodeList = _node.SelectNodes("./DataExtRet")
                            If Not DataExtRetNodeList Is Nothing Then
                                ' Group custom fields also pass the table name Item, the same as
                                ' line custom fields.
                                SetCustomFieldByTableNameQB("Item", DataExtRetNodeList, .CustomField1, .CustomField2, .CustomField3, .CustomField4, .CustomField5, .CustomField6, .CustomField7, .CustomField8, .CustomField9, .CustomField10, .CustomField11, .CustomField12, .CustomField13, .CustomField14, .CustomField15)
                            End If

                        End With
                        ' The group is linked to the invoice by TxnID, as plain lines are. Its
                        ' nested lines carry both this key and the group's TxnLineID.
                        _InvoiceLineGroupRet.PARENT_IDKEY = _invoice.TxnID
                        ' The group SeqNum is 1-based among groups only, independent of the
                        ' top-level line numbering.
                        _InvoiceLineGroupRet.SeqNum = InvoiceLineGroupRetCounter + 1
                        _invoice.invoiceLineGroupRetList.Add(_InvoiceLineGroupRet)
                    Next InvoiceLineGroupRetCounter
                End If
            End With
            ' The invoice is appended only after every field and child has been read. An exception
            ' anywhere above skips this line, so the list never receives a half-built invoice.
            _invoiceList.Add(_invoice)
            '------------------------------------------
            'end of complex types
            '------------------------------------------
        Catch _err As Exception
            ' The error is written to the log with gError and gAppName, and the exception is not
            ' rethrown. The caller carries on as if the call had returned normally, and the list
            ' alone does not show that an invoice was dropped.
            glog.LogEntry(gError, _err.Message, gAppName, False)
            ' NewError also records the failure, passing TableNameQB and the exception message
            ' along with the literal label shown, an empty string and Nothing.
            NewError(TableNameQB, "WalkEstimateRet", _err.Message, "", Nothing)
        End Try
    End Sub

#End Region

End Class
