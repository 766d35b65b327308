' Converts one check element from an XML query response into a Check object and appends it to a
' list the caller supplies. The header fields come first, read from direct child elements. Then
' the child collections are built in a fixed order: linked transactions, expense lines, ungrouped
' item lines, and item groups with their own nested item lines. Every child is stamped with the
' check's TxnID and a one-based sequence number. Custom data extensions on each line are flattened
' into at most fifteen "name:value" strings. Any exception is caught, logged and recorded through
' the shared error helpers, and the check is then left out of the list.
Option Explicit On
Option Strict Off

Imports NetConnectionClass
Imports System.Xml
Partial Public Class Checks
#Region "helper functions FillCheckQuery"
    ''' <summary>
    ''' CheckRet is a single check element and _checkList is the list that receives the result; the
    ''' list is changed in place and nothing is returned. Each call adds at most one Check. If
    ''' _checkList is Nothing, the final Add throws and the error path runs instead.
    ''' </summary>
    Private Sub WalkCheckRet(CheckRet As Xml.XmlNode, _checkList As List(Of Check))
        ' The Try covers the whole parse, so a failure on any field, at any depth, discards the
        ' partly built Check instead of adding it half filled.
        Try
            ' gCancel is read only once, on entry. Once it is set, later calls return without
            ' touching the list, but a parse that has already passed this point runs to the end.
            If gCancel Then Exit Sub
            ' A missing element produces no entry at all, rather than an empty Check with default
            ' values.
            If CheckRet Is Nothing Then Exit Sub
            ' The code calls Add directly on linkedTxnList, expenseLineRetList, itemLineRetList
            ' and itemGroupLineRetList, so it relies on Check's constructor creating those lists;
            ' if it did not, the first Add would throw and the check would be dropped.
            Dim pCheck As New Check
            With pCheck
                ' Each "./Name" path is relative to CheckRet and matches only its direct children;
                ' SelectSingleNode returns the first match. When an element is absent, the
                ' property keeps whatever value Check's constructor gave it. Each element is
                ' looked up twice, once for the test and once for the read.
                If CheckRet.SelectSingleNode("./TxnID") IsNot Nothing Then pCheck.TxnID = CheckRet.SelectSingleNode("./TxnID").InnerText
                If CheckRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then pCheck.TimeCreated = CheckRet.SelectSingleNode("./TimeCreated").InnerText
                If CheckRet.SelectSingleNode("./TimeModified") IsNot Nothing Then pCheck.TimeModified = CheckRet.SelectSingleNode("./TimeModified").InnerText
                If CheckRet.SelectSingleNode("./EditSequence") IsNot Nothing Then pCheck.EditSequence = CheckRet.SelectSingleNode("./EditSequence").InnerText
                If CheckRet.SelectSingleNode("./TxnNumber") IsNot Nothing Then pCheck.TxnNumber = CheckRet.SelectSingleNode("./TxnNumber").InnerText
                ' Reference elements follow one pattern: the parent element is tested first, then
                ' ListID and FullName are read independently. A reference that carries only one of
                ' the two leaves the other property unset.
                If CheckRet.SelectSingleNode("./AccountRef") IsNot Nothing Then
                    If CheckRet.SelectSingleNode("./AccountRef/ListID") IsNot Nothing Then pCheck.AccountRef_ListID = CheckRet.SelectSingleNode("./AccountRef/ListID").InnerText
                    If CheckRet.SelectSingleNode("./AccountRef/FullName") IsNot Nothing Then pCheck.AccountRef_FullName = CheckRet.SelectSingleNode("./AccountRef/FullName").InnerText
                End If
                ' The payee reference is stored as two flat underscore-named properties rather
                ' than as a nested object, the same shape used for every reference on Check and
                ' its lines.
                If CheckRet.SelectSingleNode("./PayeeEntityRef") IsNot Nothing Then
                    If CheckRet.SelectSingleNode("./PayeeEntityRef/ListID") IsNot Nothing Then pCheck.PayeeEntityRef_ListID = CheckRet.SelectSingleNode("./PayeeEntityRef/ListID").InnerText
                    If CheckRet.SelectSingleNode("./PayeeEntityRef/FullName") IsNot Nothing Then pCheck.PayeeEntityRef_FullName = CheckRet.SelectSingleNode("./PayeeEntityRef/FullName").InnerText
                End If
                If CheckRet.SelectSingleNode("./RefNumber") IsNot Nothing Then pCheck.RefNumber = CheckRet.SelectSingleNode("./RefNumber").InnerText
                ' TxnDate and Amount are copied as raw element text, with no parsing or validation
                ' beyond whatever conversion the property types force.
                If CheckRet.SelectSingleNode("./TxnDate") IsNot Nothing Then pCheck.TxnDate = CheckRet.SelectSingleNode("./TxnDate").InnerText
                If CheckRet.SelectSingleNode("./Amount") IsNot Nothing Then pCheck.Amount = CheckRet.SelectSingleNode("./Amount").InnerText
                ' CurrencyRef, ExchangeRate and AmountInHomeCurrency are read independently.
                ' Nothing here checks that the home-currency amount equals Amount times
                ' ExchangeRate.
                If CheckRet.SelectSingleNode("./CurrencyRef") IsNot Nothing Then
                    If CheckRet.SelectSingleNode("./CurrencyRef/ListID") IsNot Nothing Then pCheck.CurrencyRef_ListID = CheckRet.SelectSingleNode("./CurrencyRef/ListID").InnerText
                    If CheckRet.SelectSingleNode("./CurrencyRef/FullName") IsNot Nothing Then pCheck.CurrencyRef_FullName = CheckRet.SelectSingleNode("./CurrencyRef/FullName").InnerText
                End If
                If CheckRet.SelectSingleNode("./ExchangeRate") IsNot Nothing Then pCheck.ExchangeRate = CheckRet.SelectSingleNode("./ExchangeRate").InnerText
                If CheckRet.SelectSingleNode("./AmountInHomeCurrency") IsNot Nothing Then pCheck.AmountInHomeCurrency = CheckRet.SelectSingleNode("./AmountInHomeCurrency").InnerText
                If CheckRet.SelectSingleNode("./Memo") IsNot Nothing Then pCheck.Memo = CheckRet.SelectSingleNode("./Memo").InnerText
                ' Each of the ten address subelements goes to its own Address_ property. Nothing
                ' is combined into a single formatted address, and missing lines are simply
                ' skipped.
                If CheckRet.SelectSingleNode("./Address") IsNot Nothing Then
                    If CheckRet.SelectSingleNode("./Address/Addr1") IsNot Nothing Then pCheck.Address_Addr1 = CheckRet.SelectSingleNode("./Address/Addr1").InnerText
                    If CheckRet.SelectSingleNode("./Address/Addr2") IsNot Nothing Then pCheck.Address_Addr2 = CheckRet.SelectSingleNode("./Address/Addr2").InnerText
                    If CheckRet.SelectSingleNode("./Address/Addr3") IsNot Nothing Then pCheck.Address_Addr3 = CheckRet.SelectSingleNode("./Address/Addr3").InnerText
                    If CheckRet.SelectSingleNode("./Address/Addr4") IsNot Nothing Then pCheck.Address_Addr4 = CheckRet.SelectSingleNode("./Address/Addr4").InnerText
                    If CheckRet.SelectSingleNode("./Address/Addr5") IsNot Nothing Then pCheck.Address_Addr5 = CheckRet.SelectSingleNode("./Address/Addr5").InnerText
                    If CheckRet.SelectSingleNode("./Address/City") IsNot Nothing Then pCheck.Address_City = CheckRet.SelectSingleNode("./Address/City").InnerText
                    If CheckRet.SelectSingleNode("./Address/State") IsNot Nothing Then pCheck.Address_State = CheckRet.SelectSingleNode("./Address/State").InnerText
                    If CheckRet.SelectSingleNode("./Address/PostalCode") IsNot Nothing Then pCheck.Address_PostalCode = CheckRet.SelectSingleNode("./Address/PostalCode").InnerText
                    If CheckRet.SelectSingleNode("./Address/Country") IsNot Nothing Then pCheck.Address_Country = CheckRet.SelectSingleNode("./Address/Country").InnerText
                    If CheckRet.SelectSingleNode("./Address/Note") IsNot Nothing Then pCheck.Address_Note = CheckRet.SelectSingleNode("./Address/Note").InnerText
                End If
                ' The flag elements are copied as their text; any change into a Boolean depends
                ' only on the property type under Option Strict Off.
                If CheckRet.SelectSingleNode("./IsToBePrinted") IsNot Nothing Then pCheck.IsToBePrinted = CheckRet.SelectSingleNode("./IsToBePrinted").InnerText
                If CheckRet.SelectSingleNode("./IsTaxIncluded") IsNot Nothing Then pCheck.IsTaxIncluded = CheckRet.SelectSingleNode("./IsTaxIncluded").InnerText
                If CheckRet.SelectSingleNode("./SalesTaxCodeRef") IsNot Nothing Then
                    If CheckRet.SelectSingleNode("./SalesTaxCodeRef/ListID") IsNot Nothing Then pCheck.SalesTaxCodeRef_ListID = CheckRet.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                    If CheckRet.SelectSingleNode("./SalesTaxCodeRef/FullName") IsNot Nothing Then pCheck.SalesTaxCodeRef_FullName = CheckRet.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                End If
                ' All header fields, including TxnID, are set before any child collection is
                ' built. That order matters because every child below copies pCheck.TxnID into its
                ' PARENT_IDKEY.
                If CheckRet.SelectSingleNode("./ExternalGUID") IsNot Nothing Then pCheck.ExternalGUID = CheckRet.SelectSingleNode("./ExternalGUID").InnerText
                '***************************************************************************
                'get LinkedTxn
                '***************************************************************************
                Dim nodeList As Xml.XmlNodeList
                ' SelectNodes returns every direct LinkedTxn child in document order. An empty
                ' result makes the For loop run zero times, leaving linkedTxnList as the
                ' constructor left it.
                nodeList = CheckRet.SelectNodes("./LinkedTxn")
                If nodeList IsNot Nothing Then
                    Dim pLinkedTxn As New LinkedTxn
                    For i1 = 0 To nodeList.Count - 1
                        ' A fresh LinkedTxn is needed on each pass. Reusing one instance would
                        ' make every list entry the same object, holding the last node's values.
                        pLinkedTxn = New LinkedTxn
                        Dim node1 As Xml.XmlNode
                        node1 = nodeList.Item(i1)
                        With pLinkedTxn
                            ' The six linked-transaction fields are optional and independent; a
                            ' missing element leaves that property at its default.
                            If node1.SelectSingleNode("./TxnID") IsNot Nothing Then .TxnID = node1.SelectSingleNode("./TxnID").InnerText
                            If node1.SelectSingleNode("./TxnType") IsNot Nothing Then .TxnType = node1.SelectSingleNode("./TxnType").InnerText
                            If node1.SelectSingleNode("./TxnDate") IsNot Nothing Then .TxnDate = node1.SelectSingleNode("./TxnDate").InnerText
                            If node1.SelectSingleNode("./RefNumber") IsNot Nothing Then .RefNumber = node1.SelectSingleNode("./RefNumber").InnerText
                            If node1.SelectSingleNode("./LinkType") IsNot Nothing Then .LinkType = node1.SelectSingleNode("./LinkType").InnerText
                            If node1.SelectSingleNode("./Amount") IsNot Nothing Then .Amount = node1.SelectSingleNode("./Amount").InnerText
                        End With
                        ' PARENT_IDKEY ties the linked transaction back to its check by TxnID. If
                        ' the check had no TxnID element, every child carries whatever default
                        ' TxnID held.
                        pLinkedTxn.PARENT_IDKEY = pCheck.TxnID
                        ' SeqNum is the one-based position among LinkedTxn siblings; for example,
                        ' i1 = 2 for the third element gives SeqNum 3. The count restarts for each
                        ' kind of child list.
                        pLinkedTxn.SeqNum = i1 + 1
                        pCheck.linkedTxnList.Add(pLinkedTxn)
                    Next
                End If
                '***************************************************************************
                'get ExpenseLineRet
                '***************************************************************************
                nodeList = CheckRet.SelectNodes("./ExpenseLineRet")
                ' Expense lines are gathered from direct ExpenseLineRet children only, in document
                ' order.
                If nodeList IsNot Nothing Then
                    Dim pExpenseLineRet As New ExpenseLineRet
                    For i1 = 0 To nodeList.Count - 1
                        ' As with linked transactions, a new object per line keeps the list
                        ' entries distinct.
                        pExpenseLineRet = New ExpenseLineRet
                        Dim node1 As Xml.XmlNode
                        node1 = nodeList.Item(i1)
                        With pExpenseLineRet
                            ' TxnLineID identifies the line itself; the check link comes
                            ' separately through PARENT_IDKEY below.
                            If node1.SelectSingleNode("./TxnLineID") IsNot Nothing Then .TxnLineID = node1.SelectSingleNode("./TxnLineID").InnerText
                            If node1.SelectSingleNode("./AccountRef") IsNot Nothing Then
                                If node1.SelectSingleNode("./AccountRef/ListID") IsNot Nothing Then .AccountRef_ListID = node1.SelectSingleNode("./AccountRef/ListID").InnerText
                                If node1.SelectSingleNode("./AccountRef/FullName") IsNot Nothing Then .AccountRef_FullName = node1.SelectSingleNode("./AccountRef/FullName").InnerText
                            End If
                            If node1.SelectSingleNode("./Amount") IsNot Nothing Then .Amount = node1.SelectSingleNode("./Amount").InnerText
                            If node1.SelectSingleNode("./Memo") IsNot Nothing Then .Memo = node1.SelectSingleNode("./Memo").InnerText
                            ' The customer and class references on an expense line are optional
                            ' and read only when their parent element is present.
                            If node1.SelectSingleNode("./CustomerRef") IsNot Nothing Then
                                If node1.SelectSingleNode("./CustomerRef/ListID") IsNot Nothing Then .CustomerRef_ListID = node1.SelectSingleNode("./CustomerRef/ListID").InnerText
                                If node1.SelectSingleNode("./CustomerRef/FullName") IsNot Nothing Then .CustomerRef_FullName = node1.SelectSingleNode("./CustomerRef/FullName").InnerText
                            End If
                            If node1.SelectSingleNode("./ClassRef") IsNot Nothing Then
                                If node1.SelectSingleNode("./ClassRef/ListID") IsNot Nothing Then .ClassRef_ListID = node1.SelectSingleNode("./ClassRef/ListID").InnerText
                                If node1.SelectSingleNode("./ClassRef/FullName") IsNot Nothing Then .ClassRef_FullName = node1.SelectSingleNode("./ClassRef/FullName").InnerText
                            End If
                            If node1.SelectSingleNode("./SalesTaxCodeRef") IsNot Nothing Then
                                If node1.SelectSingleNode("./SalesTaxCodeRef/ListID") IsNot Nothing Then .SalesTaxCodeRef_ListID = node1.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                                If node1.SelectSingleNode("./SalesTaxCodeRef/FullName") IsNot Nothing Then .SalesTaxCodeRef_FullName = node1.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                            End If
                            ' BillableStatus is stored as the element's text, with no mapping to
                            ' other values.
                            If node1.SelectSingleNode("./BillableStatus") IsNot Nothing Then .BillableStatus = node1.SelectSingleNode("./BillableStatus").InnerText
                            If node1.SelectSingleNode("./SalesRepRef") IsNot Nothing Then
                                If node1.SelectSingleNode("./SalesRepRef/ListID") IsNot Nothing Then .SalesRepRef_ListID = node1.SelectSingleNode("./SalesRepRef/ListID").InnerText
                                If node1.SelectSingleNode("./SalesRepRef/FullName") IsNot Nothing Then .SalesRepRef_FullName = node1.SelectSingleNode("./SalesRepRef/FullName").InnerText
                            End If
                            '***************************************************************************
                            'get CustomFields
                            '***************************************************************************
                            Dim nodeListCF As Xml.XmlNodeList
                            ' DataExtRet elements directly under this expense line become its
                            ' custom fields, taken in document order.
                            nodeListCF = node1.SelectNodes("./DataExtRet")
                            If nodeListCF IsNot Nothing Then
                                ' i3 is the zero-based position of the extension, and it alone
                                ' decides which slot is filled.
                                For i3 = 0 To nodeListCF.Count - 1
                                    Dim nodeCF As Xml.XmlNode
                                    nodeCF = nodeListCF.Item(i3)
                                    ' The Select maps position to slot: the first DataExtRet goes
                                    ' to CustomField1 and the fifteenth to CustomField15. A
                                    ' sixteenth or later extension matches no Case and is ignored.
                                    ' Slots follow document order, not extension names.
                                    Select Case i3
                                        Case 0
                                            ' The stored value is the name, a colon, then the
                                            ' value; for example, DataExtName "Color" with
                                            ' DataExtValue "Red" gives "Color:Red". Both child
                                            ' elements are needed: if either is missing, InnerText
                                            ' on Nothing throws and the whole check is dropped by
                                            ' the Catch.
                                            .CustomField1 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                        Case 1
                                            .CustomField2 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                        Case 2
                                            .CustomField3 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                        Case 3
                                            .CustomField4 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                        Case 4
                                            .CustomField5 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                        Case 5
                                            .CustomField6 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                        Case 6
                                            .CustomField7 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                        Case 7
                                            .CustomField8 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                        Case 8
                                            .CustomField9 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                        Case 9
                                            .CustomField10 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                        Case 10
                                            .CustomField11 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                        Case 11
                                            .CustomField12 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                        Case 12
                                            .CustomField13 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                        Case 13
                                            .CustomField14 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                        Case 14
                                            .CustomField15 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                    End Select
                                Next
                            End If
                        End With
                        ' The expense line is tied to its check by TxnID; SeqNum below counts only
                        ' expense lines.
                        pExpenseLineRet.PARENT_IDKEY = pCheck.TxnID
                        pExpenseLineRet.SeqNum = i1 + 1
                        ' The line is added after its custom fields are filled, so list entries
                        ' are always complete.
                        pCheck.expenseLineRetList.Add(pExpenseLineRet)
                    Next
                End If
                '***************************************************************************
                'get ItemLineRet 
                '***************************************************************************
                nodeList = CheckRet.SelectNodes("./ItemLineRet")
                ' These are item lines that sit directly under the check. Lines inside an item
                ' group are direct children of the group element, so "./ItemLineRet" here does not
                ' return them.
                If nodeList IsNot Nothing Then
                    Dim pItemLineRet As New ItemLineRet
                    For i1 = 0 To nodeList.Count - 1
                        pItemLineRet = New ItemLineRet
                        Dim node1 As Xml.XmlNode
                        node1 = nodeList.Item(i1)
                        With pItemLineRet
                            ' Each field is optional; missing ones keep the ItemLineRet defaults.
                            If node1.SelectSingleNode("./TxnLineID") IsNot Nothing Then .TxnLineID = node1.SelectSingleNode("./TxnLineID").InnerText
                            If node1.SelectSingleNode("./ItemRef") IsNot Nothing Then
                                If node1.SelectSingleNode("./ItemRef/ListID") IsNot Nothing Then .ItemRef_ListID = node1.SelectSingleNode("./ItemRef/ListID").InnerText
                                If node1.SelectSingleNode("./ItemRef/FullName") IsNot Nothing Then .ItemRef_FullName = node1.SelectSingleNode("./ItemRef/FullName").InnerText
                            End If
                            If node1.SelectSingleNode("./SalesRepRef") IsNot Nothing Then
                                If node1.SelectSingleNode("./SalesRepRef/ListID") IsNot Nothing Then .SalesRepRef_ListID = node1.SelectSingleNode("./SalesRepRef/ListID").InnerText
                                If node1.SelectSingleNode("./SalesRepRef/FullName") IsNot Nothing Then .SalesRepRef_FullName = node1.SelectSingleNode("./SalesRepRef/FullName").InnerText
                            End If
                            ' The InventorySiteRef element maps to properties named InvSiteRef_;
                            ' the XML and property names differ, so searching for one will not
                            ' find the other.
                            If node1.SelectSingleNode("./InventorySiteRef") IsNot Nothing Then
                                If node1.SelectSingleNode("./InventorySiteRef/ListID") IsNot Nothing Then .InvSiteRef_ListID = node1.SelectSingleNode("./InventorySiteRef/ListID").InnerText
                                If node1.SelectSingleNode("./InventorySiteRef/FullName") IsNot Nothing Then .InvSiteRef_FullName = node1.SelectSingleNode("./InventorySiteRef/FullName").InnerText
                            End If
                            ' In the same way, InventorySiteLocationRef maps to the InvSiteLocRef_
                            ' properties.
                            If node1.SelectSingleNode("./InventorySiteLocationRef") IsNot Nothing Then
                                If node1.SelectSingleNode("./InventorySiteLocationRef/ListID") IsNot Nothing Then .InvSiteLocRef_ListID = node1.SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText
                                If node1.SelectSingleNode("./InventorySiteLocationRef/FullName") IsNot Nothing Then .InvSiteLocRef_FullName = node1.SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText
                            End If
                            ' SerialNumber and LotNumber are read independently, and both may be
                            ' set if both elements appear.
                            If node1.SelectSingleNode("./SerialNumber") IsNot Nothing Then .SerialNumber = node1.SelectSingleNode("./SerialNumber").InnerText
                            If node1.SelectSingleNode("./LotNumber") IsNot Nothing Then .LotNumber = node1.SelectSingleNode("./LotNumber").InnerText
                            If node1.SelectSingleNode("./Desc") IsNot Nothing Then .Desc = node1.SelectSingleNode("./Desc").InnerText
                            ' Quantity, UnitOfMeasure, Cost and Amount are taken as given; Amount
                            ' is not recomputed from Quantity and Cost.
                            If node1.SelectSingleNode("./Quantity") IsNot Nothing Then .Quantity = node1.SelectSingleNode("./Quantity").InnerText
                            If node1.SelectSingleNode("./UnitOfMeasure") IsNot Nothing Then .UnitOfMeasure = node1.SelectSingleNode("./UnitOfMeasure").InnerText
                            If node1.SelectSingleNode("./Cost") IsNot Nothing Then .Cost = node1.SelectSingleNode("./Cost").InnerText
                            If node1.SelectSingleNode("./Amount") IsNot Nothing Then .Amount = node1.SelectSingleNode("./Amount").InnerText
                            If node1.SelectSingleNode("./CustomerRef") IsNot Nothing Then
                                If node1.SelectSingleNode("./CustomerRef/ListID") IsNot Nothing Then .CustomerRef_ListID = node1.SelectSingleNode("./CustomerRef/ListID").InnerText
                                If node1.SelectSingleNode("./CustomerRef/FullName") IsNot Nothing Then .CustomerRef_FullName = node1.SelectSingleNode("./CustomerRef/FullName").InnerText
                            End If
                            If node1.SelectSingleNode("./ClassRef") IsNot Nothing Then
                                If node1.SelectSingleNode("./ClassRef/ListID") IsNot Nothing Then .ClassRef_ListID = node1.SelectSingleNode("./ClassRef/ListID").InnerText
                                If node1.SelectSingleNode("./ClassRef/FullName") IsNot Nothing Then .ClassRef_FullName = node1.SelectSingleNode("./ClassRef/FullName").InnerText
                            End If
                            If node1.SelectSingleNode("./SalesTaxCodeRef") IsNot Nothing Then
                                If node1.SelectSingleNode("./SalesTaxCodeRef/ListID") IsNot Nothing Then .SalesTaxCodeRef_ListID = node1.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                                If node1.SelectSingleNode("./SalesTaxCodeRef/FullName") IsNot Nothing Then .SalesTaxCodeRef_FullName = node1.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                            End If
                            If node1.SelectSingleNode("./BillableStatus") IsNot Nothing Then .BillableStatus = node1.SelectSingleNode("./BillableStatus").InnerText
                            ' LinkToTxnTxnID and LinkToTxnTxnLineID map to LinkedTxnID and
                            ' LinkedTxnLineID, another place where XML and property names differ.
                            If node1.SelectSingleNode("./LinkToTxnTxnID") IsNot Nothing Then .LinkedTxnID = node1.SelectSingleNode("./LinkToTxnTxnID").InnerText
                            If node1.SelectSingleNode("./LinkToTxnTxnLineID") IsNot Nothing Then .LinkedTxnLineID = node1.SelectSingleNode("./LinkToTxnTxnLineID").InnerText
                            '***************************************************************************
                            'get CustomFields
                            '***************************************************************************
                            Dim nodeListCF As Xml.XmlNodeList
                            ' Custom fields for ungrouped item lines follow the same fifteen-slot,
                            ' position-based rule as expense lines.
                            nodeListCF = node1.SelectNodes("./DataExtRet")
                            If nodeListCF IsNot Nothing Then
                                For i3 = 0 To nodeListCF.Count - 1
                                    Dim nodeCF As Xml.XmlNode
                                    nodeCF = nodeListCF.Item(i3)
                                    ' Slot choice depends only on the extension's position within
                                    ' this line, so two lines can hold different extensions in the
                                    ' same slot.
                                    Select Case i3
                                        Case 0
                                            ' The same "name:value" format applies, and a
                                            ' DataExtRet missing either child drops the whole
                                            ' check.
                                            .CustomField1 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                        Case 1
                                            .CustomField2 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                        Case 2
                                            .CustomField3 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                        Case 3
                                            .CustomField4 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                        Case 4
                                            .CustomField5 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                        Case 5
                                            .CustomField6 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                        Case 6
                                            .CustomField7 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                        Case 7
                                            .CustomField8 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                        Case 8
                                            .CustomField9 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                        Case 9
                                            .CustomField10 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                        Case 10
                                            .CustomField11 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                        Case 11
                                            .CustomField12 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                        Case 12
                                            .CustomField13 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                        Case 13
                                            .CustomField14 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                        Case 14
                                            .CustomField15 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                    End Select
                                Next
                            End If
                        End With
                        ' The key and sequence are set after the With block, so the line's own
                        ' fields are final before it is linked.
                        pItemLineRet.PARENT_IDKEY = pCheck.TxnID
                        ' SeqNum counts only ungrouped item lines; nested group lines are numbered
                        ' separately within each group.
                        pItemLineRet.SeqNum = i1 + 1
                        ' This list receives only item lines found directly under the check, never
                        ' those inside groups.
                        pCheck.itemLineRetList.Add(pItemLineRet)
                    Next
                End If
                '***************************************************************************
                'get ItemGroupRET
                '***************************************************************************
                nodeList = CheckRet.SelectNodes("./ItemGroupLineRet")
                ' Each ItemGroupLineRet element becomes one ItemGroupLineRet object. It holds its
                ' own summary fields, custom fields, and a nested list of ItemLineRet built from
                ' the group's child lines.
                If nodeList IsNot Nothing Then
                    Dim pItemGroupLineRet As New ItemGroupLineRet
                    For i1 = 0 To nodeList.Count - 1
                        ' A fresh group object on each pass also gives each group its own,
                        ' separate itemLineRetList.
                        pItemGroupLineRet = New ItemGroupLineRet
                        Dim nodeLIG As Xml.XmlNode
                        nodeLIG = nodeList.Item(i1)
                        With pItemGroupLineRet
                            ' The group's TxnLineID is read first because the nested lines below
                            ' copy it into GroupPARENT_IDKEY; if the element is missing, they
                            ' receive the default value.
                            If nodeLIG.SelectSingleNode("./TxnLineID") IsNot Nothing Then .TxnLineID = nodeLIG.SelectSingleNode("./TxnLineID").InnerText
                            If nodeLIG.SelectSingleNode("./ItemGroupRef") IsNot Nothing Then
                                If nodeLIG.SelectSingleNode("./ItemGroupRef/ListID") IsNot Nothing Then .ItemGroupRef_ListID = nodeLIG.SelectSingleNode("./ItemGroupRef/ListID").InnerText
                                If nodeLIG.SelectSingleNode("./ItemGroupRef/FullName") IsNot Nothing Then .ItemGroupRef_FullName = nodeLIG.SelectSingleNode("./ItemGroupRef/FullName").InnerText
                            End If
                            If nodeLIG.SelectSingleNode("./Desc") IsNot Nothing Then .Desc = nodeLIG.SelectSingleNode("./Desc").InnerText
                            If nodeLIG.SelectSingleNode("./Quantity") IsNot Nothing Then .Quantity = nodeLIG.SelectSingleNode("./Quantity").InnerText
                            If nodeLIG.SelectSingleNode("./UnitOfMeasure") IsNot Nothing Then .UnitOfMeasure = nodeLIG.SelectSingleNode("./UnitOfMeasure").InnerText
                            ' TotalAmount is taken from the XML as is and is not summed from the
                            ' nested lines.
                            If nodeLIG.SelectSingleNode("./TotalAmount") IsNot Nothing Then .TotalAmount = nodeLIG.SelectSingleNode("./TotalAmount").InnerText
                            '***************************************************************************
                            'get CustomFields
                            '***************************************************************************
                            Dim nodeListCF As Xml.XmlNodeList
                            ' These are the group's own extensions, kept apart from any on its
                            ' nested lines, which are read further below.
                            nodeListCF = nodeLIG.SelectNodes("./DataExtRet")
                            If nodeListCF IsNot Nothing Then
                                For i3 = 0 To nodeListCF.Count - 1
                                    Dim nodeCF As Xml.XmlNode
                                    nodeCF = nodeListCF.Item(i3)
                                    ' Same mapping as the other line types: positions 0 through 14
                                    ' fill CustomField1 through CustomField15, and later
                                    ' extensions are ignored.
                                    Select Case i3
                                        Case 0
                                            ' Again name, colon, value; a DataExtRet missing
                                            ' either child sends control to the Catch.
                                            .CustomField1 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                        Case 1
                                            .CustomField2 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                        Case 2
                                            .CustomField3 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                        Case 3
                                            .CustomField4 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                        Case 4
                                            .CustomField5 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                        Case 5
                                            .CustomField6 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                        Case 6
                                            .CustomField7 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                        Case 7
                                            .CustomField8 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                        Case 8
                                            .CustomField9 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                        Case 9
                                            .CustomField10 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                        Case 10
                                            .CustomField11 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                        Case 11
                                            .CustomField12 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                        Case 12
                                            .CustomField13 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                        Case 13
                                            .CustomField14 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                        Case 14
                                            .CustomField15 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                    End Select
                                Next
                            End If
                        End With
                        ' The group is tied to the check by TxnID. Its SeqNum counts groups only,
                        ' apart from the numbering of ungrouped item lines.
                        pItemGroupLineRet.PARENT_IDKEY = pCheck.TxnID
                        pItemGroupLineRet.SeqNum = i1 + 1
                        Dim nodeListLINES As Xml.XmlNodeList
                        ' The relative path picks up only the ItemLineRet children of this group
                        ' element, so each nested line belongs to exactly one group.
                        nodeListLINES = nodeLIG.SelectNodes("./ItemLineRet")
                        If nodeListLINES IsNot Nothing Then
                            Dim pItemLineRet As New ItemLineRet
                            ' i2 restarts at zero for every group, so nested sequence numbers are
                            ' local to their group.
                            For i2 = 0 To nodeListLINES.Count - 1
                                Dim nodeL As Xml.XmlNode
                                nodeL = nodeListLINES.Item(i2)
                                ' A new instance per nested line keeps the entries in the group's
                                ' list distinct.
                                pItemLineRet = New ItemLineRet
                                With pItemLineRet
                                    ' This field mapping repeats the one used for ungrouped item
                                    ' lines; a change to one block needs the same change in the
                                    ' other to keep both kinds of lines consistent.
                                    If nodeL.SelectSingleNode("./TxnLineID") IsNot Nothing Then .TxnLineID = nodeL.SelectSingleNode("./TxnLineID").InnerText
                                    If nodeL.SelectSingleNode("./ItemRef") IsNot Nothing Then
                                        If nodeL.SelectSingleNode("./ItemRef/ListID") IsNot Nothing Then .ItemRef_ListID = nodeL.SelectSingleNode("./ItemRef/ListID").InnerText
                                        If nodeL.SelectSingleNode("./ItemRef/FullName") IsNot Nothing Then .ItemRef_FullName = nodeL.SelectSingleNode("./ItemRef/FullName").InnerText
                                    End If
                                    If nodeL.SelectSingleNode("./SalesRepRef") IsNot Nothing Then
                                        If nodeL.SelectSingleNode("./SalesRepRef/ListID") IsNot Nothing Then .SalesRepRef_ListID = nodeL.SelectSingleNode("./SalesRepRef/ListID").InnerText
                                        If nodeL.SelectSingleNode("./SalesRepRef/FullName") IsNot Nothing Then .SalesRepRef_FullName = nodeL.SelectSingleNode("./SalesRepRef/FullName").InnerText
                                    End If
                                    If nodeL.SelectSingleNode("./InventorySiteRef") IsNot Nothing Then
                                        If nodeL.SelectSingleNode("./InventorySiteRef/ListID") IsNot Nothing Then .InvSiteRef_ListID = nodeL.SelectSingleNode("./InventorySiteRef/ListID").InnerText
                                        If nodeL.SelectSingleNode("./InventorySiteRef/FullName") IsNot Nothing Then .InvSiteRef_FullName = nodeL.SelectSingleNode("./InventorySiteRef/FullName").InnerText
                                    End If
                                    If nodeL.SelectSingleNode("./InventorySiteLocationRef") IsNot Nothing Then
                                        If nodeL.SelectSingleNode("./InventorySiteLocationRef/ListID") IsNot Nothing Then .InvSiteLocRef_ListID = nodeL.SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText
                                        If nodeL.SelectSingleNode("./InventorySiteLocationRef/FullName") IsNot Nothing Then .InvSiteLocRef_FullName = nodeL.SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText
                                    End If
                                    If nodeL.SelectSingleNode("./SerialNumber") IsNot Nothing Then .SerialNumber = nodeL.SelectSingleNode("./SerialNumber").InnerText
                                    If nodeL.SelectSingleNode("./LotNumber") IsNot Nothing Then .LotNumber = nodeL.SelectSingleNode("./LotNumber").InnerText
                                    If nodeL.SelectSingleNode("./Desc") IsNot Nothing Then .Desc = nodeL.SelectSingleNode("./Desc").InnerText
                                    If nodeL.SelectSingleNode("./Quantity") IsNot Nothing Then .Quantity = nodeL.SelectSingleNode("./Quantity").InnerText
                                    If nodeL.SelectSingleNode("./UnitOfMeasure") IsNot Nothing Then .UnitOfMeasure = nodeL.SelectSingleNode("./UnitOfMeasure").InnerText
                                    If nodeL.SelectSingleNode("./Cost") IsNot Nothing Then .Cost = nodeL.SelectSingleNode("./Cost").InnerText
                                    If nodeL.SelectSingleNode("./Amount") IsNot Nothing Then .Amount = nodeL.SelectSingleNode("./Amount").InnerText
                                    If nodeL.SelectSingleNode("./CustomerRef") IsNot Nothing Then
                                        If nodeL.SelectSingleNode("./CustomerRef/ListID") IsNot Nothing Then .CustomerRef_ListID = nodeL.SelectSingleNode("./CustomerRef/ListID").InnerText
                                        If nodeL.SelectSingleNode("./CustomerRef/FullName") IsNot Nothing Then .CustomerRef_FullName = nodeL.SelectSingleNode("./CustomerRef/FullName").InnerText
                                    End If
                                    If nodeL.SelectSingleNode("./ClassRef") IsNot Nothing Then
                                        If nodeL.SelectSingleNode("./ClassRef/ListID") IsNot Nothing Then .ClassRef_ListID = nodeL.SelectSingleNode("./ClassRef/ListID").InnerText
                                        If nodeL.SelectSingleNode("./ClassRef/FullName") IsNot Nothing Then .ClassRef_FullName = nodeL.SelectSingleNode("./ClassRef/FullName").InnerText
                                    End If
                                    If nodeL.SelectSingleNode("./SalesTaxCodeRef") IsNot Nothing Then
                                        If nodeL.SelectSingleNode("./SalesTaxCodeRef/ListID") IsNot Nothing Then .SalesTaxCodeRef_ListID = nodeL.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                                        If nodeL.SelectSingleNode("./SalesTaxCodeRef/FullName") IsNot Nothing Then .SalesTaxCodeRef_FullName = nodeL.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                                    End If
                                    If nodeL.SelectSingleNode("./BillableStatus") IsNot Nothing Then .BillableStatus = nodeL.SelectSingleNode("./BillableStatus").InnerText
                                    ' The nested lines keep the same renaming of the LinkToTxn
                                    ' elements as the top-level lines.
                                    If nodeL.SelectSingleNode("./LinkToTxnTxnID") IsNot Nothing Then .LinkedTxnID = nodeL.SelectSingleNode("./LinkToTxnTxnID").InnerText
                                    If nodeL.SelectSingleNode("./LinkToTxnTxnLineID") IsNot Nothing Then .LinkedTxnLineID = nodeL.SelectSingleNode("./LinkToTxnTxnLineID").InnerText
                                    '***************************************************************************
                                    'get CustomFields
                                    '***************************************************************************
                                    Dim nodeListCF As Xml.XmlNodeList
                                    ' Extensions of a nested line are read from that line's own
                                    ' DataExtRet children, not from the group's.
                                    nodeListCF = nodeL.SelectNodes("./DataExtRet")
                                    If nodeListCF IsNot Nothing Then
                                        For i3 = 0 To nodeListCF.Count - 1
                                            Dim nodeCF As Xml.XmlNode
                                            nodeCF = nodeListCF.Item(i3)
                                            ' The same fifteen-slot position rule applies to
                                            ' nested lines.
                                            Select Case i3
                                                Case 0
                                                    ' Same "name:value" format; a missing name or value
                                                    ' element drops the whole check.
                                                    .CustomField1 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                                Case 1
                                                    .CustomField2 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                                Case 2
                                                    .CustomField3 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                                Case 3
                                                    .CustomField4 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                                Case 4
                                                    .CustomField5 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                                Case 5
                                                    .CustomField6 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                                Case 6
                                                    .CustomField7 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                                Case 7
                                                    .CustomField8 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                                Case 8
                                                    .CustomField9 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                                Case 9
                                                    .CustomField10 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                                Case 10
                                                    .CustomField11 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                                Case 11
                                                    .CustomField12 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                                Case 12
                                                    .CustomField13 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                                Case 13
                                                    .CustomField14 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                                Case 14
                                                    .CustomField15 = nodeCF.SelectSingleNode("./DataExtName").InnerText & ":" & nodeCF.SelectSingleNode("./DataExtValue").InnerText
                                            End Select
                                        Next
                                    End If
                                End With
                                ' A nested line carries two keys: PARENT_IDKEY, the check's TxnID,
                                ' and GroupPARENT_IDKEY, the group's TxnLineID, so it can be
                                ' matched to both its check and its group.
                                pItemLineRet.PARENT_IDKEY = pCheck.TxnID
                                pItemLineRet.GroupPARENT_IDKEY = pItemGroupLineRet.TxnLineID
                                ' SeqNum is the position within the group; for example, the second
                                ' line of any group gets 2. It identifies a line only together
                                ' with GroupPARENT_IDKEY.
                                pItemLineRet.SeqNum = i2 + 1
                                ' Nested lines go into the group's own list, never into
                                ' pCheck.itemLineRetList.
                                pItemGroupLineRet.itemLineRetList.Add(pItemLineRet)
                            Next
                        End If
                        ' The group is added only after all its nested lines are attached, so no
                        ' partly filled group is ever visible in the list.
                        pCheck.itemGroupLineRetList.Add(pItemGroupLineRet)
                    Next
                End If

            End With
            ' The Check is added only after every section has been parsed without an exception, so
            ' the caller's list receives either a complete check or nothing.
            _checkList.Add(pCheck)
        Catch ex As Exception
            ' Only the exception message is passed to the log, together with gError and gAppName;
            ' the stack trace is not included.
            glog.LogEntry(gError, ex.Message, gAppName, False)
            ' NewError receives TableNameQB, the method name and the message. The exception is
            ' handled here and not rethrown, so the caller goes on normally and can tell that a
            ' check was skipped only because _checkList did not grow.
            NewError(TableNameQB, "WalkCheckRet", ex.Message, "", Nothing)

        End Try
    End Sub
#End Region

End Class
