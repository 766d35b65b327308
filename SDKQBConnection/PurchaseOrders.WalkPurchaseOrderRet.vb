Imports System.Data.SqlClient
Imports System.Xml
Imports SDKDatabase

Partial Public Class PurchaseOrders

    ''' <summary>
    ''' Turns one PurchaseOrderRet node into a PurchaseOrder with its linked transactions, lines,
    ''' line groups and custom fields, and appends it to _purchaseOrderList. The append is the very
    ''' last step, so a failure anywhere leaves the list without a half-built order. The error is
    ''' logged and recorded, and the caller carries on with the next node.
    ''' </summary>
    Private Sub WalkPurchaseOrderRet(ByVal PurchaseOrderRet As System.Xml.XmlNode, ByVal _purchaseOrderList As List(Of PurchaseOrder))

        ' One Try spans the header, links, lines and groups, and there is no per-line recovery. A
        ' single bad element anywhere discards everything parsed for this order.
        Try
            'Go no further if cancelled
            If (gCancel = True) Then Exit Sub
            '
            If IsNothing(PurchaseOrderRet) Then Exit Sub
            '
            Dim _purchaseOrder As New PurchaseOrder


            ' Inside this With, the leading dot refers to the order being built.
            With _purchaseOrder
                ' Every path starts with ./ and so matches only direct children of the current
                ' node. The header's ./ClassRef never picks up a line's ClassRef; the line blocks
                ' below read their own. A field whose element is absent keeps its default value.
                ' An element that is present but empty sets the field to an empty string, since
                ' the InnerText of an empty element is empty.
                If Not PurchaseOrderRet.SelectSingleNode("./TxnID") Is Nothing Then
                    ' TxnID is the value that later fills PARENT_IDKEY on every linked
                    ' transaction, direct line, group and grouped line built below. If the node
                    ' held two TxnID children, SelectSingleNode returns the first in document
                    ' order. So the first one wins here, and the same rule applies to every other
                    ' single-value read in this method.
                    .TxnID = PurchaseOrderRet.SelectSingleNode("./TxnID").InnerText
                End If
                If Not PurchaseOrderRet.SelectSingleNode("./TimeCreated") Is Nothing Then
                    ' TimeCreated and TimeModified are read independently, so a node carrying only
                    ' TimeModified leaves TimeCreated at its default. InnerText returns the
                    ' element's text exactly, so any spaces inside the element are kept in the
                    ' stored value.
                    .TimeCreated = PurchaseOrderRet.SelectSingleNode("./TimeCreated").InnerText
                End If
                If Not PurchaseOrderRet.SelectSingleNode("./TimeModified") Is Nothing Then
                    .TimeModified = PurchaseOrderRet.SelectSingleNode("./TimeModified").InnerText
                End If
                If Not PurchaseOrderRet.SelectSingleNode("./EditSequence") Is Nothing Then
                    ' EditSequence is kept exactly as sent. Nothing here compares or changes it.
                    .EditSequence = PurchaseOrderRet.SelectSingleNode("./EditSequence").InnerText
                End If
                ' Each header field is a separate lookup against the same node and writes a
                ' different property. Their order among themselves therefore has no effect on the
                ' result. Only the TxnID read has to stay ahead of the child blocks that copy it.
                If Not PurchaseOrderRet.SelectSingleNode("./TxnNumber") Is Nothing Then
                    .TxnNumber = PurchaseOrderRet.SelectSingleNode("./TxnNumber").InnerText
                End If


                ' The outer test only spares the inner lookups. The full path in each inner test
                ' is what actually guards the read, so ListID or FullName may each be missing on
                ' its own.
                If Not PurchaseOrderRet.SelectSingleNode("./VendorRef") Is Nothing Then
                    ' Each path here is evaluated twice, once for the test and once for the read.
                    ' Both calls return the same node because nothing changes the document in
                    ' between. A VendorRef holding only FullName sets VendorRef_FullName and
                    ' leaves VendorRef_ListID at its default, with no error raised.
                    If Not PurchaseOrderRet.SelectSingleNode("./VendorRef/ListID") Is Nothing Then
                        .VendorRef_ListID = PurchaseOrderRet.SelectSingleNode("./VendorRef/ListID").InnerText
                    End If
                    If Not PurchaseOrderRet.SelectSingleNode("./VendorRef/FullName") Is Nothing Then
                        .VendorRef_FullName = PurchaseOrderRet.SelectSingleNode("./VendorRef/FullName").InnerText
                    End If
                End If

                ' The header ClassRef fills the order's ClassRef_ fields. Lines fill fields of the
                ' same name on their own objects, so a class set on the order is not copied down
                ' to lines that lack one.
                If Not PurchaseOrderRet.SelectSingleNode("./ClassRef") Is Nothing Then
                    If Not PurchaseOrderRet.SelectSingleNode("./ClassRef/ListID") Is Nothing Then
                        .ClassRef_ListID = PurchaseOrderRet.SelectSingleNode("./ClassRef/ListID").InnerText
                    End If
                    If Not PurchaseOrderRet.SelectSingleNode("./ClassRef/FullName") Is Nothing Then
                        .ClassRef_FullName = PurchaseOrderRet.SelectSingleNode("./ClassRef/FullName").InnerText
                    End If
                End If

                ' The element is InventorySiteRef but the properties are named InvSiteRef_, so
                ' searching the object model for the element name will not find them. The same
                ' shortening applies to InventorySiteLocationRef, which becomes InvSiteLocRef_.
                If Not PurchaseOrderRet.SelectSingleNode("./InventorySiteRef") Is Nothing Then
                    If Not PurchaseOrderRet.SelectSingleNode("./InventorySiteRef/ListID") Is Nothing Then
                        .InvSiteRef_ListID = PurchaseOrderRet.SelectSingleNode("./InventorySiteRef/ListID").InnerText
                    End If
                    If Not PurchaseOrderRet.SelectSingleNode("./InventorySiteRef/FullName") Is Nothing Then
                        .InvSiteRef_FullName = PurchaseOrderRet.SelectSingleNode("./InventorySiteRef/FullName").InnerText
                    End If
                End If

                ' Site and site location are read as unrelated blocks. A location is stored even
                ' when no site element is present, and nothing here checks that the two belong
                ' together.
                If Not PurchaseOrderRet.SelectSingleNode("./InventorySiteLocationRef") Is Nothing Then
                    If Not PurchaseOrderRet.SelectSingleNode("./InventorySiteLocationRef/ListID") Is Nothing Then
                        .InvSiteLocRef_ListID = PurchaseOrderRet.SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText
                    End If
                    If Not PurchaseOrderRet.SelectSingleNode("./InventorySiteLocationRef/FullName") Is Nothing Then
                        .InvSiteLocRef_FullName = PurchaseOrderRet.SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText
                    End If
                End If

                ' ShipToEntityRef follows the same two-child pattern. Each reference block in this
                ' method writes only its _ListID and _FullName pair and ignores any other child
                ' the reference element might contain.
                If Not PurchaseOrderRet.SelectSingleNode("./ShipToEntityRef") Is Nothing Then
                    If Not PurchaseOrderRet.SelectSingleNode("./ShipToEntityRef/ListID") Is Nothing Then
                        .ShipToEntityRef_ListID = PurchaseOrderRet.SelectSingleNode("./ShipToEntityRef/ListID").InnerText
                    End If
                    If Not PurchaseOrderRet.SelectSingleNode("./ShipToEntityRef/FullName") Is Nothing Then
                        .ShipToEntityRef_FullName = PurchaseOrderRet.SelectSingleNode("./ShipToEntityRef/FullName").InnerText
                    End If
                End If

                ' _purchaseOrder is created fresh on each call, so a field left unset here holds
                ' whatever PurchaseOrder's constructor gives it. It never holds a value left over
                ' from the previous order.
                If Not PurchaseOrderRet.SelectSingleNode("./TemplateRef") Is Nothing Then
                    If Not PurchaseOrderRet.SelectSingleNode("./TemplateRef/ListID") Is Nothing Then
                        .TemplateRef_ListID = PurchaseOrderRet.SelectSingleNode("./TemplateRef/ListID").InnerText
                    End If
                    If Not PurchaseOrderRet.SelectSingleNode("./TemplateRef/FullName") Is Nothing Then
                        .TemplateRef_FullName = PurchaseOrderRet.SelectSingleNode("./TemplateRef/FullName").InnerText
                    End If
                End If
                ' The date is kept in the text form it arrives in. No parsing or time zone
                ' handling happens here.
                If Not PurchaseOrderRet.SelectSingleNode("./TxnDate") Is Nothing Then
                    .TxnDate = PurchaseOrderRet.SelectSingleNode("./TxnDate").InnerText
                End If
                ' RefNumber is kept in text form. When the property is a String, a value such as
                ' 00042 keeps its leading zeros; an implicit conversion to a number would turn it
                ' into 42.
                If Not PurchaseOrderRet.SelectSingleNode("./RefNumber") Is Nothing Then
                    .RefNumber = PurchaseOrderRet.SelectSingleNode("./RefNumber").InnerText
                End If

                ' Each of the ten address parts is optional. An address with only Addr1, City and
                ' PostalCode sets those three properties and leaves the other seven at their
                ' defaults, including Addr2 to Addr5, State, Country and Note. Later parts are not
                ' shifted up to fill gaps.
                If Not PurchaseOrderRet.SelectSingleNode("./VendorAddress") Is Nothing Then
                    If Not PurchaseOrderRet.SelectSingleNode("./VendorAddress/Addr1") Is Nothing Then
                        .VendorAddress_Addr1 = PurchaseOrderRet.SelectSingleNode("./VendorAddress/Addr1").InnerText
                    End If
                    If Not PurchaseOrderRet.SelectSingleNode("./VendorAddress/Addr2") Is Nothing Then
                        .VendorAddress_Addr2 = PurchaseOrderRet.SelectSingleNode("./VendorAddress/Addr2").InnerText
                    End If
                    If Not PurchaseOrderRet.SelectSingleNode("./VendorAddress/Addr3") Is Nothing Then
                        .VendorAddress_Addr3 = PurchaseOrderRet.SelectSingleNode("./VendorAddress/Addr3").InnerText
                    End If
                    If Not PurchaseOrderRet.SelectSingleNode("./VendorAddress/Addr4") Is Nothing Then
                        .VendorAddress_Addr4 = PurchaseOrderRet.SelectSingleNode("./VendorAddress/Addr4").InnerText
                    End If
                    If Not PurchaseOrderRet.SelectSingleNode("./VendorAddress/Addr5") Is Nothing Then
                        .VendorAddress_Addr5 = PurchaseOrderRet.SelectSingleNode("./VendorAddress/Addr5").InnerText
                    End If
                    If Not PurchaseOrderRet.SelectSingleNode("./VendorAddress/City") Is Nothing Then
                        .VendorAddress_City = PurchaseOrderRet.SelectSingleNode("./VendorAddress/City").InnerText
                    End If
                    If Not PurchaseOrderRet.SelectSingleNode("./VendorAddress/State") Is Nothing Then
                        .VendorAddress_State = PurchaseOrderRet.SelectSingleNode("./VendorAddress/State").InnerText
                    End If
                    If Not PurchaseOrderRet.SelectSingleNode("./VendorAddress/PostalCode") Is Nothing Then
                        .VendorAddress_PostalCode = PurchaseOrderRet.SelectSingleNode("./VendorAddress/PostalCode").InnerText
                    End If
                    If Not PurchaseOrderRet.SelectSingleNode("./VendorAddress/Country") Is Nothing Then
                        .VendorAddress_Country = PurchaseOrderRet.SelectSingleNode("./VendorAddress/Country").InnerText
                    End If
                    ' This Note is read from inside VendorAddress, so it is the address note. It
                    ' is separate from the order's Memo and VendorMsg, which are read further
                    ' down.
                    If Not PurchaseOrderRet.SelectSingleNode("./VendorAddress/Note") Is Nothing Then
                        .VendorAddress_Note = PurchaseOrderRet.SelectSingleNode("./VendorAddress/Note").InnerText
                    End If
                End If

                ' ShipAddress reads the same ten child names as VendorAddress, into ShipAddress_
                ' properties. The two blocks are written out separately, so a part added to one
                ' address is not read for the other unless it is added there too.
                If Not PurchaseOrderRet.SelectSingleNode("./ShipAddress") Is Nothing Then

                    ' ShipAddress_Addr1 is set even when Addr1 is the only part sent. The
                    ' ShipToEntityRef read earlier is not used to fill any of these address
                    ' fields.
                    If Not PurchaseOrderRet.SelectSingleNode("./ShipAddress/Addr1") Is Nothing Then
                        .ShipAddress_Addr1 = PurchaseOrderRet.SelectSingleNode("./ShipAddress/Addr1").InnerText
                    End If
                    If Not PurchaseOrderRet.SelectSingleNode("./ShipAddress/Addr2") Is Nothing Then
                        .ShipAddress_Addr2 = PurchaseOrderRet.SelectSingleNode("./ShipAddress/Addr2").InnerText
                    End If
                    If Not PurchaseOrderRet.SelectSingleNode("./ShipAddress/Addr3") Is Nothing Then
                        .ShipAddress_Addr3 = PurchaseOrderRet.SelectSingleNode("./ShipAddress/Addr3").InnerText
                    End If
                    If Not PurchaseOrderRet.SelectSingleNode("./ShipAddress/Addr4") Is Nothing Then
                        .ShipAddress_Addr4 = PurchaseOrderRet.SelectSingleNode("./ShipAddress/Addr4").InnerText
                    End If
                    If Not PurchaseOrderRet.SelectSingleNode("./ShipAddress/Addr5") Is Nothing Then
                        .ShipAddress_Addr5 = PurchaseOrderRet.SelectSingleNode("./ShipAddress/Addr5").InnerText
                    End If
                    If Not PurchaseOrderRet.SelectSingleNode("./ShipAddress/City") Is Nothing Then
                        .ShipAddress_City = PurchaseOrderRet.SelectSingleNode("./ShipAddress/City").InnerText
                    End If
                    If Not PurchaseOrderRet.SelectSingleNode("./ShipAddress/State") Is Nothing Then
                        .ShipAddress_State = PurchaseOrderRet.SelectSingleNode("./ShipAddress/State").InnerText
                    End If
                    If Not PurchaseOrderRet.SelectSingleNode("./ShipAddress/PostalCode") Is Nothing Then
                        .ShipAddress_PostalCode = PurchaseOrderRet.SelectSingleNode("./ShipAddress/PostalCode").InnerText
                    End If
                    If Not PurchaseOrderRet.SelectSingleNode("./ShipAddress/Country") Is Nothing Then
                        .ShipAddress_Country = PurchaseOrderRet.SelectSingleNode("./ShipAddress/Country").InnerText
                    End If
                    If Not PurchaseOrderRet.SelectSingleNode("./ShipAddress/Note") Is Nothing Then
                        .ShipAddress_Note = PurchaseOrderRet.SelectSingleNode("./ShipAddress/Note").InnerText
                    End If
                End If

                ' TermsRef is stored only as its ListID and FullName. DueDate below is taken from
                ' its own element and is not calculated from the terms.
                If Not PurchaseOrderRet.SelectSingleNode("./TermsRef") Is Nothing Then
                    If Not PurchaseOrderRet.SelectSingleNode("./TermsRef/ListID") Is Nothing Then
                        .TermsRef_ListID = PurchaseOrderRet.SelectSingleNode("./TermsRef/ListID").InnerText
                    End If
                    If Not PurchaseOrderRet.SelectSingleNode("./TermsRef/FullName") Is Nothing Then
                        .TermsRef_FullName = PurchaseOrderRet.SelectSingleNode("./TermsRef/FullName").InnerText
                    End If
                End If


                ' DueDate and ExpectedDate are copied as text, and nothing here compares them with
                ' TxnDate. An ExpectedDate earlier than the order date is stored as given.
                If Not PurchaseOrderRet.SelectSingleNode("./DueDate") Is Nothing Then
                    .DueDate = PurchaseOrderRet.SelectSingleNode("./DueDate").InnerText
                End If
                If Not PurchaseOrderRet.SelectSingleNode("./ExpectedDate") Is Nothing Then
                    .ExpectedDate = PurchaseOrderRet.SelectSingleNode("./ExpectedDate").InnerText
                End If


                ' ShipMethodRef and FOB are independent. The method reference goes into its two
                ' fields, while FOB, read next, is a single text value with no child elements.
                If Not PurchaseOrderRet.SelectSingleNode("./ShipMethodRef") Is Nothing Then
                    If Not PurchaseOrderRet.SelectSingleNode("./ShipMethodRef/ListID") Is Nothing Then
                        .ShipMethodRef_ListID = PurchaseOrderRet.SelectSingleNode("./ShipMethodRef/ListID").InnerText
                    End If
                    If Not PurchaseOrderRet.SelectSingleNode("./ShipMethodRef/FullName") Is Nothing Then
                        .ShipMethodRef_FullName = PurchaseOrderRet.SelectSingleNode("./ShipMethodRef/FullName").InnerText
                    End If
                End If

                If Not PurchaseOrderRet.SelectSingleNode("./FOB") Is Nothing Then
                    .FOB = PurchaseOrderRet.SelectSingleNode("./FOB").InnerText
                End If
                If Not PurchaseOrderRet.SelectSingleNode("./TotalAmount") Is Nothing Then
                    ' Amounts, dates, flags and quantities are all copied as the text sent;
                    ' nothing here parses, rounds or checks them. If a target property is not a
                    ' String, Visual Basic's implicit conversion applies at the assignment. A
                    ' value it cannot convert throws into the Catch and drops the order.
                    .TotalAmount = PurchaseOrderRet.SelectSingleNode("./TotalAmount").InnerText
                End If

                ' CurrencyRef is read separately from ExchangeRate. Depending on which elements
                ' were sent, an order can end up with a currency reference and no rate, or a rate
                ' and no currency reference.
                If Not PurchaseOrderRet.SelectSingleNode("./CurrencyRef") Is Nothing Then
                    If Not PurchaseOrderRet.SelectSingleNode("./CurrencyRef/ListID") Is Nothing Then
                        .CurrencyRef_ListID = PurchaseOrderRet.SelectSingleNode("./CurrencyRef/ListID").InnerText
                    End If
                    If Not PurchaseOrderRet.SelectSingleNode("./CurrencyRef/FullName") Is Nothing Then
                        .CurrencyRef_FullName = PurchaseOrderRet.SelectSingleNode("./CurrencyRef/FullName").InnerText
                    End If
                End If

                If Not PurchaseOrderRet.SelectSingleNode("./ExchangeRate") Is Nothing Then
                    ' ExchangeRate and TotalAmountInHomeCurrency are stored as sent. The
                    ' home-currency total is not recomputed from TotalAmount and the rate.
                    .ExchangeRate = PurchaseOrderRet.SelectSingleNode("./ExchangeRate").InnerText
                End If
                If Not PurchaseOrderRet.SelectSingleNode("./TotalAmountInHomeCurrency") Is Nothing Then
                    .TotalAmountInHomeCurrency = PurchaseOrderRet.SelectSingleNode("./TotalAmountInHomeCurrency").InnerText
                End If
                If Not PurchaseOrderRet.SelectSingleNode("./Memo") Is Nothing Then
                    ' An empty Memo element sets Memo to an empty string, while a missing one
                    ' leaves it untouched. The two cases are not told apart later in this method.
                    .Memo = PurchaseOrderRet.SelectSingleNode("./Memo").InnerText
                End If
                ' VendorMsg is a separate element from Memo. Each is stored in its own property,
                ' and neither falls back to the other when missing.
                If Not PurchaseOrderRet.SelectSingleNode("./VendorMsg") Is Nothing Then
                    .VendorMsg = PurchaseOrderRet.SelectSingleNode("./VendorMsg").InnerText
                End If
                ' If IsToBePrinted is a Boolean property, Visual Basic converts the text. "true"
                ' and "false" convert in any letter case, while text such as "yes" throws into the
                ' Catch and the order is dropped. The same holds for the other Is flags in this
                ' method.
                If Not PurchaseOrderRet.SelectSingleNode("./IsToBePrinted") Is Nothing Then
                    .IsToBePrinted = PurchaseOrderRet.SelectSingleNode("./IsToBePrinted").InnerText
                End If
                If Not PurchaseOrderRet.SelectSingleNode("./IsToBeEmailed") Is Nothing Then
                    .IsToBeEmailed = PurchaseOrderRet.SelectSingleNode("./IsToBeEmailed").InnerText
                End If
                If Not PurchaseOrderRet.SelectSingleNode("./IsTaxIncluded") Is Nothing Then
                    ' IsTaxIncluded is stored only as a flag. No amount on the order or on its
                    ' lines is adjusted for tax here.
                    .IsTaxIncluded = PurchaseOrderRet.SelectSingleNode("./IsTaxIncluded").InnerText
                End If

                ' The header SalesTaxCodeRef is stored on the order. Each line reads its own
                ' SalesTaxCodeRef below, and neither value is used to fill the other.
                If Not PurchaseOrderRet.SelectSingleNode("./SalesTaxCodeRef") Is Nothing Then
                    If Not PurchaseOrderRet.SelectSingleNode("./SalesTaxCodeRef/ListID") Is Nothing Then
                        .SalesTaxCodeRef_ListID = PurchaseOrderRet.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                    End If
                    If Not PurchaseOrderRet.SelectSingleNode("./SalesTaxCodeRef/FullName") Is Nothing Then
                        .SalesTaxCodeRef_FullName = PurchaseOrderRet.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                    End If
                End If


                ' Other1 and Other2 are free-text fields, copied here with no length or content
                ' check.
                If Not PurchaseOrderRet.SelectSingleNode("./Other1") Is Nothing Then
                    .Other1 = PurchaseOrderRet.SelectSingleNode("./Other1").InnerText
                End If
                If Not PurchaseOrderRet.SelectSingleNode("./Other2") Is Nothing Then
                    .Other2 = PurchaseOrderRet.SelectSingleNode("./Other2").InnerText
                End If
                ' IsManuallyClosed and IsFullyReceived are stored as two separate flags, exactly
                ' as sent. Nothing here derives one from the other or from the lines'
                ' ReceivedQuantity values.
                If Not PurchaseOrderRet.SelectSingleNode("./IsManuallyClosed") Is Nothing Then
                    .IsManuallyClosed = PurchaseOrderRet.SelectSingleNode("./IsManuallyClosed").InnerText
                End If
                If Not PurchaseOrderRet.SelectSingleNode("./IsFullyReceived") Is Nothing Then
                    .IsFullyReceived = PurchaseOrderRet.SelectSingleNode("./IsFullyReceived").InnerText
                End If
                ' ExternalGUID is copied as text with no format check, so braces and letter case
                ' arrive in the property unchanged.
                If Not PurchaseOrderRet.SelectSingleNode("./ExternalGUID") Is Nothing Then
                    .ExternalGUID = PurchaseOrderRet.SelectSingleNode("./ExternalGUID").InnerText
                End If
                '
                ' DataExtRet may repeat
                '
                Dim dataExtRetList As XmlNodeList = PurchaseOrderRet.SelectNodes("./DataExtRet")
                ' An order with no DataExtRet yields an empty list. The loop then runs from 0 to
                ' -1 and does nothing, leaving all custom fields at their defaults.
                If Not dataExtRetList Is Nothing Then

                    ' The counter starts at 0 because DataExtRet positions are zero-based, which
                    ' matches the Case labels below.
                    Dim dataExtRetIDX As Integer = 0
                    ' With three DataExtRet elements Count is 3. The loop then runs for indexes 0,
                    ' 1 and 2 and fills CustomField1 to CustomField3.
                    For dataExtRetIDX = 0 To dataExtRetList.Count - 1
                        ' Item returns nodes in document order, which keeps the positional mapping
                        ' stable. Reordering the DataExtRet elements in the input reorders the
                        ' custom fields to match.
                        Dim dataExtRet As XmlNode = dataExtRetList.Item(dataExtRetIDX)
                        ' Custom fields are mapped by position, not by name. The first DataExtRet
                        ' goes to CustomField1, the second to CustomField2, and so on up to the
                        ' fifteenth in CustomField15. A sixteenth or later entry matches no Case
                        ' and is silently ignored. Each is stored as the name, a colon, then the
                        ' value, so name Color with value Red becomes "Color:Red". DataExtName and
                        ' DataExtValue must both exist, because InnerText is read with no null
                        ' check. If either is missing, the read throws and the order is lost.
                        Select Case dataExtRetIDX
                            ' Only the first colon separates name from value in the stored text.
                            ' Name Ratio with value 3:1 gives "Ratio:3:1", and splitting at the
                            ' first colon still returns Ratio and 3:1. A name that itself contains
                            ' a colon, however, cannot be told apart from its value.
                            Case 0
                                ' Both lookups run against dataExtRet, the current entry, so the
                                ' name and the value come from the same DataExtRet element.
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
                                ' Case 7 is the eighth entry and goes to CustomField8. In every
                                ' Case the property number is the index plus one.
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
                                ' Index 14 is the last one handled. Entries from the sixteenth on
                                ' still pass through the loop, but the name and value reads sit
                                ' inside the Case branches. A sixteenth entry missing DataExtName
                                ' therefore raises no error, unlike a missing name in the first
                                ' fifteen.
                                .CustomField15 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                        End Select
                    Next dataExtRetIDX
                End If
                'APar
                Dim aParList As XmlNodeList = PurchaseOrderRet.SelectNodes("./LinkedTxn")
                ' With no LinkedTxn elements the loop does not run, and linkedTxnList gets no
                ' entries.
                If Not aParList Is Nothing Then
                    Dim aPar As New LinkedTxn
                    ' aParIDX counts LinkedTxn elements in document order and feeds only SeqNum.
                    For aParIDX As Integer = 0 To aParList.Count - 1
                        ' A fresh LinkedTxn is needed on every pass because the list keeps the
                        ' reference. Reusing one instance would leave every entry pointing at the
                        ' same object, holding the last node's values. The instance created just
                        ' above is replaced before it is ever used.
                        aPar = New LinkedTxn
                        ' The reads in the following With use this LinkedTxn node as their
                        ' context. Each ./TxnID below is therefore the linked transaction's own
                        ' TxnID, not the order's.
                        Dim aParRet As XmlNode = aParList.Item(aParIDX)
                        With aPar
                            ' aPar.TxnID holds the other transaction's ID, taken from the
                            ' LinkedTxn element. PARENT_IDKEY, set after End With, holds this
                            ' order's TxnID. An order with TxnID A that links to a transaction
                            ' with TxnID B gives TxnID B and PARENT_IDKEY A.
                            If Not aParRet.SelectSingleNode("./TxnID") Is Nothing Then
                                .TxnID = aParRet.SelectSingleNode("./TxnID").InnerText
                            End If
                            If Not aParRet.SelectSingleNode("./TxnType") Is Nothing Then
                                .TxnType = aParRet.SelectSingleNode("./TxnType").InnerText
                            End If
                            ' The linked transaction's TxnDate is kept on the LinkedTxn object and
                            ' is separate from the order's TxnDate.
                            If Not aParRet.SelectSingleNode("./TxnDate") Is Nothing Then
                                .TxnDate = aParRet.SelectSingleNode("./TxnDate").InnerText
                            End If
                            ' RefNumber here belongs to the linked transaction, not to the order's
                            ' RefNumber read in the header.
                            If Not aParRet.SelectSingleNode("./RefNumber") Is Nothing Then
                                .RefNumber = aParRet.SelectSingleNode("./RefNumber").InnerText
                            End If
                            ' TxnType and LinkType are stored as sent. No Case or filter limits
                            ' which types are kept, so every LinkedTxn element becomes an entry.
                            If Not aParRet.SelectSingleNode("./LinkType") Is Nothing Then
                                .LinkType = aParRet.SelectSingleNode("./LinkType").InnerText
                            End If
                            ' Amount is the linked amount as sent and is not checked against the
                            ' order's TotalAmount.
                            If Not aParRet.SelectSingleNode("./Amount") Is Nothing Then
                                .Amount = aParRet.SelectSingleNode("./Amount").InnerText
                            End If
                        End With
                        ' Links each LinkedTxn to its order through the order's TxnID. That TxnID
                        ' must already have been read from the header above, so moving header
                        ' parsing below this block would leave the key unset. If the order has no
                        ' TxnID element, the key is whatever TxnID defaulted to.
                        aPar.PARENT_IDKEY = _purchaseOrder.TxnID
                        ' SeqNum is one-based and follows document order, so the third LinkedTxn
                        ' element gets 3. It is unique only within this order.
                        aPar.SeqNum = aParIDX + 1
                        ' The entry is added only after its keys and SeqNum are set, so each
                        ' object is complete when it joins linkedTxnList. Entries stay in document
                        ' order, matching SeqNum 1, 2, 3 and so on.
                        _purchaseOrder.linkedTxnList.Add(aPar)
                    Next
                End If

                'PurchaseOrderLineRet
                Dim PurchaseOrderLineRetList As XmlNodeList = PurchaseOrderRet.SelectNodes("./PurchaseOrderLineRet")
                ' The ./PurchaseOrderLineRet path reaches only direct lines of the order. Lines
                ' nested inside PurchaseOrderLineGroupRet are not matched here; they are read in
                ' the group block below.
                If Not PurchaseOrderLineRetList Is Nothing Then

                    Dim PurchaseOrderLineRet As New PurchaseOrderLineRet

                    ' Index 0 is the first direct line. The SeqNum set after End With is this
                    ' index plus one.
                    For PurchaseOrderLineRetIDX As Integer = 0 To PurchaseOrderLineRetList.Count - 1
                        ' A new instance is created for each line for the same reason as the
                        ' linked transactions. The list holds references, so reusing one object
                        ' would make every entry the last line.
                        PurchaseOrderLineRet = New PurchaseOrderLineRet
                        ' Every read inside the following With uses this line node as its context,
                        ' so ./Quantity and the other fields come from this line only.
                        Dim PurchaseOrderLineRetRet As XmlNode = PurchaseOrderLineRetList.Item(PurchaseOrderLineRetIDX)
                        ' Inside this With the leading dot refers to the line, so the order itself
                        ' is reached by name through _purchaseOrder.
                        With PurchaseOrderLineRet
                            ' TxnLineID identifies the direct line itself. Unlike a group's
                            ' TxnLineID, it is not copied into any other object's key in this
                            ' method.
                            If Not PurchaseOrderLineRetRet.SelectSingleNode("./TxnLineID") Is Nothing Then
                                .TxnLineID = PurchaseOrderLineRetRet.SelectSingleNode("./TxnLineID").InnerText
                            End If
                            If Not PurchaseOrderLineRetRet.SelectSingleNode("./ItemRef") Is Nothing Then
                                If Not PurchaseOrderLineRetRet.SelectSingleNode("./ItemRef/ListID") Is Nothing Then
                                    .ItemRef_ListID = PurchaseOrderLineRetRet.SelectSingleNode("./ItemRef/ListID").InnerText
                                End If
                                If Not PurchaseOrderLineRetRet.SelectSingleNode("./ItemRef/FullName") Is Nothing Then
                                    .ItemRef_FullName = PurchaseOrderLineRetRet.SelectSingleNode("./ItemRef/FullName").InnerText
                                End If
                            End If
                            ' ManufacturerPartNumber is text, so dashes and leading zeros stay
                            ' intact when the property is a String.
                            If Not PurchaseOrderLineRetRet.SelectSingleNode("./ManufacturerPartNumber") Is Nothing Then
                                .ManufacturerPartNumber = PurchaseOrderLineRetRet.SelectSingleNode("./ManufacturerPartNumber").InnerText
                            End If
                            ' Desc is the line's own description. A group's Desc is a separate
                            ' property on the group object.
                            If Not PurchaseOrderLineRetRet.SelectSingleNode("./Desc") Is Nothing Then
                                .Desc = PurchaseOrderLineRetRet.SelectSingleNode("./Desc").InnerText
                            End If
                            ' Quantity, Rate and Amount are each taken from their own element, and
                            ' Amount is not recomputed. Quantity 3, Rate 2.50 and Amount 8.00 in
                            ' the input are stored as 3, 2.50 and 8.00, with no check that 3 times
                            ' 2.50 is 7.50.
                            If Not PurchaseOrderLineRetRet.SelectSingleNode("./Quantity") Is Nothing Then
                                .Quantity = PurchaseOrderLineRetRet.SelectSingleNode("./Quantity").InnerText
                            End If
                            ' UnitOfMeasure is a plain text value, read separately from
                            ' OverrideUOMSetRef below. Neither one is used to convert Quantity.
                            If Not PurchaseOrderLineRetRet.SelectSingleNode("./UnitOfMeasure") Is Nothing Then
                                .UnitOfMeasure = PurchaseOrderLineRetRet.SelectSingleNode("./UnitOfMeasure").InnerText
                            End If

                            ' OverrideUOMSetRef is read like the other references, into its
                            ' _ListID and _FullName pair.
                            If Not PurchaseOrderLineRetRet.SelectSingleNode("./OverrideUOMSetRef") Is Nothing Then
                                If Not PurchaseOrderLineRetRet.SelectSingleNode("./OverrideUOMSetRef/ListID") Is Nothing Then
                                    .OverrideUOMSetRef_ListID = PurchaseOrderLineRetRet.SelectSingleNode("./OverrideUOMSetRef/ListID").InnerText
                                End If
                                If Not PurchaseOrderLineRetRet.SelectSingleNode("./OverrideUOMSetRef/FullName") Is Nothing Then
                                    .OverrideUOMSetRef_FullName = PurchaseOrderLineRetRet.SelectSingleNode("./OverrideUOMSetRef/FullName").InnerText
                                End If
                            End If


                            If Not PurchaseOrderLineRetRet.SelectSingleNode("./Rate") Is Nothing Then
                                .Rate = PurchaseOrderLineRetRet.SelectSingleNode("./Rate").InnerText
                            End If

                            ' This is the line's ClassRef. A line with no ClassRef does not
                            ' inherit the order's ClassRef.
                            If Not PurchaseOrderLineRetRet.SelectSingleNode("./ClassRef") Is Nothing Then
                                If Not PurchaseOrderLineRetRet.SelectSingleNode("./ClassRef/ListID") Is Nothing Then
                                    .ClassRef_ListID = PurchaseOrderLineRetRet.SelectSingleNode("./ClassRef/ListID").InnerText
                                End If
                                If Not PurchaseOrderLineRetRet.SelectSingleNode("./ClassRef/FullName") Is Nothing Then
                                    .ClassRef_FullName = PurchaseOrderLineRetRet.SelectSingleNode("./ClassRef/FullName").InnerText
                                End If
                            End If
                            If Not PurchaseOrderLineRetRet.SelectSingleNode("./Amount") Is Nothing Then
                                .Amount = PurchaseOrderLineRetRet.SelectSingleNode("./Amount").InnerText
                            End If
                            ' CustomerRef is read only at line level. The header has no customer
                            ' read in this method.
                            If Not PurchaseOrderLineRetRet.SelectSingleNode("./CustomerRef") Is Nothing Then
                                If Not PurchaseOrderLineRetRet.SelectSingleNode("./CustomerRef/ListID") Is Nothing Then
                                    .CustomerRef_ListID = PurchaseOrderLineRetRet.SelectSingleNode("./CustomerRef/ListID").InnerText
                                End If
                                If Not PurchaseOrderLineRetRet.SelectSingleNode("./CustomerRef/FullName") Is Nothing Then
                                    .CustomerRef_FullName = PurchaseOrderLineRetRet.SelectSingleNode("./CustomerRef/FullName").InnerText
                                End If
                            End If
                            ' ServiceDate is stored as sent. Groups have their own ServiceDate,
                            ' read separately, and neither is copied to the other.
                            If Not PurchaseOrderLineRetRet.SelectSingleNode("./ServiceDate") Is Nothing Then
                                .ServiceDate = PurchaseOrderLineRetRet.SelectSingleNode("./ServiceDate").InnerText
                            End If
                            If Not PurchaseOrderLineRetRet.SelectSingleNode("./SalesTaxCodeRef") Is Nothing Then
                                If Not PurchaseOrderLineRetRet.SelectSingleNode("./SalesTaxCodeRef/ListID") Is Nothing Then
                                    .SalesTaxCodeRef_ListID = PurchaseOrderLineRetRet.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                                End If
                                If Not PurchaseOrderLineRetRet.SelectSingleNode("./SalesTaxCodeRef/FullName") Is Nothing Then
                                    .SalesTaxCodeRef_FullName = PurchaseOrderLineRetRet.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                                End If
                            End If
                            ' ReceivedQuantity and UnbilledQuantity are stored as sent and are not
                            ' derived from Quantity. Quantity 10 with ReceivedQuantity 4 is stored
                            ' as given, and no remaining amount of 6 is computed here.
                            If Not PurchaseOrderLineRetRet.SelectSingleNode("./ReceivedQuantity") Is Nothing Then
                                .ReceivedQuantity = PurchaseOrderLineRetRet.SelectSingleNode("./ReceivedQuantity").InnerText
                            End If
                            ' IsBilled follows the same conversion rule as the header flags
                            ' whenever its property is not a String.
                            If Not PurchaseOrderLineRetRet.SelectSingleNode("./IsBilled") Is Nothing Then
                                .IsBilled = PurchaseOrderLineRetRet.SelectSingleNode("./IsBilled").InnerText
                            End If
                            ' A line's Other1 and Other2 are separate from the header's Other1 and
                            ' Other2. A value on the order is not copied to its lines.
                            If Not PurchaseOrderLineRetRet.SelectSingleNode("./Other1") Is Nothing Then
                                .Other1 = PurchaseOrderLineRetRet.SelectSingleNode("./Other1").InnerText
                            End If
                            If Not PurchaseOrderLineRetRet.SelectSingleNode("./Other2") Is Nothing Then
                                .Other2 = PurchaseOrderLineRetRet.SelectSingleNode("./Other2").InnerText
                            End If
                            ' A line's IsManuallyClosed is independent of the order's
                            ' IsManuallyClosed. A closed order with open lines is stored exactly
                            ' as sent.
                            If Not PurchaseOrderLineRetRet.SelectSingleNode("./IsManuallyClosed") Is Nothing Then
                                .IsManuallyClosed = PurchaseOrderLineRetRet.SelectSingleNode("./IsManuallyClosed").InnerText
                            End If
                            If Not PurchaseOrderLineRetRet.SelectSingleNode("./UnbilledQuantity") Is Nothing Then
                                .UnbilledQuantity = PurchaseOrderLineRetRet.SelectSingleNode("./UnbilledQuantity").InnerText
                            End If
                            If Not PurchaseOrderLineRetRet.SelectSingleNode("./InventorySiteLocationRef") Is Nothing Then
                                If Not PurchaseOrderLineRetRet.SelectSingleNode("./InventorySiteLocationRef/ListID") Is Nothing Then
                                    ' Lines read only InventorySiteLocationRef; no line-level site
                                    ' reference is read in this method.
                                    .InvSiteLocRef_ListID = PurchaseOrderLineRetRet.SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText
                                End If
                                If Not PurchaseOrderLineRetRet.SelectSingleNode("./InventorySiteLocationRef/FullName") Is Nothing Then
                                    .InvSiteLocRef_FullName = PurchaseOrderLineRetRet.SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText
                                End If
                            End If

                            ' The path is relative to the line, so only this line's DataExtRet
                            ' elements are found. The order's own DataExtRet elements, read
                            ' earlier, are not mixed in.
                            Dim lineDataExtRetList As XmlNodeList = PurchaseOrderLineRetRet.SelectNodes("./DataExtRet")
                            If Not lineDataExtRetList Is Nothing Then

                                ' This counter is declared inside the If block. It is a separate
                                ' variable from the header's dataExtRetIDX even though the name is
                                ' the same.
                                Dim dataExtRetIDX As Integer = 0
                                ' This uses the same positional mapping as the header. A line
                                ' holds at most fifteen custom fields and later ones are ignored.
                                ' Each entry needs both DataExtName and DataExtValue, or the whole
                                ' order is dropped.
                                For dataExtRetIDX = 0 To lineDataExtRetList.Count - 1
                                    Dim dataExtRet As XmlNode = lineDataExtRetList.Item(dataExtRetIDX)
                                    Select Case dataExtRetIDX
                                        Case 0
                                            ' Index 0 maps to the line's CustomField1. The dot
                                            ' refers to the line because this code sits inside
                                            ' With PurchaseOrderLineRet, so the order's
                                            ' CustomField1 set earlier is not touched.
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
                                Next dataExtRetIDX
                            End If
                        End With
                        ' Direct lines are keyed to the order's TxnID and numbered from 1 in
                        ' document order, so the fourth PurchaseOrderLineRet gets SeqNum 4. Line
                        ' groups and the lines inside them are numbered separately.
                        PurchaseOrderLineRet.PARENT_IDKEY = _purchaseOrder.TxnID
                        PurchaseOrderLineRet.SeqNum = PurchaseOrderLineRetIDX + 1
                        ' The line goes into the order's direct-line list. Grouped lines are added
                        ' to their group's list instead, further down.
                        _purchaseOrder.purchaseOrderLineRetList.Add(PurchaseOrderLineRet)
                    Next
                End If
                'PurchaseOrderLineGroupRet
                Dim PurchaseOrderLineGroupRetList As XmlNodeList = PurchaseOrderRet.SelectNodes("./PurchaseOrderLineGroupRet")
                ' Groups are handled after all direct lines, and the two lists are separate. Each
                ' list keeps its own document order, but the relative order of lines and groups in
                ' the input is not recorded.
                If Not PurchaseOrderLineGroupRetList Is Nothing Then

                    Dim PurchaseOrderLineGroupRet As New PurchaseOrderLineGroupRet

                    ' Index 0 is the first group, and its SeqNum becomes 1 after End With.
                    For PurchaseOrderLineGroupRetIDX As Integer = 0 To PurchaseOrderLineGroupRetList.Count - 1
                        ' A fresh group object is created on each pass, since both the group's
                        ' reference and its line list are kept in the order's list.
                        PurchaseOrderLineGroupRet = New PurchaseOrderLineGroupRet
                        ' All group-level reads below use this group node as their context. The
                        ' nested line loop also uses it, so it finds only the lines that belong to
                        ' this group.
                        Dim PurchaseOrderLineGroupRetRet As XmlNode = PurchaseOrderLineGroupRetList.Item(PurchaseOrderLineGroupRetIDX)
                        With PurchaseOrderLineGroupRet
                            If Not PurchaseOrderLineGroupRetRet.SelectSingleNode("./TxnLineID") Is Nothing Then
                                ' This TxnLineID becomes the GroupPARENT_IDKEY of every line
                                ' inside the group. It has to be read before the nested lines
                                ' below are built.
                                .TxnLineID = PurchaseOrderLineGroupRetRet.SelectSingleNode("./TxnLineID").InnerText
                            End If
                            ' ItemGroupRef is the group's item reference. The lines inside the
                            ' group carry their own ItemRef, read in the nested loop.
                            If Not PurchaseOrderLineGroupRetRet.SelectSingleNode("./ItemGroupRef") Is Nothing Then
                                If Not PurchaseOrderLineGroupRetRet.SelectSingleNode("./ItemGroupRef/ListID") Is Nothing Then
                                    .ItemGroupRef_ListID = PurchaseOrderLineGroupRetRet.SelectSingleNode("./ItemGroupRef/ListID").InnerText
                                End If
                                If Not PurchaseOrderLineGroupRetRet.SelectSingleNode("./ItemGroupRef/FullName") Is Nothing Then
                                    .ItemGroupRef_FullName = PurchaseOrderLineGroupRetRet.SelectSingleNode("./ItemGroupRef/FullName").InnerText
                                End If
                            End If
                            ' The group's Desc is separate from the Desc of each grouped line.
                            If Not PurchaseOrderLineGroupRetRet.SelectSingleNode("./Desc") Is Nothing Then
                                .Desc = PurchaseOrderLineGroupRetRet.SelectSingleNode("./Desc").InnerText
                            End If
                            ' The group's Quantity and TotalAmount are stored as sent. TotalAmount
                            ' is not summed from the grouped lines, so a group with lines of 5.00
                            ' and 3.00 and a TotalAmount of 9.00 keeps 9.00.
                            If Not PurchaseOrderLineGroupRetRet.SelectSingleNode("./Quantity") Is Nothing Then
                                .Quantity = PurchaseOrderLineGroupRetRet.SelectSingleNode("./Quantity").InnerText
                            End If
                            ' IsPrintItemsInGroup is a flag like the header's Is fields. It
                            ' follows the same conversion rule if its property is not a String.
                            If Not PurchaseOrderLineGroupRetRet.SelectSingleNode("./IsPrintItemsInGroup") Is Nothing Then
                                .IsPrintItemsInGroup = PurchaseOrderLineGroupRetRet.SelectSingleNode("./IsPrintItemsInGroup").InnerText
                            End If
                            If Not PurchaseOrderLineGroupRetRet.SelectSingleNode("./TotalAmount") Is Nothing Then
                                .TotalAmount = PurchaseOrderLineGroupRetRet.SelectSingleNode("./TotalAmount").InnerText
                            End If
                            ' The group's ServiceDate is not pushed down to its lines. Each
                            ' grouped line keeps its own ServiceDate or its default.
                            If Not PurchaseOrderLineGroupRetRet.SelectSingleNode("./ServiceDate") Is Nothing Then
                                .ServiceDate = PurchaseOrderLineGroupRetRet.SelectSingleNode("./ServiceDate").InnerText
                            End If

                            'PurchaseOrderLineRet
                            Dim groupLineRetList As XmlNodeList = PurchaseOrderLineGroupRetRet.SelectNodes("./PurchaseOrderLineRet")
                            ' The path is relative to the group node, so only lines nested
                            ' directly under this group are matched. Lines of other groups and the
                            ' order's direct lines are not matched here.
                            If Not groupLineRetList Is Nothing Then

                                Dim PurchaseOrderLineRet As New PurchaseOrderLineRet

                                ' SeqNum for grouped lines restarts at 1 in each group. For
                                ' example, the first line of the second group gets 1 again.
                                For PurchaseOrderLineRetIDX As Integer = 0 To groupLineRetList.Count - 1
                                    ' A fresh line is created per pass so each entry in the
                                    ' group's list is a separate object.
                                    PurchaseOrderLineRet = New PurchaseOrderLineRet
                                    ' Item returns the grouped lines in document order, so SeqNum
                                    ' follows their order inside the group.
                                    Dim PurchaseOrderLineRetRet As XmlNode = groupLineRetList.Item(PurchaseOrderLineRetIDX)
                                    ' In this nested With the dot means the grouped line. The
                                    ' group and the order are reached by their variable names, as
                                    ' in the key assignments after End With.
                                    With PurchaseOrderLineRet
                                        ' From here on, the grouped-line reads repeat the
                                        ' direct-line block field by field, into the same
                                        ' PurchaseOrderLineRet properties. A field added to one
                                        ' block is not read in the other unless it is added there
                                        ' as well.
                                        If Not PurchaseOrderLineRetRet.SelectSingleNode("./TxnLineID") Is Nothing Then
                                            .TxnLineID = PurchaseOrderLineRetRet.SelectSingleNode("./TxnLineID").InnerText
                                        End If
                                        If Not PurchaseOrderLineRetRet.SelectSingleNode("./ItemRef") Is Nothing Then
                                            If Not PurchaseOrderLineRetRet.SelectSingleNode("./ItemRef/ListID") Is Nothing Then
                                                .ItemRef_ListID = PurchaseOrderLineRetRet.SelectSingleNode("./ItemRef/ListID").InnerText
                                            End If
                                            If Not PurchaseOrderLineRetRet.SelectSingleNode("./ItemRef/FullName") Is Nothing Then
                                                .ItemRef_FullName = PurchaseOrderLineRetRet.SelectSingleNode("./ItemRef/FullName").InnerText
                                            End If
                                        End If
                                        If Not PurchaseOrderLineRetRet.SelectSingleNode("./ManufacturerPartNumber") Is Nothing Then
                                            .ManufacturerPartNumber = PurchaseOrderLineRetRet.SelectSingleNode("./ManufacturerPartNumber").InnerText
                                        End If
                                        If Not PurchaseOrderLineRetRet.SelectSingleNode("./Desc") Is Nothing Then
                                            .Desc = PurchaseOrderLineRetRet.SelectSingleNode("./Desc").InnerText
                                        End If
                                        ' A grouped line's Quantity is stored as sent and is not
                                        ' multiplied by the group's Quantity.
                                        If Not PurchaseOrderLineRetRet.SelectSingleNode("./Quantity") Is Nothing Then
                                            .Quantity = PurchaseOrderLineRetRet.SelectSingleNode("./Quantity").InnerText
                                        End If
                                        If Not PurchaseOrderLineRetRet.SelectSingleNode("./UnitOfMeasure") Is Nothing Then
                                            .UnitOfMeasure = PurchaseOrderLineRetRet.SelectSingleNode("./UnitOfMeasure").InnerText
                                        End If

                                        If Not PurchaseOrderLineRetRet.SelectSingleNode("./OverrideUOMSetRef") Is Nothing Then
                                            If Not PurchaseOrderLineRetRet.SelectSingleNode("./OverrideUOMSetRef/ListID") Is Nothing Then
                                                .OverrideUOMSetRef_ListID = PurchaseOrderLineRetRet.SelectSingleNode("./OverrideUOMSetRef/ListID").InnerText
                                            End If
                                            If Not PurchaseOrderLineRetRet.SelectSingleNode("./OverrideUOMSetRef/FullName") Is Nothing Then
                                                .OverrideUOMSetRef_FullName = PurchaseOrderLineRetRet.SelectSingleNode("./OverrideUOMSetRef/FullName").InnerText
                                            End If
                                        End If


                                        If Not PurchaseOrderLineRetRet.SelectSingleNode("./Rate") Is Nothing Then
                                            .Rate = PurchaseOrderLineRetRet.SelectSingleNode("./Rate").InnerText
                                        End If

                                        If Not PurchaseOrderLineRetRet.SelectSingleNode("./ClassRef") Is Nothing Then
                                            If Not PurchaseOrderLineRetRet.SelectSingleNode("./ClassRef/ListID") Is Nothing Then
                                                .ClassRef_ListID = PurchaseOrderLineRetRet.SelectSingleNode("./ClassRef/ListID").InnerText
                                            End If
                                            If Not PurchaseOrderLineRetRet.SelectSingleNode("./ClassRef/FullName") Is Nothing Then
                                                .ClassRef_FullName = PurchaseOrderLineRetRet.SelectSingleNode("./ClassRef/FullName").InnerText
                                            End If
                                        End If
                                        If Not PurchaseOrderLineRetRet.SelectSingleNode("./Amount") Is Nothing Then
                                            .Amount = PurchaseOrderLineRetRet.SelectSingleNode("./Amount").InnerText
                                        End If
                                        If Not PurchaseOrderLineRetRet.SelectSingleNode("./CustomerRef") Is Nothing Then
                                            If Not PurchaseOrderLineRetRet.SelectSingleNode("./CustomerRef/ListID") Is Nothing Then
                                                .CustomerRef_ListID = PurchaseOrderLineRetRet.SelectSingleNode("./CustomerRef/ListID").InnerText
                                            End If
                                            If Not PurchaseOrderLineRetRet.SelectSingleNode("./CustomerRef/FullName") Is Nothing Then
                                                .CustomerRef_FullName = PurchaseOrderLineRetRet.SelectSingleNode("./CustomerRef/FullName").InnerText
                                            End If
                                        End If
                                        If Not PurchaseOrderLineRetRet.SelectSingleNode("./ServiceDate") Is Nothing Then
                                            .ServiceDate = PurchaseOrderLineRetRet.SelectSingleNode("./ServiceDate").InnerText
                                        End If
                                        If Not PurchaseOrderLineRetRet.SelectSingleNode("./SalesTaxCodeRef") Is Nothing Then
                                            If Not PurchaseOrderLineRetRet.SelectSingleNode("./SalesTaxCodeRef/ListID") Is Nothing Then
                                                .SalesTaxCodeRef_ListID = PurchaseOrderLineRetRet.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                                            End If
                                            If Not PurchaseOrderLineRetRet.SelectSingleNode("./SalesTaxCodeRef/FullName") Is Nothing Then
                                                .SalesTaxCodeRef_FullName = PurchaseOrderLineRetRet.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                                            End If
                                        End If
                                        ' ReceivedQuantity on grouped lines follows the same rule
                                        ' as on direct lines: it is stored as sent and nothing is
                                        ' computed from it.
                                        If Not PurchaseOrderLineRetRet.SelectSingleNode("./ReceivedQuantity") Is Nothing Then
                                            .ReceivedQuantity = PurchaseOrderLineRetRet.SelectSingleNode("./ReceivedQuantity").InnerText
                                        End If
                                        If Not PurchaseOrderLineRetRet.SelectSingleNode("./IsBilled") Is Nothing Then
                                            .IsBilled = PurchaseOrderLineRetRet.SelectSingleNode("./IsBilled").InnerText
                                        End If
                                        If Not PurchaseOrderLineRetRet.SelectSingleNode("./Other1") Is Nothing Then
                                            .Other1 = PurchaseOrderLineRetRet.SelectSingleNode("./Other1").InnerText
                                        End If
                                        If Not PurchaseOrderLineRetRet.SelectSingleNode("./Other2") Is Nothing Then
                                            .Other2 = PurchaseOrderLineRetRet.SelectSingleNode("./Other2").InnerText
                                        End If
                                        If Not PurchaseOrderLineRetRet.SelectSingleNode("./IsManuallyClosed") Is Nothing Then
                                            .IsManuallyClosed = PurchaseOrderLineRetRet.SelectSingleNode("./IsManuallyClosed").InnerText
                                        End If
                                        If Not PurchaseOrderLineRetRet.SelectSingleNode("./UnbilledQuantity") Is Nothing Then
                                            .UnbilledQuantity = PurchaseOrderLineRetRet.SelectSingleNode("./UnbilledQuantity").InnerText
                                        End If
                                        If Not PurchaseOrderLineRetRet.SelectSingleNode("./InventorySiteLocationRef") Is Nothing Then
                                            If Not PurchaseOrderLineRetRet.SelectSingleNode("./InventorySiteLocationRef/ListID") Is Nothing Then
                                                .InvSiteLocRef_ListID = PurchaseOrderLineRetRet.SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText
                                            End If
                                            If Not PurchaseOrderLineRetRet.SelectSingleNode("./InventorySiteLocationRef/FullName") Is Nothing Then
                                                .InvSiteLocRef_FullName = PurchaseOrderLineRetRet.SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText
                                            End If
                                        End If
                                        ' The path is relative to the grouped line, so this list
                                        ' holds only that line's DataExtRet elements. The group's
                                        ' own DataExtRet elements are read after the line loop.
                                        Dim groupLineDataExtRetList As XmlNodeList = PurchaseOrderLineRetRet.SelectNodes("./DataExtRet")
                                        If Not groupLineDataExtRetList Is Nothing Then

                                            ' As in the other DataExtRet loops, this counter is a
                                            ' block-local variable, separate from the others of
                                            ' the same name.
                                            Dim dataExtRetIDX As Integer = 0
                                            ' Each grouped line gets its own custom fields, up to
                                            ' fifteen, mapped by position as elsewhere. A missing
                                            ' name or value drops the whole order.
                                            For dataExtRetIDX = 0 To groupLineDataExtRetList.Count - 1
                                                Dim dataExtRet As XmlNode = groupLineDataExtRetList.Item(dataExtRetIDX)
                                                Select Case dataExtRetIDX
                                                    ' Index 0 sets the grouped line's CustomField1,
                                                    ' because the dot in this With refers to the line.
                                                    Case 0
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
                                                        ' Index 14 is the last handled position. Later
                                                        ' entries are passed over without their name or
                                                        ' value being read.
                                                        .CustomField15 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                                End Select
                                            Next dataExtRetIDX
                                        End If
                                    End With
                                    ' Grouped lines carry two keys: the group's TxnLineID, read at
                                    ' the top of the group's With block, and the order's TxnID.
                                    ' Their SeqNum restarts at 1 in every group and overlaps the
                                    ' numbers of the order's direct lines. A line is therefore
                                    ' identified only by these keys together with SeqNum.
                                    PurchaseOrderLineRet.GroupPARENT_IDKEY = PurchaseOrderLineGroupRet.TxnLineID
                                    PurchaseOrderLineRet.PARENT_IDKEY = _purchaseOrder.TxnID
                                    PurchaseOrderLineRet.SeqNum = PurchaseOrderLineRetIDX + 1
                                    ' Lines inside a group go into the group's own list, not the
                                    ' order's purchaseOrderLineRetList. This keeps direct lines
                                    ' and grouped lines apart.
                                    PurchaseOrderLineGroupRet.purchaseOrderLineRetList.Add(PurchaseOrderLineRet)

                                Next PurchaseOrderLineRetIDX
                            End If
                            ' The ./ prefix selects only DataExtRet elements that are direct
                            ' children of the group. Those inside the group's lines were already
                            ' read into each line above and are not picked up again here.
                            Dim dataExtRetListG As XmlNodeList = PurchaseOrderLineGroupRetRet.SelectNodes("./DataExtRet")
                            ' A group with no DataExtRet elements gives an empty list, and the
                            ' loop below does nothing.
                            If Not dataExtRetListG Is Nothing Then

                                Dim dataExtRetIDX As Integer = 0
                                For dataExtRetIDX = 0 To dataExtRetListG.Count - 1
                                    Dim dataExtRet As XmlNode = dataExtRetListG.Item(dataExtRetIDX)
                                    ' This Select Case uses the same index-to-field table as the
                                    ' header, direct lines and grouped lines. The four blocks stay
                                    ' in step only if they are edited together.
                                    Select Case dataExtRetIDX
                                        Case 0
                                            ' After the inner With ends, the group is named
                                            ' explicitly. This assignment targets the group's own
                                            ' custom fields, not those of its last line.
                                            PurchaseOrderLineGroupRet.CustomField1 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 1
                                            ' The group's second DataExtRet goes to CustomField2
                                            ' on the group object. For example, name Size with
                                            ' value Large gives "Size:Large".
                                            PurchaseOrderLineGroupRet.CustomField2 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 2
                                            PurchaseOrderLineGroupRet.CustomField3 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 3
                                            PurchaseOrderLineGroupRet.CustomField4 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 4
                                            PurchaseOrderLineGroupRet.CustomField5 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 5
                                            PurchaseOrderLineGroupRet.CustomField6 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 6
                                            PurchaseOrderLineGroupRet.CustomField7 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 7
                                            PurchaseOrderLineGroupRet.CustomField8 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 8
                                            PurchaseOrderLineGroupRet.CustomField9 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 9
                                            PurchaseOrderLineGroupRet.CustomField10 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 10
                                            PurchaseOrderLineGroupRet.CustomField11 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 11
                                            PurchaseOrderLineGroupRet.CustomField12 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 12
                                            PurchaseOrderLineGroupRet.CustomField13 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 13
                                            PurchaseOrderLineGroupRet.CustomField14 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 14
                                            ' Index 14, the group's fifteenth entry, is the last
                                            ' one stored.
                                            PurchaseOrderLineGroupRet.CustomField15 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                    End Select
                                Next dataExtRetIDX
                            End If
                        End With

                        ' Groups are numbered from 1 in document order, separately from the direct
                        ' lines. A group and a direct line can therefore share a SeqNum.
                        PurchaseOrderLineGroupRet.PARENT_IDKEY = _purchaseOrder.TxnID
                        ' A group's SeqNum is its index plus one, so the third group in the order
                        ' gets 3.
                        PurchaseOrderLineGroupRet.SeqNum = PurchaseOrderLineGroupRetIDX + 1
                        ' The group is added only after its lines and custom fields are filled, so
                        ' the order's list receives the finished object.
                        _purchaseOrder.purchaseOrderLineGroupRetList.Add(PurchaseOrderLineGroupRet)

                    Next PurchaseOrderLineGroupRetIDX
                End If

            End With
            ' This Add is the only point where the order becomes visible to the caller. Anything
            ' that throws above it drops the whole order, not just the part that failed. That
            ' includes a DataExtRet missing its name or value.
            _purchaseOrderList.Add(_purchaseOrder)

        Catch ex As Exception
            ' Only ex.Message is kept, both in the log and in the error record under TableNameQB.
            ' The stack trace and the failing order's TxnID are not recorded. The exception is not
            ' rethrown, and the Sub has no return value, so the caller gets no signal that this
            ' order was skipped.
            glog.LogEntry(gError, ex.Message, gAppName, False)
            ' The method name is passed as a fixed string, so renaming this Sub does not change
            ' what is recorded here.
            NewError(TableNameQB, "WalkPurchaseOrderRet", ex.Message, "", Nothing)
        End Try

    End Sub

End Class
