' Turns one CreditCardChargeRet XML element into a CreditCardCharge object and appends it to a
' list the caller passes in. The charge carries its expense lines, its item lines and its item
' group lines, and each group holds its own nested item lines. Scalar fields and the
' ListID/FullName pairs of reference elements are copied as raw InnerText, and only when the child
' element exists. Each child line is linked to the charge through PARENT_IDKEY, taken from the
' charge's TxnID, and gets a 1-based SeqNum in document order; grouped item lines also carry the
' group's TxnLineID. Up to fifteen DataExtRet entries per line are flattened into CustomField1 to
' CustomField15 as Name:Value strings, and any exception is logged and reported while the charge
' is left out of the list.
Imports System.Data.OleDb
Imports System.Xml
Imports MySql.Data.MySqlClient

Partial Public Class CreditCardCharges

    ''' <summary>
    ''' Reads a single CreditCardChargeRet element and returns nothing. List(Of T) is a reference
    ''' type, so even though it is passed ByVal the caller sees the new charge appended in place.
    ''' Success shows only as one more entry in that list; failure shows as no entry plus a logged
    ''' error.
    ''' </summary>
    Private Sub WalkCreditCardChargeRet(ByVal CreditCardChargeRet As XmlNode, ByVal _creditCardChargeList As List(Of CreditCardCharge))
        ' Every step below sits inside one Try. A failure anywhere, including deep inside a nested
        ' line, abandons the whole charge rather than adding a partly filled one.
        Try
            ' The shared cancel flag is checked once per call, before any object is built. When it
            ' is set, the charge is skipped silently and the list is left unchanged. Setting the
            ' flag while this method is already running does not stop it midway, because nothing
            ' below looks at it again.
            If (gCancel = True) Then Exit Sub
            ' A missing element is treated as nothing to do: no charge is created and no error is
            ' logged.
            If (CreditCardChargeRet Is Nothing) Then Exit Sub


            ' The charge is assembled completely before it is added to the list at the end. Any
            ' property whose element is absent keeps whatever value a new CreditCardCharge starts
            ' with.
            Dim v As New CreditCardCharge

            ' Inside this With block a leading dot refers to the charge v. Each field takes the
            ' raw InnerText string only when its child element exists, with no trimming or parsing
            ' here. For a reference element such as AccountRef, ListID and FullName are checked
            ' separately, so either can be present alone. TxnID is read here, before the line
            ' loops, and that order matters because every child line copies v.TxnID into its
            ' PARENT_IDKEY.
            With v
                'TxnID
                If (CreditCardChargeRet.SelectSingleNode("./TxnID") IsNot Nothing) Then .TxnID = CreditCardChargeRet.SelectSingleNode("./TxnID").InnerText
                'TimeCreated
                If (CreditCardChargeRet.SelectSingleNode("./TimeCreated") IsNot Nothing) Then .TimeCreated = CreditCardChargeRet.SelectSingleNode("./TimeCreated").InnerText
                'TimeModified
                If (CreditCardChargeRet.SelectSingleNode("./TimeModified") IsNot Nothing) Then .TimeModified = CreditCardChargeRet.SelectSingleNode("./TimeModified").InnerText
                'EditSequence
                If (CreditCardChargeRet.SelectSingleNode("./EditSequence") IsNot Nothing) Then .EditSequence = CreditCardChargeRet.SelectSingleNode("./EditSequence").InnerText
                'TxnNumber
                If (CreditCardChargeRet.SelectSingleNode("./TxnNumber") IsNot Nothing) Then .TxnNumber = CreditCardChargeRet.SelectSingleNode("./TxnNumber").InnerText
                'AccountRef
                If (CreditCardChargeRet.SelectSingleNode("./AccountRef") IsNot Nothing) Then
                    'AccountRef
                    If (CreditCardChargeRet.SelectSingleNode("./AccountRef/ListID") IsNot Nothing) Then .AccountRef_ListID = CreditCardChargeRet.SelectSingleNode("./AccountRef/ListID").InnerText
                    'AccountRef
                    If (CreditCardChargeRet.SelectSingleNode("./AccountRef/FullName") IsNot Nothing) Then .AccountRef_FullName = CreditCardChargeRet.SelectSingleNode("./AccountRef/FullName").InnerText
                End If
                'PayeeEntityRef
                If (CreditCardChargeRet.SelectSingleNode("./PayeeEntityRef") IsNot Nothing) Then
                    'PayeeEntityRef
                    If (CreditCardChargeRet.SelectSingleNode("./PayeeEntityRef/ListID") IsNot Nothing) Then .PayeeEntityRef_ListID = CreditCardChargeRet.SelectSingleNode("./PayeeEntityRef/ListID").InnerText
                    'PayeeEntityRef
                    If (CreditCardChargeRet.SelectSingleNode("./PayeeEntityRef/FullName") IsNot Nothing) Then .PayeeEntityRef_FullName = CreditCardChargeRet.SelectSingleNode("./PayeeEntityRef/FullName").InnerText
                End If
                'TxnDate
                If (CreditCardChargeRet.SelectSingleNode("./TxnDate") IsNot Nothing) Then .TxnDate = CreditCardChargeRet.SelectSingleNode("./TxnDate").InnerText
                'Amount
                If (CreditCardChargeRet.SelectSingleNode("./Amount") IsNot Nothing) Then .Amount = CreditCardChargeRet.SelectSingleNode("./Amount").InnerText
                'CurrencyRef
                If (CreditCardChargeRet.SelectSingleNode("./CurrencyRef") IsNot Nothing) Then
                    'CurrencyRef
                    If (CreditCardChargeRet.SelectSingleNode("./CurrencyRef/ListID") IsNot Nothing) Then .CurrencyRef_ListID = CreditCardChargeRet.SelectSingleNode("./CurrencyRef/ListID").InnerText
                    'CurrencyRef
                    If (CreditCardChargeRet.SelectSingleNode("./CurrencyRef/FullName") IsNot Nothing) Then .CurrencyRef_FullName = CreditCardChargeRet.SelectSingleNode("./CurrencyRef/FullName").InnerText
                End If
                'ExchangeRate
                If (CreditCardChargeRet.SelectSingleNode("./ExchangeRate") IsNot Nothing) Then .ExchangeRate = CreditCardChargeRet.SelectSingleNode("./ExchangeRate").InnerText
                'AmountInHomeCurrency
                If (CreditCardChargeRet.SelectSingleNode("./AmountInHomeCurrency") IsNot Nothing) Then .AmountInHomeCurrency = CreditCardChargeRet.SelectSingleNode("./AmountInHomeCurrency").InnerText
                'RefNumber
                If (CreditCardChargeRet.SelectSingleNode("./RefNumber") IsNot Nothing) Then .RefNumber = CreditCardChargeRet.SelectSingleNode("./RefNumber").InnerText
                'Memo
                If (CreditCardChargeRet.SelectSingleNode("./Memo") IsNot Nothing) Then .Memo = CreditCardChargeRet.SelectSingleNode("./Memo").InnerText
                'IsTaxIncluded
                If (CreditCardChargeRet.SelectSingleNode("./IsTaxIncluded") IsNot Nothing) Then .IsTaxIncluded = CreditCardChargeRet.SelectSingleNode("./IsTaxIncluded").InnerText
                'SalesTaxCodeRef
                If (CreditCardChargeRet.SelectSingleNode("./SalesTaxCodeRef") IsNot Nothing) Then
                    'SalesTaxCodeRef
                    If (CreditCardChargeRet.SelectSingleNode("./SalesTaxCodeRef/ListID") IsNot Nothing) Then .SalesTaxCodeRef_ListID = CreditCardChargeRet.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                    'SalesTaxCodeRef
                    If (CreditCardChargeRet.SelectSingleNode("./SalesTaxCodeRef/FullName") IsNot Nothing) Then .SalesTaxCodeRef_FullName = CreditCardChargeRet.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                End If
                'ExternalGUID
                If (CreditCardChargeRet.SelectSingleNode("./ExternalGUID") IsNot Nothing) Then .ExternalGUID = CreditCardChargeRet.SelectSingleNode("./ExternalGUID").InnerText
                'ExpenseLineRet
                Dim NodeList1 As XmlNodeList = CreditCardChargeRet.SelectNodes("./ExpenseLineRet")
                ' SelectNodes with a ./ path matches only the direct ExpenseLineRet children of
                ' this charge, in document order. When there are none, the list is empty, the loop
                ' runs zero times and expenseLineRetList receives nothing.
                If (NodeList1 IsNot Nothing) Then
                    ' The loop counter also supplies each expense line's SeqNum, as the index plus
                    ' one.
                    Dim i1 As Integer = 0
                    Dim s1 As New ExpenseLineRet
                    ' A For from 0 to Count - 1 makes no passes when Count is 0, since the end
                    ' bound -1 is below the start.
                    For i1 = 0 To NodeList1.Count - 1
                        ' A fresh object is needed on every pass because the list stores
                        ' references. Reusing one instance would make every entry in
                        ' expenseLineRetList the same object, holding the last line's values.
                        s1 = New ExpenseLineRet
                        ' Item(i1) walks the nodes in the order they appear in the XML, which
                        ' fixes the SeqNum each line receives.
                        Dim oNode As XmlNode = NodeList1.Item(i1)
                        ' Leading dots below refer to this expense line. Every child path is
                        ' relative to oNode rather than the charge, so a line's AccountRef or Memo
                        ' never picks up the charge-level element of the same name.
                        With s1
                            'TxnLineID
                            If (oNode.SelectSingleNode("./TxnLineID") IsNot Nothing) Then .TxnLineID = oNode.SelectSingleNode("./TxnLineID").InnerText
                            'AccountRef
                            If (oNode.SelectSingleNode("./AccountRef") IsNot Nothing) Then
                                'AccountRef
                                If (oNode.SelectSingleNode("./AccountRef/ListID") IsNot Nothing) Then .AccountRef_ListID = oNode.SelectSingleNode("./AccountRef/ListID").InnerText
                                'AccountRef
                                If (oNode.SelectSingleNode("./AccountRef/FullName") IsNot Nothing) Then .AccountRef_FullName = oNode.SelectSingleNode("./AccountRef/FullName").InnerText
                            End If
                            'Amount
                            If (oNode.SelectSingleNode("./Amount") IsNot Nothing) Then .Amount = oNode.SelectSingleNode("./Amount").InnerText
                            'Memo
                            If (oNode.SelectSingleNode("./Memo") IsNot Nothing) Then .Memo = oNode.SelectSingleNode("./Memo").InnerText
                            'CustomerRef
                            If (oNode.SelectSingleNode("./CustomerRef") IsNot Nothing) Then
                                'CustomerRef
                                If (oNode.SelectSingleNode("./CustomerRef/ListID") IsNot Nothing) Then .CustomerRef_ListID = oNode.SelectSingleNode("./CustomerRef/ListID").InnerText
                                'CustomerRef
                                If (oNode.SelectSingleNode("./CustomerRef/FullName") IsNot Nothing) Then .CustomerRef_FullName = oNode.SelectSingleNode("./CustomerRef/FullName").InnerText
                            End If
                            'ClassRef
                            If (oNode.SelectSingleNode("./ClassRef") IsNot Nothing) Then
                                'ClassRef
                                If (oNode.SelectSingleNode("./ClassRef/ListID") IsNot Nothing) Then .ClassRef_ListID = oNode.SelectSingleNode("./ClassRef/ListID").InnerText
                                'ClassRef
                                If (oNode.SelectSingleNode("./ClassRef/FullName") IsNot Nothing) Then .ClassRef_FullName = oNode.SelectSingleNode("./ClassRef/FullName").InnerText
                            End If
                            'SalesTaxCodeRef
                            If (oNode.SelectSingleNode("./SalesTaxCodeRef") IsNot Nothing) Then
                                'SalesTaxCodeRef
                                If (oNode.SelectSingleNode("./SalesTaxCodeRef/ListID") IsNot Nothing) Then .SalesTaxCodeRef_ListID = oNode.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                                'SalesTaxCodeRef
                                If (oNode.SelectSingleNode("./SalesTaxCodeRef/FullName") IsNot Nothing) Then .SalesTaxCodeRef_FullName = oNode.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                            End If
                            'BillableStatus
                            If (oNode.SelectSingleNode("./BillableStatus") IsNot Nothing) Then .BillableStatus = oNode.SelectSingleNode("./BillableStatus").InnerText
                            'SalesRepRef
                            If (oNode.SelectSingleNode("./SalesRepRef") IsNot Nothing) Then
                                'SalesRepRef
                                If (oNode.SelectSingleNode("./SalesRepRef/ListID") IsNot Nothing) Then .SalesRepRef_ListID = oNode.SelectSingleNode("./SalesRepRef/ListID").InnerText
                                'SalesRepRef
                                If (oNode.SelectSingleNode("./SalesRepRef/FullName") IsNot Nothing) Then .SalesRepRef_FullName = oNode.SelectSingleNode("./SalesRepRef/FullName").InnerText
                            End If
                            'DataExtRet
                            Dim NodeList As XmlNodeList = oNode.SelectNodes("./DataExtRet")
                            ' Only this line's own DataExtRet children are read. Up to fifteen of
                            ' them are kept, as the Select Case below sets out.
                            If (NodeList IsNot Nothing) Then
                                ' This index is the position among the DataExtRet siblings,
                                ' starting at 0, and it alone decides which CustomField receives
                                ' the entry.
                                Dim i As Integer = 0
                                For i = 0 To NodeList.Count - 1
                                    Dim oNode1 As XmlNode = NodeList.Item(i)
                                    ' The slot is chosen by position, not by DataExtName: the
                                    ' first DataExtRet goes to CustomField1, the second to
                                    ' CustomField2, and so on. Indexes 15 and above match no Case,
                                    ' so a sixteenth or later entry is read but discarded without
                                    ' notice.
                                    Select Case i
                                        ' Each slot stores the name and the value joined by a
                                        ' colon; for example, DataExtName Color with DataExtValue
                                        ' Blue becomes Color:Blue. Both child elements are
                                        ' dereferenced without a check. A DataExtRet lacking
                                        ' either one therefore raises NullReferenceException,
                                        ' which the outer Catch logs, and the whole charge is
                                        ' dropped.
                                        Case 0
                                            'DataExtName
                                            s1.CustomField1 = oNode1.SelectSingleNode("./DataExtName").InnerText + ":" + oNode1.SelectSingleNode("./DataExtValue").InnerText
                                        ' Slots fill in order with no gaps. A line with two
                                        ' DataExtRet entries sets CustomField1 and CustomField2
                                        ' and leaves CustomField3 to CustomField15 at their
                                        ' defaults.
                                        Case 1
                                            'DataExtName
                                            s1.CustomField2 = oNode1.SelectSingleNode("./DataExtName").InnerText + ":" + oNode1.SelectSingleNode("./DataExtValue").InnerText
                                        Case 2
                                            'DataExtName
                                            s1.CustomField3 = oNode1.SelectSingleNode("./DataExtName").InnerText + ":" + oNode1.SelectSingleNode("./DataExtValue").InnerText
                                        Case 3
                                            'DataExtName
                                            s1.CustomField4 = oNode1.SelectSingleNode("./DataExtName").InnerText + ":" + oNode1.SelectSingleNode("./DataExtValue").InnerText
                                        Case 4
                                            'DataExtName
                                            s1.CustomField5 = oNode1.SelectSingleNode("./DataExtName").InnerText + ":" + oNode1.SelectSingleNode("./DataExtValue").InnerText
                                        Case 5
                                            'DataExtName
                                            s1.CustomField6 = oNode1.SelectSingleNode("./DataExtName").InnerText + ":" + oNode1.SelectSingleNode("./DataExtValue").InnerText
                                        Case 6
                                            'DataExtName
                                            s1.CustomField7 = oNode1.SelectSingleNode("./DataExtName").InnerText + ":" + oNode1.SelectSingleNode("./DataExtValue").InnerText
                                        Case 7
                                            'DataExtName
                                            s1.CustomField8 = oNode1.SelectSingleNode("./DataExtName").InnerText + ":" + oNode1.SelectSingleNode("./DataExtValue").InnerText
                                        Case 8
                                            'DataExtName
                                            s1.CustomField9 = oNode1.SelectSingleNode("./DataExtName").InnerText + ":" + oNode1.SelectSingleNode("./DataExtValue").InnerText
                                        Case 9
                                            'DataExtName
                                            s1.CustomField10 = oNode1.SelectSingleNode("./DataExtName").InnerText + ":" + oNode1.SelectSingleNode("./DataExtValue").InnerText
                                        Case 10
                                            'DataExtName
                                            s1.CustomField11 = oNode1.SelectSingleNode("./DataExtName").InnerText + ":" + oNode1.SelectSingleNode("./DataExtValue").InnerText
                                        Case 11
                                            'DataExtName
                                            s1.CustomField12 = oNode1.SelectSingleNode("./DataExtName").InnerText + ":" + oNode1.SelectSingleNode("./DataExtValue").InnerText
                                        Case 12
                                            'DataExtName
                                            s1.CustomField13 = oNode1.SelectSingleNode("./DataExtName").InnerText + ":" + oNode1.SelectSingleNode("./DataExtValue").InnerText
                                        Case 13
                                            'DataExtName
                                            s1.CustomField14 = oNode1.SelectSingleNode("./DataExtName").InnerText + ":" + oNode1.SelectSingleNode("./DataExtValue").InnerText
                                        ' This is the last slot: the fifteenth DataExtRet, at
                                        ' index 14, lands in CustomField15. The loop still visits
                                        ' any later entries, but no Case handles them.
                                        Case 14
                                            'DataExtName
                                            s1.CustomField15 = oNode1.SelectSingleNode("./DataExtName").InnerText + ":" + oNode1.SelectSingleNode("./DataExtValue").InnerText
                                    End Select
                                Next
                            End If
                        End With
                        ' This is set after the With block, once the line is filled, from the
                        ' TxnID read near the top of this method. If the charge had no TxnID
                        ' element, the line gets whatever v.TxnID held by default, so the link to
                        ' the parent charge depends entirely on that field.
                        s1.PARENT_IDKEY = v.TxnID
                        ' Converts the 0-based loop index to a 1-based position, so the third
                        ' ExpenseLineRet gets SeqNum 3. Expense lines and item lines are numbered
                        ' independently, and each list starts at 1.
                        s1.SeqNum = i1 + 1
                        ' Lines are appended in document order, so list position and SeqNum agree
                        ' for expense lines.
                        v.expenseLineRetList.Add(s1)
                    Next
                End If
                'ItemLineRet
                Dim NodeList2 As XmlNodeList = CreditCardChargeRet.SelectNodes("./ItemLineRet")
                ' Again only direct children are matched. ItemLineRet elements nested inside an
                ' ItemGroupLineRet are not matched by ./ItemLineRet here; they are handled with
                ' their group further down, so no item line is collected twice.
                If (NodeList2 IsNot Nothing) Then
                    ' This counter, plus one, becomes each top-level item line's SeqNum. It is
                    ' local to this If block, so the group section declares its own i2 without a
                    ' clash.
                    Dim i2 As Integer = 0
                    Dim s2 As New ItemLineRet
                    For i2 = 0 To NodeList2.Count - 1
                        ' A new instance is made on every pass for the same reason as with the
                        ' expense lines: each list entry must be its own object.
                        s2 = New ItemLineRet
                        ' All lookups below are relative to this item line's node.
                        Dim oNode As XmlNode = NodeList2.Item(i2)
                        ' The inventory site values are read from the InventorySiteRef and
                        ' InventorySiteLocationRef elements but stored in the InvSiteRef_ and
                        ' InvSiteLocRef_ properties. A search by element name will therefore not
                        ' find the property names.
                        With s2
                            'TxnLineID
                            If (oNode.SelectSingleNode("./TxnLineID") IsNot Nothing) Then .TxnLineID = oNode.SelectSingleNode("./TxnLineID").InnerText
                            'ItemRef
                            If (oNode.SelectSingleNode("./ItemRef") IsNot Nothing) Then
                                'ItemRef
                                If (oNode.SelectSingleNode("./ItemRef/ListID") IsNot Nothing) Then .ItemRef_ListID = oNode.SelectSingleNode("./ItemRef/ListID").InnerText
                                'ItemRef
                                If (oNode.SelectSingleNode("./ItemRef/FullName") IsNot Nothing) Then .ItemRef_FullName = oNode.SelectSingleNode("./ItemRef/FullName").InnerText
                            End If
                            'SalesRepRef
                            If (oNode.SelectSingleNode("./SalesRepRef") IsNot Nothing) Then
                                'SalesRepRef
                                If (oNode.SelectSingleNode("./SalesRepRef/ListID") IsNot Nothing) Then .SalesRepRef_ListID = oNode.SelectSingleNode("./SalesRepRef/ListID").InnerText
                                'SalesRepRef
                                If (oNode.SelectSingleNode("./SalesRepRef/FullName") IsNot Nothing) Then .SalesRepRef_FullName = oNode.SelectSingleNode("./SalesRepRef/FullName").InnerText
                            End If
                            'InventorySiteRef
                            If (oNode.SelectSingleNode("./InventorySiteRef") IsNot Nothing) Then
                                'InvSiteRef
                                If (oNode.SelectSingleNode("./InventorySiteRef/ListID") IsNot Nothing) Then .InvSiteRef_ListID = oNode.SelectSingleNode("./InventorySiteRef/ListID").InnerText
                                'InvSiteRef
                                If (oNode.SelectSingleNode("./InventorySiteRef/FullName") IsNot Nothing) Then .InvSiteRef_FullName = oNode.SelectSingleNode("./InventorySiteRef/FullName").InnerText
                            End If
                            'InventorySiteLocationRef
                            If (oNode.SelectSingleNode("./InventorySiteLocationRef") IsNot Nothing) Then
                                'InvSiteLocRef
                                If (oNode.SelectSingleNode("./InventorySiteLocationRef/ListID") IsNot Nothing) Then .InvSiteLocRef_ListID = oNode.SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText
                                'InvSiteLocRef
                                If (oNode.SelectSingleNode("./InventorySiteLocationRef/FullName") IsNot Nothing) Then .InvSiteLocRef_FullName = oNode.SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText
                            End If
                            'SerialNumber
                            If (oNode.SelectSingleNode("./SerialNumber") IsNot Nothing) Then .SerialNumber = oNode.SelectSingleNode("./SerialNumber").InnerText
                            'LotNumber
                            If (oNode.SelectSingleNode("./LotNumber") IsNot Nothing) Then .LotNumber = oNode.SelectSingleNode("./LotNumber").InnerText
                            'Desc
                            If (oNode.SelectSingleNode("./Desc") IsNot Nothing) Then .Desc = oNode.SelectSingleNode("./Desc").InnerText
                            'Quantity
                            If (oNode.SelectSingleNode("./Quantity") IsNot Nothing) Then .Quantity = oNode.SelectSingleNode("./Quantity").InnerText
                            'UnitOfMeasure
                            If (oNode.SelectSingleNode("./UnitOfMeasure") IsNot Nothing) Then .UnitOfMeasure = oNode.SelectSingleNode("./UnitOfMeasure").InnerText
                            'Cost
                            If (oNode.SelectSingleNode("./Cost") IsNot Nothing) Then .Cost = oNode.SelectSingleNode("./Cost").InnerText
                            'Amount
                            If (oNode.SelectSingleNode("./Amount") IsNot Nothing) Then .Amount = oNode.SelectSingleNode("./Amount").InnerText
                            'CustomerRef
                            If (oNode.SelectSingleNode("./CustomerRef") IsNot Nothing) Then
                                'CustomerRef
                                If (oNode.SelectSingleNode("./CustomerRef/ListID") IsNot Nothing) Then .CustomerRef_ListID = oNode.SelectSingleNode("./CustomerRef/ListID").InnerText
                                'CustomerRef
                                If (oNode.SelectSingleNode("./CustomerRef/FullName") IsNot Nothing) Then .CustomerRef_FullName = oNode.SelectSingleNode("./CustomerRef/FullName").InnerText
                            End If
                            'ClassRef
                            If (oNode.SelectSingleNode("./ClassRef") IsNot Nothing) Then
                                'ClassRef
                                If (oNode.SelectSingleNode("./ClassRef/ListID") IsNot Nothing) Then .ClassRef_ListID = oNode.SelectSingleNode("./ClassRef/ListID").InnerText
                                'ClassRef
                                If (oNode.SelectSingleNode("./ClassRef/FullName") IsNot Nothing) Then .ClassRef_FullName = oNode.SelectSingleNode("./ClassRef/FullName").InnerText
                            End If
                            'SalesTaxCodeRef
                            If (oNode.SelectSingleNode("./SalesTaxCodeRef") IsNot Nothing) Then
                                'SalesTaxCodeRef
                                If (oNode.SelectSingleNode("./SalesTaxCodeRef/ListID") IsNot Nothing) Then .SalesTaxCodeRef_ListID = oNode.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                                'SalesTaxCodeRef
                                If (oNode.SelectSingleNode("./SalesTaxCodeRef/FullName") IsNot Nothing) Then .SalesTaxCodeRef_FullName = oNode.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                            End If
                            'BillableStatus
                            If (oNode.SelectSingleNode("./BillableStatus") IsNot Nothing) Then .BillableStatus = oNode.SelectSingleNode("./BillableStatus").InnerText
                            'LinkToTxn
                            If (oNode.SelectSingleNode("./LinkToTxnTxnID") IsNot Nothing) Then .LinkedTxnID = oNode.SelectSingleNode("./LinkToTxnTxnID").InnerText
                            ' The linked transaction values come from two flat children named
                            ' LinkToTxnTxnID and LinkToTxnTxnLineID, directly under the line. Each
                            ' is copied on its own, so one can be set while the other stays at its
                            ' default.
                            If (oNode.SelectSingleNode("./LinkToTxnTxnLineID") IsNot Nothing) Then .LinkedTxnLineID = oNode.SelectSingleNode("./LinkToTxnTxnLineID").InnerText
                            'DataExtRet
                            Dim NodeList As XmlNodeList = oNode.SelectNodes("./DataExtRet")
                            ' DataExtRet handling for item lines mirrors the expense-line block:
                            ' entries are mapped by position, at most fifteen are kept, and each
                            ' is stored as Name:Value.
                            If (NodeList IsNot Nothing) Then
                                Dim i As Integer = 0
                                For i = 0 To NodeList.Count - 1
                                    Dim oNode1 As XmlNode = NodeList.Item(i)
                                    ' Position decides the slot. For a line whose entries are
                                    ' named A and then B, CustomField1 holds A's pair and
                                    ' CustomField2 holds B's pair, whatever the names are.
                                    Select Case i
                                        ' A DataExtRet missing DataExtName or DataExtValue fails
                                        ' here with a null dereference. The Catch at the end of
                                        ' the method then discards the entire charge, not just
                                        ' this line.
                                        Case 0
                                            'DataExtName
                                            s2.CustomField1 = oNode1.SelectSingleNode("./DataExtName").InnerText + ":" + oNode1.SelectSingleNode("./DataExtValue").InnerText
                                        Case 1
                                            'DataExtName
                                            s2.CustomField2 = oNode1.SelectSingleNode("./DataExtName").InnerText + ":" + oNode1.SelectSingleNode("./DataExtValue").InnerText
                                        Case 2
                                            'DataExtName
                                            s2.CustomField3 = oNode1.SelectSingleNode("./DataExtName").InnerText + ":" + oNode1.SelectSingleNode("./DataExtValue").InnerText
                                        Case 3
                                            'DataExtName
                                            s2.CustomField4 = oNode1.SelectSingleNode("./DataExtName").InnerText + ":" + oNode1.SelectSingleNode("./DataExtValue").InnerText
                                        Case 4
                                            'DataExtName
                                            s2.CustomField5 = oNode1.SelectSingleNode("./DataExtName").InnerText + ":" + oNode1.SelectSingleNode("./DataExtValue").InnerText
                                        Case 5
                                            'DataExtName
                                            s2.CustomField6 = oNode1.SelectSingleNode("./DataExtName").InnerText + ":" + oNode1.SelectSingleNode("./DataExtValue").InnerText
                                        Case 6
                                            'DataExtName
                                            s2.CustomField7 = oNode1.SelectSingleNode("./DataExtName").InnerText + ":" + oNode1.SelectSingleNode("./DataExtValue").InnerText
                                        Case 7
                                            'DataExtName
                                            s2.CustomField8 = oNode1.SelectSingleNode("./DataExtName").InnerText + ":" + oNode1.SelectSingleNode("./DataExtValue").InnerText
                                        Case 8
                                            'DataExtName
                                            s2.CustomField9 = oNode1.SelectSingleNode("./DataExtName").InnerText + ":" + oNode1.SelectSingleNode("./DataExtValue").InnerText
                                        Case 9
                                            'DataExtName
                                            s2.CustomField10 = oNode1.SelectSingleNode("./DataExtName").InnerText + ":" + oNode1.SelectSingleNode("./DataExtValue").InnerText
                                        Case 10
                                            'DataExtName
                                            s2.CustomField11 = oNode1.SelectSingleNode("./DataExtName").InnerText + ":" + oNode1.SelectSingleNode("./DataExtValue").InnerText
                                        Case 11
                                            'DataExtName
                                            s2.CustomField12 = oNode1.SelectSingleNode("./DataExtName").InnerText + ":" + oNode1.SelectSingleNode("./DataExtValue").InnerText
                                        Case 12
                                            'DataExtName
                                            s2.CustomField13 = oNode1.SelectSingleNode("./DataExtName").InnerText + ":" + oNode1.SelectSingleNode("./DataExtValue").InnerText
                                        Case 13
                                            'DataExtName
                                            s2.CustomField14 = oNode1.SelectSingleNode("./DataExtName").InnerText + ":" + oNode1.SelectSingleNode("./DataExtValue").InnerText
                                        ' Index 14 is the final slot; any further DataExtRet on
                                        ' this item line is skipped.
                                        Case 14
                                            'DataExtName
                                            s2.CustomField15 = oNode1.SelectSingleNode("./DataExtName").InnerText + ":" + oNode1.SelectSingleNode("./DataExtValue").InnerText
                                    End Select
                                Next
                            End If
                        End With
                        ' Links the item line to its charge by TxnID. Top-level item lines get no
                        ' GroupPARENT_IDKEY, and that absence is what sets them apart from item
                        ' lines inside a group.
                        s2.PARENT_IDKEY = v.TxnID
                        ' Numbering restarts for this list, so the first ItemLineRet directly
                        ' under the charge gets 1 even when expense lines came before it.
                        s2.SeqNum = i2 + 1
                        ' Only ungrouped item lines reach v.itemLineRetList; grouped ones go into
                        ' their group's own list.
                        v.itemLineRetList.Add(s2)
                    Next
                End If
                'ItemGroupLineRet
                Dim NodeList3 As XmlNodeList = CreditCardChargeRet.SelectNodes("./ItemGroupLineRet")
                ' Item group lines are collected last. Each group may hold nested item lines,
                ' which are read after the group's own fields.
                If (NodeList3 IsNot Nothing) Then
                    ' This index into the group nodes also supplies the group's SeqNum.
                    Dim i3 As Integer = 0
                    Dim s3 As New ItemGroupLineRet
                    For i3 = 0 To NodeList3.Count - 1
                        ' A fresh group object is made on every pass, so the entries in
                        ' v.itemGroupLineRetList are distinct objects.
                        s3 = New ItemGroupLineRet
                        Dim oNode As XmlNode = NodeList3.Item(i3)
                        ' Only group-level fields are set here. TotalAmount is taken as given in
                        ' the XML and is not computed from the nested lines.
                        With s3
                            'TxnLineID
                            If (oNode.SelectSingleNode("./TxnLineID") IsNot Nothing) Then .TxnLineID = oNode.SelectSingleNode("./TxnLineID").InnerText
                            'ItemGroupRef
                            If (oNode.SelectSingleNode("./ItemGroupRef") IsNot Nothing) Then
                                'ItemGroupRef
                                If (oNode.SelectSingleNode("./ItemGroupRef/ListID") IsNot Nothing) Then .ItemGroupRef_ListID = oNode.SelectSingleNode("./ItemGroupRef/ListID").InnerText
                                'ItemGroupRef
                                If (oNode.SelectSingleNode("./ItemGroupRef/FullName") IsNot Nothing) Then .ItemGroupRef_FullName = oNode.SelectSingleNode("./ItemGroupRef/FullName").InnerText
                            End If
                            'Desc
                            If (oNode.SelectSingleNode("./Desc") IsNot Nothing) Then .Desc = oNode.SelectSingleNode("./Desc").InnerText
                            'Quantity
                            If (oNode.SelectSingleNode("./Quantity") IsNot Nothing) Then .Quantity = oNode.SelectSingleNode("./Quantity").InnerText
                            'UnitOfMeasure
                            If (oNode.SelectSingleNode("./UnitOfMeasure") IsNot Nothing) Then .UnitOfMeasure = oNode.SelectSingleNode("./UnitOfMeasure").InnerText
                            'TotalAmount
                            If (oNode.SelectSingleNode("./TotalAmount") IsNot Nothing) Then .TotalAmount = oNode.SelectSingleNode("./TotalAmount").InnerText
                            'DataExtRet
                            Dim NodeList As XmlNodeList = oNode.SelectNodes("./DataExtRet")
                            ' These are the group's own DataExtRet children. Because the path is
                            ' relative to the group node and ./ matches direct children only, they
                            ' stay separate from the DataExtRet entries of the nested item lines.
                            If (NodeList IsNot Nothing) Then
                                Dim i As Integer = 0
                                For i = 0 To NodeList.Count - 1
                                    Dim oNode1 As XmlNode = NodeList.Item(i)
                                    ' The mapping is positional, as for the other line types: the
                                    ' first entry goes to CustomField1, up to CustomField15.
                                    Select Case i
                                        Case 0
                                            'DataExtName
                                            s3.CustomField1 = oNode1.SelectSingleNode("./DataExtName").InnerText + ":" + oNode1.SelectSingleNode("./DataExtValue").InnerText
                                        Case 1
                                            'DataExtName
                                            s3.CustomField2 = oNode1.SelectSingleNode("./DataExtName").InnerText + ":" + oNode1.SelectSingleNode("./DataExtValue").InnerText
                                        Case 2
                                            'DataExtName
                                            s3.CustomField3 = oNode1.SelectSingleNode("./DataExtName").InnerText + ":" + oNode1.SelectSingleNode("./DataExtValue").InnerText
                                        Case 3
                                            'DataExtName
                                            s3.CustomField4 = oNode1.SelectSingleNode("./DataExtName").InnerText + ":" + oNode1.SelectSingleNode("./DataExtValue").InnerText
                                        Case 4
                                            'DataExtName
                                            s3.CustomField5 = oNode1.SelectSingleNode("./DataExtName").InnerText + ":" + oNode1.SelectSingleNode("./DataExtValue").InnerText
                                        Case 5
                                            'DataExtName
                                            s3.CustomField6 = oNode1.SelectSingleNode("./DataExtName").InnerText + ":" + oNode1.SelectSingleNode("./DataExtValue").InnerText
                                        Case 6
                                            'DataExtName
                                            s3.CustomField7 = oNode1.SelectSingleNode("./DataExtName").InnerText + ":" + oNode1.SelectSingleNode("./DataExtValue").InnerText
                                        Case 7
                                            'DataExtName
                                            s3.CustomField8 = oNode1.SelectSingleNode("./DataExtName").InnerText + ":" + oNode1.SelectSingleNode("./DataExtValue").InnerText
                                        Case 8
                                            'DataExtName
                                            s3.CustomField9 = oNode1.SelectSingleNode("./DataExtName").InnerText + ":" + oNode1.SelectSingleNode("./DataExtValue").InnerText
                                        Case 9
                                            'DataExtName
                                            s3.CustomField10 = oNode1.SelectSingleNode("./DataExtName").InnerText + ":" + oNode1.SelectSingleNode("./DataExtValue").InnerText
                                        Case 10
                                            'DataExtName
                                            s3.CustomField11 = oNode1.SelectSingleNode("./DataExtName").InnerText + ":" + oNode1.SelectSingleNode("./DataExtValue").InnerText
                                        Case 11
                                            'DataExtName
                                            s3.CustomField12 = oNode1.SelectSingleNode("./DataExtName").InnerText + ":" + oNode1.SelectSingleNode("./DataExtValue").InnerText
                                        Case 12
                                            'DataExtName
                                            s3.CustomField13 = oNode1.SelectSingleNode("./DataExtName").InnerText + ":" + oNode1.SelectSingleNode("./DataExtValue").InnerText
                                        Case 13
                                            'DataExtName
                                            s3.CustomField14 = oNode1.SelectSingleNode("./DataExtName").InnerText + ":" + oNode1.SelectSingleNode("./DataExtValue").InnerText
                                        ' Sixteenth and later group DataExtRet entries fall
                                        ' through the Select and are lost.
                                        Case 14
                                            'DataExtName
                                            s3.CustomField15 = oNode1.SelectSingleNode("./DataExtName").InnerText + ":" + oNode1.SelectSingleNode("./DataExtValue").InnerText
                                    End Select
                                Next
                            End If
                        End With
                        ' This is set before the nested item lines are read. Those lines do not
                        ' use it: they take their group link from s3.TxnLineID instead.
                        s3.PARENT_IDKEY = v.TxnID
                        ' The group's 1-based position among the charge's item groups; for
                        ' example, the second ItemGroupLineRet gets 2.
                        s3.SeqNum = i3 + 1
                        'ItemLineRet
                        Dim GroupNodeList As XmlNodeList = oNode.SelectNodes("./ItemLineRet")
                        ' These are the item lines inside this group, in document order. When
                        ' there are none, the group is still added, with no children.
                        If (GroupNodeList IsNot Nothing) Then
                            ' Replaced by a new instance on every pass, so each nested line added
                            ' to the group is a separate object.
                            Dim ILR2 As New ItemLineRet
                            ' This counter is separate from the top-level item loop and restarts
                            ' at 0 for every group, so nested SeqNum values begin at 1 in each
                            ' group.
                            Dim i2 As Integer = 0
                            For i2 = 0 To GroupNodeList.Count - 1
                                Dim oNode2 As XmlNode = GroupNodeList.Item(i2)
                                ILR2 = New ItemLineRet
                                ' Nested item lines are filled exactly like top-level ones. Every
                                ' path is read relative to oNode2, so no values leak in from the
                                ' group node or from the charge.
                                With ILR2
                                    'TxnLineID
                                    If (oNode2.SelectSingleNode("./TxnLineID") IsNot Nothing) Then .TxnLineID = oNode2.SelectSingleNode("./TxnLineID").InnerText
                                    'ItemRef
                                    If (oNode2.SelectSingleNode("./ItemRef") IsNot Nothing) Then
                                        'ItemRef
                                        If (oNode2.SelectSingleNode("./ItemRef/ListID") IsNot Nothing) Then .ItemRef_ListID = oNode2.SelectSingleNode("./ItemRef/ListID").InnerText
                                        'ItemRef
                                        If (oNode2.SelectSingleNode("./ItemRef/FullName") IsNot Nothing) Then .ItemRef_FullName = oNode2.SelectSingleNode("./ItemRef/FullName").InnerText
                                    End If
                                    'SalesRepRef
                                    If (oNode2.SelectSingleNode("./SalesRepRef") IsNot Nothing) Then
                                        'SalesRepRef
                                        If (oNode2.SelectSingleNode("./SalesRepRef/ListID") IsNot Nothing) Then .SalesRepRef_ListID = oNode2.SelectSingleNode("./SalesRepRef/ListID").InnerText
                                        'SalesRepRef
                                        If (oNode2.SelectSingleNode("./SalesRepRef/FullName") IsNot Nothing) Then .SalesRepRef_FullName = oNode2.SelectSingleNode("./SalesRepRef/FullName").InnerText
                                    End If
                                    'InventorySiteRef
                                    If (oNode2.SelectSingleNode("./InventorySiteRef") IsNot Nothing) Then
                                        'InvSiteRef
                                        If (oNode2.SelectSingleNode("./InventorySiteRef/ListID") IsNot Nothing) Then .InvSiteRef_ListID = oNode2.SelectSingleNode("./InventorySiteRef/ListID").InnerText
                                        'InvSiteRef
                                        If (oNode2.SelectSingleNode("./InventorySiteRef/FullName") IsNot Nothing) Then .InvSiteRef_FullName = oNode2.SelectSingleNode("./InventorySiteRef/FullName").InnerText
                                    End If
                                    'InventorySiteLocationRef
                                    If (oNode2.SelectSingleNode("./InventorySiteLocationRef") IsNot Nothing) Then
                                        'InvSiteLocRef
                                        If (oNode2.SelectSingleNode("./InventorySiteLocationRef/ListID") IsNot Nothing) Then .InvSiteLocRef_ListID = oNode2.SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText
                                        'InvSiteLocRef
                                        If (oNode2.SelectSingleNode("./InventorySiteLocationRef/FullName") IsNot Nothing) Then .InvSiteLocRef_FullName = oNode2.SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText
                                    End If
                                    'SerialNumber
                                    If (oNode2.SelectSingleNode("./SerialNumber") IsNot Nothing) Then .SerialNumber = oNode2.SelectSingleNode("./SerialNumber").InnerText
                                    'LotNumber
                                    If (oNode2.SelectSingleNode("./LotNumber") IsNot Nothing) Then .LotNumber = oNode2.SelectSingleNode("./LotNumber").InnerText
                                    'Desc
                                    If (oNode2.SelectSingleNode("./Desc") IsNot Nothing) Then .Desc = oNode2.SelectSingleNode("./Desc").InnerText
                                    'Quantity
                                    If (oNode2.SelectSingleNode("./Quantity") IsNot Nothing) Then .Quantity = oNode2.SelectSingleNode("./Quantity").InnerText
                                    'UnitOfMeasure
                                    If (oNode2.SelectSingleNode("./UnitOfMeasure") IsNot Nothing) Then .UnitOfMeasure = oNode2.SelectSingleNode("./UnitOfMeasure").InnerText
                                    'Cost
                                    If (oNode2.SelectSingleNode("./Cost") IsNot Nothing) Then .Cost = oNode2.SelectSingleNode("./Cost").InnerText
                                    'Amount
                                    If (oNode2.SelectSingleNode("./Amount") IsNot Nothing) Then .Amount = oNode2.SelectSingleNode("./Amount").InnerText
                                    'CustomerRef
                                    If (oNode2.SelectSingleNode("./CustomerRef") IsNot Nothing) Then
                                        'CustomerRef
                                        If (oNode2.SelectSingleNode("./CustomerRef/ListID") IsNot Nothing) Then .CustomerRef_ListID = oNode2.SelectSingleNode("./CustomerRef/ListID").InnerText
                                        'CustomerRef
                                        If (oNode2.SelectSingleNode("./CustomerRef/FullName") IsNot Nothing) Then .CustomerRef_FullName = oNode2.SelectSingleNode("./CustomerRef/FullName").InnerText
                                    End If
                                    'ClassRef
                                    If (oNode2.SelectSingleNode("./ClassRef") IsNot Nothing) Then
                                        'ClassRef
                                        If (oNode2.SelectSingleNode("./ClassRef/ListID") IsNot Nothing) Then .ClassRef_ListID = oNode2.SelectSingleNode("./ClassRef/ListID").InnerText
                                        'ClassRef
                                        If (oNode2.SelectSingleNode("./ClassRef/FullName") IsNot Nothing) Then .ClassRef_FullName = oNode2.SelectSingleNode("./ClassRef/FullName").InnerText
                                    End If
                                    'SalesTaxCodeRef
                                    If (oNode2.SelectSingleNode("./SalesTaxCodeRef") IsNot Nothing) Then
                                        'SalesTaxCodeRef
                                        If (oNode2.SelectSingleNode("./SalesTaxCodeRef/ListID") IsNot Nothing) Then .SalesTaxCodeRef_ListID = oNode2.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                                        'SalesTaxCodeRef
                                        If (oNode2.SelectSingleNode("./SalesTaxCodeRef/FullName") IsNot Nothing) Then .SalesTaxCodeRef_FullName = oNode2.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                                    End If
                                    'BillableStatus
                                    If (oNode2.SelectSingleNode("./BillableStatus") IsNot Nothing) Then .BillableStatus = oNode2.SelectSingleNode("./BillableStatus").InnerText
                                    'LinkToTxn
                                    If (oNode2.SelectSingleNode("./LinkToTxnTxnID") IsNot Nothing) Then .LinkedTxnID = oNode2.SelectSingleNode("./LinkToTxnTxnID").InnerText
                                    ' Nested lines use the same flat LinkToTxnTxnID and
                                    ' LinkToTxnTxnLineID children as top-level item lines, and
                                    ' each is optional on its own.
                                    If (oNode2.SelectSingleNode("./LinkToTxnTxnLineID") IsNot Nothing) Then .LinkedTxnLineID = oNode2.SelectSingleNode("./LinkToTxnTxnLineID").InnerText
                                    'DataExtRet
                                    Dim NodeList4 As XmlNodeList = oNode2.SelectNodes("./DataExtRet")
                                    ' These are the DataExtRet entries of the nested line itself;
                                    ' the dotted CustomField targets below resolve to ILR2 through
                                    ' the enclosing With.
                                    If (NodeList4 IsNot Nothing) Then
                                        Dim i4 As Integer = 0
                                        For i4 = 0 To NodeList4.Count - 1
                                            Dim oNode4 As XmlNode = NodeList4.Item(i4)
                                            ' The slot is chosen by position, as elsewhere. An
                                            ' entry missing either child element throws, and the
                                            ' outer handler skips the whole charge.
                                            Select Case i4
                                                ' For example, a nested line whose only DataExtRet
                                                ' has the name Bin and the value 7 ends with
                                                ' CustomField1 set to Bin:7 and CustomField2 onward
                                                ' untouched.
                                                Case 0
                                                    'DataExtName
                                                    .CustomField1 = oNode4.SelectSingleNode("./DataExtName").InnerText + ":" + oNode4.SelectSingleNode("./DataExtValue").InnerText
                                                Case 1
                                                    'DataExtName
                                                    .CustomField2 = oNode4.SelectSingleNode("./DataExtName").InnerText + ":" + oNode4.SelectSingleNode("./DataExtValue").InnerText
                                                Case 2
                                                    'DataExtName
                                                    .CustomField3 = oNode4.SelectSingleNode("./DataExtName").InnerText + ":" + oNode4.SelectSingleNode("./DataExtValue").InnerText
                                                Case 3
                                                    'DataExtName
                                                    .CustomField4 = oNode4.SelectSingleNode("./DataExtName").InnerText + ":" + oNode4.SelectSingleNode("./DataExtValue").InnerText
                                                Case 4
                                                    'DataExtName
                                                    .CustomField5 = oNode4.SelectSingleNode("./DataExtName").InnerText + ":" + oNode4.SelectSingleNode("./DataExtValue").InnerText
                                                Case 5
                                                    'DataExtName
                                                    .CustomField6 = oNode4.SelectSingleNode("./DataExtName").InnerText + ":" + oNode4.SelectSingleNode("./DataExtValue").InnerText
                                                Case 6
                                                    'DataExtName
                                                    .CustomField7 = oNode4.SelectSingleNode("./DataExtName").InnerText + ":" + oNode4.SelectSingleNode("./DataExtValue").InnerText
                                                Case 7
                                                    'DataExtName
                                                    .CustomField8 = oNode4.SelectSingleNode("./DataExtName").InnerText + ":" + oNode4.SelectSingleNode("./DataExtValue").InnerText
                                                Case 8
                                                    'DataExtName
                                                    .CustomField9 = oNode4.SelectSingleNode("./DataExtName").InnerText + ":" + oNode4.SelectSingleNode("./DataExtValue").InnerText
                                                Case 9
                                                    'DataExtName
                                                    .CustomField10 = oNode4.SelectSingleNode("./DataExtName").InnerText + ":" + oNode4.SelectSingleNode("./DataExtValue").InnerText
                                                Case 10
                                                    'DataExtName
                                                    .CustomField11 = oNode4.SelectSingleNode("./DataExtName").InnerText + ":" + oNode4.SelectSingleNode("./DataExtValue").InnerText
                                                Case 11
                                                    'DataExtName
                                                    .CustomField12 = oNode4.SelectSingleNode("./DataExtName").InnerText + ":" + oNode4.SelectSingleNode("./DataExtValue").InnerText
                                                Case 12
                                                    'DataExtName
                                                    .CustomField13 = oNode4.SelectSingleNode("./DataExtName").InnerText + ":" + oNode4.SelectSingleNode("./DataExtValue").InnerText
                                                Case 13
                                                    'DataExtName
                                                    .CustomField14 = oNode4.SelectSingleNode("./DataExtName").InnerText + ":" + oNode4.SelectSingleNode("./DataExtValue").InnerText
                                                ' This is the last handled index; nested-line
                                                ' entries beyond fifteen are ignored.
                                                Case 14
                                                    'DataExtName
                                                    .CustomField15 = oNode4.SelectSingleNode("./DataExtName").InnerText + ":" + oNode4.SelectSingleNode("./DataExtValue").InnerText
                                            End Select
                                        Next
                                    End If
                                End With
                                ' A nested item line carries two links: PARENT_IDKEY points to the
                                ' charge's TxnID and GroupPARENT_IDKEY to its group's TxnLineID.
                                ILR2.PARENT_IDKEY = v.TxnID
                                ' Uses the group's TxnLineID as read above. If the group node had
                                ' no TxnLineID, the link gets whatever default s3 held.
                                ILR2.GroupPARENT_IDKEY = s3.TxnLineID
                                ' Numbering is per group, so the first line of the second group
                                ' gets 1 rather than continuing the first group's count. For
                                ' example, groups with 2 and 3 lines give SeqNum 1, 2 and then 1,
                                ' 2, 3.
                                ILR2.SeqNum = i2 + 1
                                ' The nested line is stored under its group, never in
                                ' v.itemLineRetList.
                                s3.itemLineRetList.Add(ILR2)
                            Next
                        End If
                        ' The group is added only after its nested lines are attached, and groups
                        ' are added in their document order.
                        v.itemGroupLineRetList.Add(s3)
                    Next
                End If
            End With
            ' This line is reached only when the cancel check passed and nothing above threw, so a
            ' partly parsed charge never enters the list. There is no duplicate check here:
            ' calling twice with the same node adds the charge twice.
            _creditCardChargeList.Add(v)

        Catch ex As Exception
            ' The exception is handled here and not rethrown, so the method returns normally. The
            ' message goes to the application log with the gError level and gAppName.
            glog.LogEntry(gError, ex.Message, gAppName, False)
            ' The failure is also recorded through NewError, with the table name and this method's
            ' name, passing an empty string and Nothing for the remaining arguments. The charge
            ' that failed is absent from the list.
            NewError(TableNameQB, "WalkCreditCardChargeRet", ex.Message, "", Nothing)
        End Try
    End Sub

End Class
