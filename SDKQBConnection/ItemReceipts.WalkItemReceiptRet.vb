' Turns one item-receipt XML element into an ItemReceipt object and appends it to the caller's
' list. The receipt's header values are read first. Then come four child collections, each
' becoming a list on the receipt: linked transactions, expense lines, item lines, and item group
' lines, which hold their own nested item lines. Every child row copies the receipt's TxnID as its
' parent key and gets a one-based sequence number. Data-extension entries at each level are
' flattened into numbered custom fields. Cancellation or a missing node ends the call quietly, and
' any exception is logged and reported while the receipt is left out of the list.
Imports System.Xml

Partial Public Class ItemReceipts
#Region "WalkItemReceiptRet Function"
    ''' <summary>
    ''' Each call adds at most one ItemReceipt, appended at the end of _itemReceiptList. Calling it
    ''' once per receipt element with the same list therefore keeps the list in the order of the
    ''' calls.
    ''' </summary>
    Public Sub WalkItemReceiptRet(ByVal ItemReceiptRet As XmlNode, ByRef _itemReceiptList As List(Of ItemReceipt))
        ' The cancel check, the null check and all parsing sit inside this Try. Any exception
        ' raised while reading the node ends the call in the Catch below, and _itemReceiptList is
        ' left untouched.
        Try

            ' gCancel is read only here, at entry. Once parsing has begun, a change to it does not
            ' interrupt this receipt, which is finished and appended as normal. When it is True
            ' the call returns with the list unchanged and nothing logged.
            If gCancel = True Then
                Exit Sub
            End If

            ' A missing node is not treated as an error. The method returns silently, makes no log
            ' entry or NewError call, and adds no empty ItemReceipt.
            If ItemReceiptRet Is Nothing Then
                Exit Sub
            End If


            'variables for collections
            Dim iDataExtRetList As XmlNodeList
            ' Each of these XmlNodeList variables receives the result of one SelectNodes query
            ' below. Each is assigned just before its own loop and read nowhere else.
            Dim iLinkedTxnList As XmlNodeList
            Dim iExpenseLineRetList As XmlNodeList
            Dim iItemLineRetList As XmlNodeList
            Dim iItemGroupLineRetList As XmlNodeList

            ' cnt is the single index shared by the four top-level collection loops, and each For
            ' resets it to 0. The nested loops use cnt2 and cnt3 instead. An outer row's SeqNum is
            ' computed from cnt after its inner loops have run, so reusing cnt there would
            ' overwrite the outer position.
            Dim cnt As Integer

            'class program
            Dim iItemReceipt As New ItemReceipt

            ' Every header field follows the same test-then-read pattern. SelectSingleNode with a
            ' "./" path looks only at direct children of ItemReceiptRet. When the child is absent
            ' the property is simply not assigned and keeps whatever default ItemReceipt gives it.
            ' A child that is present but empty yields an empty string from InnerText.
            With iItemReceipt
                ' TxnID must be read before any child collection is built, because every child row
                ' copies it into PARENT_IDKEY. If the receipt has no TxnID element, the children
                ' inherit the unassigned value.
                If ItemReceiptRet.SelectSingleNode("./TxnID") IsNot Nothing Then .TxnID = ItemReceiptRet.SelectSingleNode("./TxnID").InnerText
                If ItemReceiptRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then .TimeCreated = ItemReceiptRet.SelectSingleNode("./TimeCreated").InnerText
                If ItemReceiptRet.SelectSingleNode("./TimeModified") IsNot Nothing Then .TimeModified = ItemReceiptRet.SelectSingleNode("./TimeModified").InnerText
                If ItemReceiptRet.SelectSingleNode("./EditSequence") IsNot Nothing Then .EditSequence = ItemReceiptRet.SelectSingleNode("./EditSequence").InnerText
                If ItemReceiptRet.SelectSingleNode("./TxnNumber") IsNot Nothing Then .TxnNumber = ItemReceiptRet.SelectSingleNode("./TxnNumber").InnerText
                ' Each reference element is checked as a container first. ListID and FullName are
                ' then read independently, so a reference carrying only one of the two fills only
                ' that property. For example, a VendorRef with a FullName but no ListID leaves
                ' VendorRef_ListID unassigned.
                If ItemReceiptRet.SelectSingleNode("./VendorRef") IsNot Nothing Then
                    If ItemReceiptRet.SelectSingleNode("./VendorRef/ListID") IsNot Nothing Then .VendorRef_ListID = ItemReceiptRet.SelectSingleNode("./VendorRef/ListID").InnerText
                    If ItemReceiptRet.SelectSingleNode("./VendorRef/FullName") IsNot Nothing Then .VendorRef_FullName = ItemReceiptRet.SelectSingleNode("./VendorRef/FullName").InnerText
                End If
                If ItemReceiptRet.SelectSingleNode("./APAccountRef") IsNot Nothing Then
                    If ItemReceiptRet.SelectSingleNode("./APAccountRef/ListID") IsNot Nothing Then .APAccountRef_ListID = ItemReceiptRet.SelectSingleNode("./APAccountRef/ListID").InnerText
                    If ItemReceiptRet.SelectSingleNode("./APAccountRef/FullName") IsNot Nothing Then .APAccountRef_FullName = ItemReceiptRet.SelectSingleNode("./APAccountRef/FullName").InnerText
                End If
                ' TxnDate, TotalAmount and the other values are handed over as the raw InnerText
                ' string. This method does no parsing or formatting, so any conversion depends on
                ' the property types of ItemReceipt.
                If ItemReceiptRet.SelectSingleNode("./TxnDate") IsNot Nothing Then .TxnDate = ItemReceiptRet.SelectSingleNode("./TxnDate").InnerText
                If ItemReceiptRet.SelectSingleNode("./TotalAmount") IsNot Nothing Then .TotalAmount = ItemReceiptRet.SelectSingleNode("./TotalAmount").InnerText
                If ItemReceiptRet.SelectSingleNode("./CurrencyRef") IsNot Nothing Then
                    If ItemReceiptRet.SelectSingleNode("./CurrencyRef/ListID") IsNot Nothing Then .CurrencyRef_ListID = ItemReceiptRet.SelectSingleNode("./CurrencyRef/ListID").InnerText
                    If ItemReceiptRet.SelectSingleNode("./CurrencyRef/FullName") IsNot Nothing Then .CurrencyRef_FullName = ItemReceiptRet.SelectSingleNode("./CurrencyRef/FullName").InnerText
                End If
                If ItemReceiptRet.SelectSingleNode("./LiabilityAccountRef") IsNot Nothing Then
                    If ItemReceiptRet.SelectSingleNode("./LiabilityAccountRef/ListID") IsNot Nothing Then .LiabilityAccountRef_ListID = ItemReceiptRet.SelectSingleNode("./LiabilityAccountRef/ListID").InnerText
                    If ItemReceiptRet.SelectSingleNode("./LiabilityAccountRef/FullName") IsNot Nothing Then .LiabilityAccountRef_FullName = ItemReceiptRet.SelectSingleNode("./LiabilityAccountRef/FullName").InnerText
                End If
                ' ExchangeRate and TotalAmountInHomeCurrency are read independently of
                ' CurrencyRef. Nothing here checks that they agree with each other or with
                ' TotalAmount.
                If ItemReceiptRet.SelectSingleNode("./ExchangeRate") IsNot Nothing Then .ExchangeRate = ItemReceiptRet.SelectSingleNode("./ExchangeRate").InnerText
                If ItemReceiptRet.SelectSingleNode("./TotalAmountInHomeCurrency") IsNot Nothing Then .TotalAmountInHomeCurrency = ItemReceiptRet.SelectSingleNode("./TotalAmountInHomeCurrency").InnerText
                If ItemReceiptRet.SelectSingleNode("./RefNumber") IsNot Nothing Then .RefNumber = ItemReceiptRet.SelectSingleNode("./RefNumber").InnerText
                If ItemReceiptRet.SelectSingleNode("./Memo") IsNot Nothing Then .Memo = ItemReceiptRet.SelectSingleNode("./Memo").InnerText

                ' This receipt-level SalesTaxCodeRef is separate from the SalesTaxCodeRef read on
                ' each expense and item line below. Each one lands on its own object.
                If ItemReceiptRet.SelectSingleNode("./SalesTaxCodeRef") IsNot Nothing Then
                    If ItemReceiptRet.SelectSingleNode("./SalesTaxCodeRef/ListID") IsNot Nothing Then .SalesTaxCodeRef_ListID = ItemReceiptRet.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                    If ItemReceiptRet.SelectSingleNode("./SalesTaxCodeRef/FullName") IsNot Nothing Then .SalesTaxCodeRef_FullName = ItemReceiptRet.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                End If

                If ItemReceiptRet.SelectSingleNode("./ExternalGUID") IsNot Nothing Then .ExternalGUID = ItemReceiptRet.SelectSingleNode("./ExternalGUID").InnerText

                ' "./DataExtRet" picks up only the receipt's own extension entries. Entries nested
                ' inside line elements are read later into the line objects, not here.
                iDataExtRetList = ItemReceiptRet.SelectNodes("./DataExtRet")
                If iDataExtRetList IsNot Nothing Then
                    ' With no DataExtRet children, Count is 0, the range 0 To -1 is empty and the
                    ' loop does not run. Entries are mapped by position, not by name: the first
                    ' goes to CustomField1, the second to CustomField2, and so on.
                    For cnt = 0 To iDataExtRetList.Count - 1
                        Dim iDataExtRet As XmlNode = iDataExtRetList.Item(cnt)
                        ' Only positions 0 through 14 have a Case. A sixteenth or later DataExtRet
                        ' matches nothing and is dropped without any message, so at most 15 custom
                        ' fields are kept per object.
                        Select Case cnt
                            Case 0
                                ' The stored value is the name, a colon and the value, so
                                ' DataExtName "Color" with DataExtValue "Red" gives CustomField1 =
                                ' "Color:Red". Unlike the header fields, nothing tests for
                                ' presence here. A DataExtRet lacking either child makes
                                ' SelectSingleNode return Nothing, the InnerText access throws,
                                ' and the whole receipt is abandoned through the Catch.
                                .CustomField1 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                            Case 1
                                .CustomField2 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                            Case 2
                                .CustomField3 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                            Case 3
                                .CustomField4 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                            Case 4
                                .CustomField5 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                            Case 5
                                .CustomField6 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                            Case 6
                                .CustomField7 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                            Case 7
                                .CustomField8 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                            Case 8
                                .CustomField9 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                            Case 9
                                .CustomField10 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                            Case 10
                                .CustomField11 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                            Case 11
                                .CustomField12 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                            Case 12
                                .CustomField13 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                            Case 13
                                .CustomField14 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                            Case 14
                                .CustomField15 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                        End Select
                    Next
                End If

                ' Linked transactions are read from the receipt's direct LinkedTxn children only.
                ' Each one becomes a LinkedTxn object on linkedTxnList.
                iLinkedTxnList = ItemReceiptRet.SelectNodes("./LinkedTxn")
                If iLinkedTxnList IsNot Nothing Then
                    ' This first instance is replaced at the start of every iteration and is never
                    ' added to the list on its own.
                    Dim iLinkedTxn As New LinkedTxn
                    For cnt = 0 To iLinkedTxnList.Count - 1
                        ' A fresh LinkedTxn is needed on each iteration because the list stores
                        ' references. Reusing one object would make every entry point to the same
                        ' instance, holding the last element's values.
                        iLinkedTxn = New LinkedTxn
                        Dim iiTxn As XmlNode = iLinkedTxnList.Item(cnt)
                        With iLinkedTxn
                            ' Each of these six children is optional. A missing one leaves that
                            ' property at its default rather than raising an error.
                            If iiTxn.SelectSingleNode("./TxnID") IsNot Nothing Then .TxnID = iiTxn.SelectSingleNode("./TxnID").InnerText
                            If iiTxn.SelectSingleNode("./TxnType") IsNot Nothing Then .TxnType = iiTxn.SelectSingleNode("./TxnType").InnerText
                            If iiTxn.SelectSingleNode("./TxnDate") IsNot Nothing Then .TxnDate = iiTxn.SelectSingleNode("./TxnDate").InnerText
                            If iiTxn.SelectSingleNode("./RefNumber") IsNot Nothing Then .RefNumber = iiTxn.SelectSingleNode("./RefNumber").InnerText
                            If iiTxn.SelectSingleNode("./LinkType") IsNot Nothing Then .LinkType = iiTxn.SelectSingleNode("./LinkType").InnerText
                            If iiTxn.SelectSingleNode("./Amount") IsNot Nothing Then .Amount = iiTxn.SelectSingleNode("./Amount").InnerText

                            ' PARENT_IDKEY ties the linked transaction back to its receipt through
                            ' the TxnID read at the top of this method.
                            .PARENT_IDKEY = iItemReceipt.TxnID

                            ' SeqNum is the one-based position among this receipt's LinkedTxn
                            ' elements, so the third LinkedTxn gets 3. Numbering restarts at 1 for
                            ' every receipt and again for each of the other collections.
                            .SeqNum = cnt + 1
                            ' The row is appended only after its fields, PARENT_IDKEY and SeqNum
                            ' are all set, so entries in linkedTxnList are complete when added.
                            iItemReceipt.linkedTxnList.Add(iLinkedTxn)
                        End With
                    Next
                End If


                ' Each direct ExpenseLineRet child becomes one ExpenseLineRet object on the
                ' receipt's expenseLineRetList.
                iExpenseLineRetList = ItemReceiptRet.SelectNodes("./ExpenseLineRet")
                If iExpenseLineRetList IsNot Nothing Then
                    Dim iExpensLineRet As New ExpenseLineRet
                    For cnt = 0 To iExpenseLineRetList.Count - 1
                        ' As with linked transactions, a new instance for each element keeps the
                        ' list entries distinct.
                        iExpensLineRet = New ExpenseLineRet
                        Dim iiTxn As XmlNode = iExpenseLineRetList.Item(cnt)
                        With iExpensLineRet
                            ' TxnLineID is stored on expense lines, but no other row uses it as a
                            ' parent key. Only group lines below have their TxnLineID copied into
                            ' children.
                            If iiTxn.SelectSingleNode("./TxnLineID") IsNot Nothing Then .TxnLineID = iiTxn.SelectSingleNode("./TxnLineID").InnerText

                            ' AccountRef, CustomerRef, ClassRef, SalesTaxCodeRef and SalesRepRef
                            ' all use the container-then-parts pattern, with each part optional.
                            If iiTxn.SelectSingleNode("./AccountRef") IsNot Nothing Then
                                If iiTxn.SelectSingleNode("./AccountRef/ListID") IsNot Nothing Then .AccountRef_ListID = iiTxn.SelectSingleNode("./AccountRef/ListID").InnerText
                                If iiTxn.SelectSingleNode("./AccountRef/FullName") IsNot Nothing Then .AccountRef_FullName = iiTxn.SelectSingleNode("./AccountRef/FullName").InnerText
                            End If
                            If iiTxn.SelectSingleNode("./Amount") IsNot Nothing Then .Amount = iiTxn.SelectSingleNode("./Amount").InnerText
                            If iiTxn.SelectSingleNode("./Memo") IsNot Nothing Then .Memo = iiTxn.SelectSingleNode("./Memo").InnerText
                            If iiTxn.SelectSingleNode("./CustomerRef") IsNot Nothing Then
                                If iiTxn.SelectSingleNode("./CustomerRef/ListID") IsNot Nothing Then .CustomerRef_ListID = iiTxn.SelectSingleNode("./CustomerRef/ListID").InnerText
                                If iiTxn.SelectSingleNode("./CustomerRef/FullName") IsNot Nothing Then .CustomerRef_FullName = iiTxn.SelectSingleNode("./CustomerRef/FullName").InnerText
                            End If
                            If iiTxn.SelectSingleNode("./ClassRef") IsNot Nothing Then
                                If iiTxn.SelectSingleNode("./ClassRef/ListID") IsNot Nothing Then .ClassRef_ListID = iiTxn.SelectSingleNode("./ClassRef/ListID").InnerText
                                If iiTxn.SelectSingleNode("./ClassRef/FullName") IsNot Nothing Then .ClassRef_FullName = iiTxn.SelectSingleNode("./ClassRef/FullName").InnerText
                            End If

                            If iiTxn.SelectSingleNode("./SalesTaxCodeRef") IsNot Nothing Then
                                If iiTxn.SelectSingleNode("./SalesTaxCodeRef/ListID") IsNot Nothing Then .SalesTaxCodeRef_ListID = iiTxn.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                                If iiTxn.SelectSingleNode("./SalesTaxCodeRef/FullName") IsNot Nothing Then .SalesTaxCodeRef_FullName = iiTxn.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                            End If
                            ' BillableStatus is copied as text, and its allowed values are not
                            ' checked here.
                            If iiTxn.SelectSingleNode("./BillableStatus") IsNot Nothing Then .BillableStatus = iiTxn.SelectSingleNode("./BillableStatus").InnerText
                            If iiTxn.SelectSingleNode("./SalesRepRef") IsNot Nothing Then
                                If iiTxn.SelectSingleNode("./SalesRepRef/ListID") IsNot Nothing Then .SalesRepRef_ListID = iiTxn.SelectSingleNode("./SalesRepRef/ListID").InnerText
                                If iiTxn.SelectSingleNode("./SalesRepRef/FullName") IsNot Nothing Then .SalesRepRef_FullName = iiTxn.SelectSingleNode("./SalesRepRef/FullName").InnerText
                            End If



                            ' The line's extension entries are queried from iiTxn, not from the
                            ' receipt. Each line's CustomField1 to CustomField15 therefore reflect
                            ' only its own DataExtRet children, with the same 15-entry cap and the
                            ' same exception when a name or value element is missing.
                            Dim iDataExtRetList2 As XmlNodeList = iiTxn.SelectNodes("./DataExtRet")
                            If iDataExtRetList2 IsNot Nothing Then
                                ' cnt2 is used here rather than cnt so the outer expense-line
                                ' index stays intact for the SeqNum assignment below.
                                For cnt2 = 0 To iDataExtRetList2.Count - 1
                                    Dim iDataExtRet As XmlNode = iDataExtRetList2.Item(cnt2)
                                    Select Case cnt2
                                        Case 0
                                            .CustomField1 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 1
                                            .CustomField2 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 2
                                            .CustomField3 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 3
                                            .CustomField4 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 4
                                            .CustomField5 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 5
                                            .CustomField6 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 6
                                            .CustomField7 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 7
                                            .CustomField8 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 8
                                            .CustomField9 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 9
                                            .CustomField10 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 10
                                            .CustomField11 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 11
                                            .CustomField12 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 12
                                            .CustomField13 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 13
                                            .CustomField14 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 14
                                            .CustomField15 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                    End Select
                                Next
                            End If


                            ' Expense lines copy the receipt's TxnID as their parent key, just as
                            ' linked transactions do.
                            .PARENT_IDKEY = iItemReceipt.TxnID

                            ' cnt here is still the expense-line position. With three
                            ' ExpenseLineRet elements the SeqNums are 1, 2 and 3, no matter how
                            ' many LinkedTxn rows were numbered before.
                            .SeqNum = cnt + 1
                            iItemReceipt.expenseLineRetList.Add(iExpensLineRet)
                        End With
                    Next
                End If


                ' "./ItemLineRet" matches only item lines that are direct children of the receipt.
                ' Item lines inside an ItemGroupLineRet are not picked up here; they are stored
                ' only under their group, so no line is recorded twice.
                iItemLineRetList = ItemReceiptRet.SelectNodes("./ItemLineRet")
                If iItemLineRetList IsNot Nothing Then
                    Dim iItemLineRet As New ItemLineRet
                    For cnt = 0 To iItemLineRetList.Count - 1
                        iItemLineRet = New ItemLineRet
                        Dim iiTxn As XmlNode = iItemLineRetList.Item(cnt)
                        With iItemLineRet
                            ' Each top-level ItemLineRet gets its own new ItemLineRet object.
                            ' Every field below is optional and is left at its default when the
                            ' child element is absent.
                            If iiTxn.SelectSingleNode("./TxnLineID") IsNot Nothing Then .TxnLineID = iiTxn.SelectSingleNode("./TxnLineID").InnerText
                            If iiTxn.SelectSingleNode("./ItemRef") IsNot Nothing Then
                                If iiTxn.SelectSingleNode("./ItemRef/ListID") IsNot Nothing Then .ItemRef_ListID = iiTxn.SelectSingleNode("./ItemRef/ListID").InnerText
                                If iiTxn.SelectSingleNode("./ItemRef/FullName") IsNot Nothing Then .ItemRef_FullName = iiTxn.SelectSingleNode("./ItemRef/FullName").InnerText
                            End If


                            ' SalesRepRef is read on item lines as on expense lines, with ListID
                            ' and FullName each optional.
                            If iiTxn.SelectSingleNode("./SalesRepRef") IsNot Nothing Then
                                If iiTxn.SelectSingleNode("./SalesRepRef/ListID") IsNot Nothing Then .SalesRepRef_ListID = iiTxn.SelectSingleNode("./SalesRepRef/ListID").InnerText
                                If iiTxn.SelectSingleNode("./SalesRepRef/FullName") IsNot Nothing Then .SalesRepRef_FullName = iiTxn.SelectSingleNode("./SalesRepRef/FullName").InnerText
                            End If
                            ' The XML element names InventorySiteRef and InventorySiteLocationRef
                            ' map to the shorter property names InvSiteRef_ and InvSiteLocRef_. A
                            ' search for one name will not find the other.
                            If iiTxn.SelectSingleNode("./InventorySiteRef") IsNot Nothing Then
                                If iiTxn.SelectSingleNode("./InventorySiteRef/ListID") IsNot Nothing Then .InvSiteRef_ListID = iiTxn.SelectSingleNode("./InventorySiteRef/ListID").InnerText
                                If iiTxn.SelectSingleNode("./InventorySiteRef/FullName") IsNot Nothing Then .InvSiteRef_FullName = iiTxn.SelectSingleNode("./InventorySiteRef/FullName").InnerText
                            End If
                            If iiTxn.SelectSingleNode("./InventorySiteLocationRef") IsNot Nothing Then
                                If iiTxn.SelectSingleNode("./InventorySiteLocationRef/ListID") IsNot Nothing Then .InvSiteLocRef_ListID = iiTxn.SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText
                                If iiTxn.SelectSingleNode("./InventorySiteLocationRef/FullName") IsNot Nothing Then .InvSiteLocRef_FullName = iiTxn.SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText
                            End If
                            ' SerialNumber and LotNumber are read independently, and both are kept
                            ' if both appear.
                            If iiTxn.SelectSingleNode("./SerialNumber") IsNot Nothing Then .SerialNumber = iiTxn.SelectSingleNode("./SerialNumber").InnerText

                            If iiTxn.SelectSingleNode("./LotNumber") IsNot Nothing Then .LotNumber = iiTxn.SelectSingleNode("./LotNumber").InnerText
                            If iiTxn.SelectSingleNode("./Desc") IsNot Nothing Then .Desc = iiTxn.SelectSingleNode("./Desc").InnerText
                            ' Quantity, Cost and Amount are taken as text. Nothing checks that
                            ' Amount equals Quantity times Cost.
                            If iiTxn.SelectSingleNode("./Quantity") IsNot Nothing Then .Quantity = iiTxn.SelectSingleNode("./Quantity").InnerText
                            If iiTxn.SelectSingleNode("./UnitOfMeasure") IsNot Nothing Then .UnitOfMeasure = iiTxn.SelectSingleNode("./UnitOfMeasure").InnerText
                            If iiTxn.SelectSingleNode("./Cost") IsNot Nothing Then .Cost = iiTxn.SelectSingleNode("./Cost").InnerText
                            If iiTxn.SelectSingleNode("./Amount") IsNot Nothing Then .Amount = iiTxn.SelectSingleNode("./Amount").InnerText

                            If iiTxn.SelectSingleNode("./CustomerRef") IsNot Nothing Then
                                If iiTxn.SelectSingleNode("./CustomerRef/ListID") IsNot Nothing Then .CustomerRef_ListID = iiTxn.SelectSingleNode("./CustomerRef/ListID").InnerText
                                If iiTxn.SelectSingleNode("./CustomerRef/FullName") IsNot Nothing Then .CustomerRef_FullName = iiTxn.SelectSingleNode("./CustomerRef/FullName").InnerText
                            End If
                            If iiTxn.SelectSingleNode("./ClassRef") IsNot Nothing Then
                                If iiTxn.SelectSingleNode("./ClassRef/ListID") IsNot Nothing Then .ClassRef_ListID = iiTxn.SelectSingleNode("./ClassRef/ListID").InnerText
                                If iiTxn.SelectSingleNode("./ClassRef/FullName") IsNot Nothing Then .ClassRef_FullName = iiTxn.SelectSingleNode("./ClassRef/FullName").InnerText
                            End If
                            If iiTxn.SelectSingleNode("./SalesTaxCodeRef") IsNot Nothing Then
                                If iiTxn.SelectSingleNode("./SalesTaxCodeRef/ListID") IsNot Nothing Then .SalesTaxCodeRef_ListID = iiTxn.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                                If iiTxn.SelectSingleNode("./SalesTaxCodeRef/FullName") IsNot Nothing Then .SalesTaxCodeRef_FullName = iiTxn.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                            End If
                            If iiTxn.SelectSingleNode("./BillableStatus") IsNot Nothing Then .BillableStatus = iiTxn.SelectSingleNode("./BillableStatus").InnerText
                            ' The LinkToTxnTxnID and LinkToTxnTxnLineID elements are stored as
                            ' LinkedTxnID and LinkedTxnLineID, so the names differ between the XML
                            ' and the object.
                            If iiTxn.SelectSingleNode("./LinkToTxnTxnID") IsNot Nothing Then .LinkedTxnID = iiTxn.SelectSingleNode("./LinkToTxnTxnID").InnerText
                            If iiTxn.SelectSingleNode("./LinkToTxnTxnLineID") IsNot Nothing Then .LinkedTxnLineID = iiTxn.SelectSingleNode("./LinkToTxnTxnLineID").InnerText

                            ' Item lines get their custom fields through the same positional
                            ' mapping as expense lines. The list variable is declared inside this
                            ' iteration, so it never carries entries over from the previous line.
                            Dim iDataExtRetList2 As XmlNodeList = iiTxn.SelectNodes("./DataExtRet")
                            If iDataExtRetList2 IsNot Nothing Then
                                For cnt2 = 0 To iDataExtRetList2.Count - 1
                                    Dim iDataExtRet As XmlNode = iDataExtRetList2.Item(cnt2)
                                    Select Case cnt2
                                        Case 0
                                            .CustomField1 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 1
                                            .CustomField2 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 2
                                            .CustomField3 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 3
                                            .CustomField4 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 4
                                            .CustomField5 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 5
                                            .CustomField6 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 6
                                            .CustomField7 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 7
                                            .CustomField8 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 8
                                            .CustomField9 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 9
                                            .CustomField10 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 10
                                            .CustomField11 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 11
                                            .CustomField12 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 12
                                            .CustomField13 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 13
                                            .CustomField14 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 14
                                            .CustomField15 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                    End Select
                                Next
                            End If


                            ' Top-level item lines carry only the receipt key. GroupPARENT_IDKEY
                            ' is set only for lines nested in a group, so it stays unassigned
                            ' here.
                            .PARENT_IDKEY = iItemReceipt.TxnID


                            ' SeqNum is the one-based position among the receipt's direct
                            ' ItemLineRet children, counted separately from expense lines.
                            .SeqNum = cnt + 1
                            iItemReceipt.itemLineRetList.Add(iItemLineRet)
                        End With
                    Next
                End If

                'ItemGroupLineRet
                iItemGroupLineRetList = ItemReceiptRet.SelectNodes("./ItemGroupLineRet")
                ' Item group lines are built in two stages: first the group's own fields, then its
                ' nested item lines. The group is added to the receipt only after both stages are
                ' done.
                If iItemGroupLineRetList IsNot Nothing Then
                    Dim iItemGroupLineRet As New ItemGroupLineRet
                    For cnt = 0 To iItemGroupLineRetList.Count - 1
                        ' A new ItemGroupLineRet per element also gives each group its own empty
                        ' itemLineRetList for the nested lines below.
                        iItemGroupLineRet = New ItemGroupLineRet
                        Dim iiTxn As XmlNode = iItemGroupLineRetList.Item(cnt)
                        With iItemGroupLineRet
                            ' The group's TxnLineID must be set before its nested lines are read,
                            ' because each nested line copies it into GroupPARENT_IDKEY. If the
                            ' group has no TxnLineID element, the nested lines get the unassigned
                            ' value.
                            If iiTxn.SelectSingleNode("./TxnLineID") IsNot Nothing Then .TxnLineID = iiTxn.SelectSingleNode("./TxnLineID").InnerText
                            If iiTxn.SelectSingleNode("./ItemGroupRef") IsNot Nothing Then
                                If iiTxn.SelectSingleNode("./ItemGroupRef/ListID") IsNot Nothing Then .ItemGroupRef_ListID = iiTxn.SelectSingleNode("./ItemGroupRef/ListID").InnerText
                                If iiTxn.SelectSingleNode("./ItemGroupRef/FullName") IsNot Nothing Then .ItemGroupRef_FullName = iiTxn.SelectSingleNode("./ItemGroupRef/FullName").InnerText
                            End If
                            ' Desc, Quantity, UnitOfMeasure and TotalAmount describe the group as
                            ' a whole. Nothing here adds up the nested lines to check TotalAmount.
                            If iiTxn.SelectSingleNode("./Desc") IsNot Nothing Then .Desc = iiTxn.SelectSingleNode("./Desc").InnerText
                            If iiTxn.SelectSingleNode("./Quantity") IsNot Nothing Then .Quantity = iiTxn.SelectSingleNode("./Quantity").InnerText
                            If iiTxn.SelectSingleNode("./UnitOfMeasure") IsNot Nothing Then .UnitOfMeasure = iiTxn.SelectSingleNode("./UnitOfMeasure").InnerText

                            If iiTxn.SelectSingleNode("./TotalAmount") IsNot Nothing Then .TotalAmount = iiTxn.SelectSingleNode("./TotalAmount").InnerText

                            ' The group's own DataExtRet entries use cnt2, which is free at this
                            ' point because the nested-line loop below has not started.
                            Dim iDataExtRetList2 As XmlNodeList = iiTxn.SelectNodes("./DataExtRet")
                            If iDataExtRetList2 IsNot Nothing Then
                                For cnt2 = 0 To iDataExtRetList2.Count - 1
                                    Dim iDataExtRet As XmlNode = iDataExtRetList2.Item(cnt2)
                                    Select Case cnt2
                                        Case 0
                                            .CustomField1 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 1
                                            .CustomField2 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 2
                                            .CustomField3 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 3
                                            .CustomField4 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 4
                                            .CustomField5 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 5
                                            .CustomField6 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 6
                                            .CustomField7 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 7
                                            .CustomField8 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 8
                                            .CustomField9 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 9
                                            .CustomField10 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 10
                                            .CustomField11 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 11
                                            .CustomField12 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 12
                                            .CustomField13 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 13
                                            .CustomField14 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Case 14
                                            .CustomField15 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                    End Select
                                Next
                            End If

                            ' The group row copies the receipt's TxnID just as the other child
                            ' rows do.
                            .PARENT_IDKEY = iItemReceipt.TxnID


                            ' The group's SeqNum comes from cnt, its position among
                            ' ItemGroupLineRet elements, and is set before the nested loop reuses
                            ' cnt2.
                            .SeqNum = cnt + 1

                            ' "./ItemLineRet" is evaluated relative to the group element iiTxn. It
                            ' collects only that group's lines, which go into the group's own
                            ' itemLineRetList instead of the receipt's.
                            Dim iItemLineRetList2 As XmlNodeList = iiTxn.SelectNodes("./ItemLineRet")
                            If iItemLineRetList2 IsNot Nothing Then
                                ' This placeholder is replaced at the start of every nested
                                ' iteration and is never added on its own.
                                Dim iItemLineRet As New ItemLineRet
                                For cnt2 = 0 To iItemLineRetList2.Count - 1
                                    Dim iiTxn2 As XmlNode = iItemLineRetList2.Item(cnt2)
                                    ' A new object per nested line keeps the group's list entries
                                    ' distinct, for the same reference reason as in the other
                                    ' loops.
                                    iItemLineRet = New ItemLineRet
                                    With iItemLineRet
                                        ' The field reading repeats the top-level item-line
                                        ' mapping. A change to how item lines are read has to be
                                        ' made in both places to keep grouped and ungrouped lines
                                        ' alike.
                                        If iiTxn2.SelectSingleNode("./TxnLineID") IsNot Nothing Then .TxnLineID = iiTxn2.SelectSingleNode("./TxnLineID").InnerText
                                        If iiTxn2.SelectSingleNode("./ItemRef") IsNot Nothing Then
                                            If iiTxn2.SelectSingleNode("./ItemRef/ListID") IsNot Nothing Then .ItemRef_ListID = iiTxn2.SelectSingleNode("./ItemRef/ListID").InnerText
                                            If iiTxn2.SelectSingleNode("./ItemRef/FullName") IsNot Nothing Then .ItemRef_FullName = iiTxn2.SelectSingleNode("./ItemRef/FullName").InnerText
                                        End If


                                        If iiTxn2.SelectSingleNode("./SalesRepRef") IsNot Nothing Then
                                            If iiTxn2.SelectSingleNode("./SalesRepRef/ListID") IsNot Nothing Then .SalesRepRef_ListID = iiTxn2.SelectSingleNode("./SalesRepRef/ListID").InnerText
                                            If iiTxn2.SelectSingleNode("./SalesRepRef/FullName") IsNot Nothing Then .SalesRepRef_FullName = iiTxn2.SelectSingleNode("./SalesRepRef/FullName").InnerText
                                        End If
                                        If iiTxn2.SelectSingleNode("./InventorySiteRef") IsNot Nothing Then
                                            If iiTxn2.SelectSingleNode("./InventorySiteRef/ListID") IsNot Nothing Then .InvSiteRef_ListID = iiTxn2.SelectSingleNode("./InventorySiteRef/ListID").InnerText
                                            If iiTxn2.SelectSingleNode("./InventorySiteRef/FullName") IsNot Nothing Then .InvSiteRef_FullName = iiTxn2.SelectSingleNode("./InventorySiteRef/FullName").InnerText
                                        End If
                                        If iiTxn2.SelectSingleNode("./InventorySiteLocationRef") IsNot Nothing Then
                                            If iiTxn2.SelectSingleNode("./InventorySiteLocationRef/ListID") IsNot Nothing Then .InvSiteLocRef_ListID = iiTxn2.SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText
                                            If iiTxn2.SelectSingleNode("./InventorySiteLocationRef/FullName") IsNot Nothing Then .InvSiteLocRef_FullName = iiTxn2.SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText
                                        End If
                                        If iiTxn2.SelectSingleNode("./SerialNumber") IsNot Nothing Then .SerialNumber = iiTxn2.SelectSingleNode("./SerialNumber").InnerText

                                        If iiTxn2.SelectSingleNode("./LotNumber") IsNot Nothing Then .LotNumber = iiTxn2.SelectSingleNode("./LotNumber").InnerText
                                        If iiTxn2.SelectSingleNode("./Desc") IsNot Nothing Then .Desc = iiTxn2.SelectSingleNode("./Desc").InnerText
                                        If iiTxn2.SelectSingleNode("./Quantity") IsNot Nothing Then .Quantity = iiTxn2.SelectSingleNode("./Quantity").InnerText
                                        If iiTxn2.SelectSingleNode("./UnitOfMeasure") IsNot Nothing Then .UnitOfMeasure = iiTxn2.SelectSingleNode("./UnitOfMeasure").InnerText
                                        If iiTxn2.SelectSingleNode("./Cost") IsNot Nothing Then .Cost = iiTxn2.SelectSingleNode("./Cost").InnerText
                                        If iiTxn2.SelectSingleNode("./Amount") IsNot Nothing Then .Amount = iiTxn2.SelectSingleNode("./Amount").InnerText

                                        If iiTxn2.SelectSingleNode("./CustomerRef") IsNot Nothing Then
                                            If iiTxn2.SelectSingleNode("./CustomerRef/ListID") IsNot Nothing Then .CustomerRef_ListID = iiTxn2.SelectSingleNode("./CustomerRef/ListID").InnerText
                                            If iiTxn2.SelectSingleNode("./CustomerRef/FullName") IsNot Nothing Then .CustomerRef_FullName = iiTxn2.SelectSingleNode("./CustomerRef/FullName").InnerText
                                        End If
                                        If iiTxn2.SelectSingleNode("./ClassRef") IsNot Nothing Then
                                            If iiTxn2.SelectSingleNode("./ClassRef/ListID") IsNot Nothing Then .ClassRef_ListID = iiTxn2.SelectSingleNode("./ClassRef/ListID").InnerText
                                            If iiTxn2.SelectSingleNode("./ClassRef/FullName") IsNot Nothing Then .ClassRef_FullName = iiTxn2.SelectSingleNode("./ClassRef/FullName").InnerText
                                        End If
                                        If iiTxn2.SelectSingleNode("./SalesTaxCodeRef") IsNot Nothing Then
                                            If iiTxn2.SelectSingleNode("./SalesTaxCodeRef/ListID") IsNot Nothing Then .SalesTaxCodeRef_ListID = iiTxn2.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                                            If iiTxn2.SelectSingleNode("./SalesTaxCodeRef/FullName") IsNot Nothing Then .SalesTaxCodeRef_FullName = iiTxn2.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                                        End If
                                        If iiTxn2.SelectSingleNode("./BillableStatus") IsNot Nothing Then .BillableStatus = iiTxn2.SelectSingleNode("./BillableStatus").InnerText
                                        If iiTxn2.SelectSingleNode("./LinkToTxnTxnID") IsNot Nothing Then .LinkedTxnID = iiTxn2.SelectSingleNode("./LinkToTxnTxnID").InnerText
                                        If iiTxn2.SelectSingleNode("./LinkToTxnTxnLineID") IsNot Nothing Then .LinkedTxnLineID = iiTxn2.SelectSingleNode("./LinkToTxnTxnLineID").InnerText

                                        ' cnt3 is used so that cnt2, the nested line's position
                                        ' within its group, survives for SeqNum below.
                                        Dim iDataExtRetList3 As XmlNodeList = iiTxn2.SelectNodes("./DataExtRet")
                                        If iDataExtRetList3 IsNot Nothing Then
                                            For cnt3 = 0 To iDataExtRetList3.Count - 1
                                                Dim iDataExtRet As XmlNode = iDataExtRetList3.Item(cnt3)
                                                Select Case cnt3
                                                    Case 0
                                                        .CustomField1 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                                    Case 1
                                                        .CustomField2 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                                    Case 2
                                                        .CustomField3 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                                    Case 3
                                                        .CustomField4 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                                    Case 4
                                                        .CustomField5 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                                    Case 5
                                                        .CustomField6 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                                    Case 6
                                                        .CustomField7 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                                    Case 7
                                                        .CustomField8 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                                    Case 8
                                                        .CustomField9 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                                    Case 9
                                                        .CustomField10 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                                    Case 10
                                                        .CustomField11 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                                    Case 11
                                                        .CustomField12 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                                    Case 12
                                                        .CustomField13 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                                    Case 13
                                                        .CustomField14 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                                    Case 14
                                                        .CustomField15 = iDataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & iDataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                                End Select
                                            Next
                                        End If

                                        ' Nested lines get two keys: the receipt's TxnID and, on
                                        ' the next line, the group's TxnLineID. Together they
                                        ' place each line under the right group of the right
                                        ' receipt.
                                        .PARENT_IDKEY = iItemReceipt.TxnID
                                        ' iItemGroupLineRet is named explicitly because the inner
                                        ' With block points at iItemLineRet.
                                        .GroupPARENT_IDKEY = iItemGroupLineRet.TxnLineID

                                        ' SeqNum restarts at 1 in each group, so a group with two
                                        ' lines numbers them 1 and 2 even if an earlier group or
                                        ' the receipt's direct item lines already used those
                                        ' numbers. SeqNum alone therefore does not tell nested
                                        ' lines of different groups apart.
                                        .SeqNum = cnt2 + 1
                                        ' The nested line goes into the group's list, not into
                                        ' iItemReceipt.itemLineRetList.
                                        iItemGroupLineRet.itemLineRetList.Add(iItemLineRet)
                                    End With
                                Next
                            End If

                            ' The group is appended after all its nested lines have been added, so
                            ' its itemLineRetList is complete when it reaches the receipt.
                            iItemReceipt.itemGroupLineRetList.Add(iItemGroupLineRet)
                        End With
                    Next
                End If

                ' Operation is set to the literal "update" on every receipt that reaches this
                ' point, whatever the XML contained. It is the last assignment before the receipt
                ' leaves the With block.
                iItemReceipt.Operation = "update"
            End With

            ' Appending last means the caller's list only receives fully built receipts. An
            ' exception anywhere above skips this line, so a receipt is either added whole or not
            ' at all.
            _itemReceiptList.Add(iItemReceipt)

        Catch ex As Exception
            ' The exception message is written through glog with gError and gAppName, and False is
            ' passed as the last argument.
            glog.LogEntry(gError, ex.Message, gAppName, False)
            ' NewError records the same message under TableNameQB together with this method's
            ' name. The remaining arguments are an empty string and Nothing.
            NewError(TableNameQB, "WalkItemReceiptRet", ex.Message, "", Nothing)
            ' The method returns normally after reporting, so the caller cannot tell from the call
            ' itself that a receipt was skipped. Only the log entry and the NewError record show
            ' it.
            Exit Sub
        End Try
    End Sub
#End Region
End Class
