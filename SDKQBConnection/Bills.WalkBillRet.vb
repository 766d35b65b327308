' Turns one bill element from an XML response into a Bill object and appends it to a list the
' caller supplies. WalkBillRet reads the bill's header fields and reference pairs first. It then
' walks the LinkedTxn, ExpenseLineRet, ItemLineRet and ItemGroupLineRet children, building one
' child object per element and attaching it to the bill's matching list; item lines nested in a
' group go to that group's own list instead. Each child copies the bill's TxnID as PARENT_IDKEY
' and gets a 1-based SeqNum from its position, so the header has to be read before the children.
' Any exception is passed to glog and NewError, and that bill is then left out of the list.
Imports System.Xml
Partial Public Class Bills

    ''' <summary>
    ''' Takes one bill node and the list to fill, and returns nothing; its only result is zero or
    ''' one Bill appended to _billList. A caller walking many bill nodes calls it once per node with
    ''' the same list, so bills end up in call order. Every query is a relative "./" XPath, so only
    ''' direct children and the named grandchildren of BillRet are read, never siblings or ancestors
    ''' in the larger document.
    ''' </summary>
    Private Sub WalkBillRet(ByVal BillRet As XmlNode, ByVal _billList As List(Of Bill))

        ' The whole body sits in one Try, so a failure while reading any field or child skips the
        ' Add at the end and leaves _billList without this bill, while control still returns
        ' normally to the caller.
        Try
            ' gCancel is tested once, before any work starts. Setting it between calls stops
            ' further bills being added, but a call already past this test runs to the end and
            ' adds its bill.
            If gCancel = True Then Exit Sub

            ' A Nothing node counts as nothing to add rather than as an error, so no log entry or
            ' NewError call is made for it.
            If BillRet Is Nothing Then Exit Sub

            ' objBill is built fully before it is added. Any field whose element is absent keeps
            ' the value a new Bill starts with, because each assignment below happens only when
            ' its element exists.
            Dim objBill As New Bill

            With objBill
                ' Each element is looked up twice, once for the test and once for the read, and is
                ' assigned only if present. TxnID has to be read here, ahead of all the child
                ' loops, because every linked transaction, expense line, item line and group later
                ' copies it as PARENT_IDKEY.
                If Not BillRet.SelectSingleNode("./TxnID") Is Nothing Then .TxnID = BillRet.SelectSingleNode("./TxnID").InnerText
                ' TimeCreated, TimeModified and EditSequence are kept as the raw element text,
                ' with no parsing into dates or numbers in this method.
                If Not BillRet.SelectSingleNode("./TimeCreated") Is Nothing Then .TimeCreated = BillRet.SelectSingleNode("./TimeCreated").InnerText
                If Not BillRet.SelectSingleNode("./TimeModified") Is Nothing Then .TimeModified = BillRet.SelectSingleNode("./TimeModified").InnerText
                If Not BillRet.SelectSingleNode("./EditSequence") Is Nothing Then .EditSequence = BillRet.SelectSingleNode("./EditSequence").InnerText
                ' TxnNumber is copied as text like the fields above it; no numeric conversion is
                ' done here.
                If Not BillRet.SelectSingleNode("./TxnNumber") Is Nothing Then .TxnNumber = BillRet.SelectSingleNode("./TxnNumber").InnerText
                'VendorRef
                If Not BillRet.SelectSingleNode("./VendorRef") Is Nothing Then
                    ' References arrive as ListID and FullName pairs. The outer test on VendorRef
                    ' skips both inner lookups when the reference is missing, and each half is
                    ' still tested on its own, so a VendorRef holding only FullName sets
                    ' VendorRef_FullName and leaves VendorRef_ListID unchanged.
                    If Not BillRet.SelectSingleNode("./VendorRef/ListID") Is Nothing Then .VendorRef_ListID = BillRet.SelectSingleNode("./VendorRef/ListID").InnerText
                    If Not BillRet.SelectSingleNode("./VendorRef/FullName") Is Nothing Then .VendorRef_FullName = BillRet.SelectSingleNode("./VendorRef/FullName").InnerText
                End If
                'APAccountRef
                If Not BillRet.SelectSingleNode("./APAccountRef") Is Nothing Then
                    ' The APAccountRef pair follows the same pattern: the parent is tested first,
                    ' then ListID and FullName each on their own.
                    If Not BillRet.SelectSingleNode("./APAccountRef/ListID") Is Nothing Then .APAccountRef_ListID = BillRet.SelectSingleNode("./APAccountRef/ListID").InnerText
                    If Not BillRet.SelectSingleNode("./APAccountRef/FullName") Is Nothing Then .APAccountRef_FullName = BillRet.SelectSingleNode("./APAccountRef/FullName").InnerText
                End If
                ' TxnDate, DueDate and AmountDue are assigned straight from InnerText, so any
                ' format check or conversion is left to the Bill property or to later code, not
                ' done here.
                If Not BillRet.SelectSingleNode("./TxnDate") Is Nothing Then .TxnDate = BillRet.SelectSingleNode("./TxnDate").InnerText
                If Not BillRet.SelectSingleNode("./DueDate") Is Nothing Then .DueDate = BillRet.SelectSingleNode("./DueDate").InnerText
                If Not BillRet.SelectSingleNode("./AmountDue") Is Nothing Then .AmountDue = BillRet.SelectSingleNode("./AmountDue").InnerText
                'CurrencyRef
                If Not BillRet.SelectSingleNode("./CurrencyRef") Is Nothing Then
                    ' The currency reference is optional like the others; when CurrencyRef is
                    ' absent, both currency properties stay as a new Bill starts.
                    If Not BillRet.SelectSingleNode("./CurrencyRef/ListID") Is Nothing Then .CurrencyRef_ListID = BillRet.SelectSingleNode("./CurrencyRef/ListID").InnerText
                    If Not BillRet.SelectSingleNode("./CurrencyRef/FullName") Is Nothing Then .CurrencyRef_FullName = BillRet.SelectSingleNode("./CurrencyRef/FullName").InnerText
                End If
                If Not BillRet.SelectSingleNode("./ExchangeRate") Is Nothing Then .ExchangeRate = BillRet.SelectSingleNode("./ExchangeRate").InnerText
                If Not BillRet.SelectSingleNode("./ExchangeRate") Is Nothing Then .ExchangeRate = BillRet.SelectSingleNode("./ExchangeRate").InnerText
                ' RefNumber is stored as text, so a value such as "00123" keeps its leading zeros
                ' through this method.
                If Not BillRet.SelectSingleNode("./RefNumber") Is Nothing Then .RefNumber = BillRet.SelectSingleNode("./RefNumber").InnerText
                'TermsRef
                If Not BillRet.SelectSingleNode("./TermsRef") Is Nothing Then
                    ' The TermsRef pair is read with the same parent-then-child tests as
                    ' VendorRef.
                    If Not BillRet.SelectSingleNode("./TermsRef/ListID") Is Nothing Then .TermsRef_ListID = BillRet.SelectSingleNode("./TermsRef/ListID").InnerText
                    If Not BillRet.SelectSingleNode("./TermsRef/FullName") Is Nothing Then .TermsRef_FullName = BillRet.SelectSingleNode("./TermsRef/FullName").InnerText
                End If
                ' Memo and IsTaxIncluded are copied as their element text; IsTaxIncluded gets the
                ' literal string from the XML rather than a value tested here.
                If Not BillRet.SelectSingleNode("./Memo") Is Nothing Then .Memo = BillRet.SelectSingleNode("./Memo").InnerText
                If Not BillRet.SelectSingleNode("./IsTaxIncluded") Is Nothing Then .IsTaxIncluded = BillRet.SelectSingleNode("./IsTaxIncluded").InnerText
                'SalesTaxCodeRef
                If Not BillRet.SelectSingleNode("./SalesTaxCodeRef") Is Nothing Then
                    ' The bill-level SalesTaxCodeRef is read from the bill's direct child only;
                    ' the line-level SalesTaxCodeRef elements further down are read separately
                    ' into each line object.
                    If Not BillRet.SelectSingleNode("./SalesTaxCodeRef/ListID") Is Nothing Then .SalesTaxCodeRef_ListID = BillRet.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                    If Not BillRet.SelectSingleNode("./SalesTaxCodeRef/FullName") Is Nothing Then .SalesTaxCodeRef_FullName = BillRet.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                End If
                ' IsPaid, like IsTaxIncluded, receives the element text unchanged.
                If Not BillRet.SelectSingleNode("./IsPaid") Is Nothing Then .IsPaid = BillRet.SelectSingleNode("./IsPaid").InnerText
                'VendorAddress
                If Not BillRet.SelectSingleNode("./VendorAddress") Is Nothing Then
                    ' The address parts are read only when a VendorAddress element exists, and
                    ' each part is independent, so an address holding only Addr1 and City sets
                    ' just those two properties and leaves the rest unchanged.
                    If Not BillRet.SelectSingleNode("./VendorAddress/Addr1") Is Nothing Then .VendorAddress_Addr1 = BillRet.SelectSingleNode("./VendorAddress/Addr1").InnerText
                    If Not BillRet.SelectSingleNode("./VendorAddress/Addr2") Is Nothing Then .VendorAddress_Addr2 = BillRet.SelectSingleNode("./VendorAddress/Addr2").InnerText
                    If Not BillRet.SelectSingleNode("./VendorAddress/Addr3") Is Nothing Then .VendorAddress_Addr3 = BillRet.SelectSingleNode("./VendorAddress/Addr3").InnerText
                    If Not BillRet.SelectSingleNode("./VendorAddress/Addr4") Is Nothing Then .VendorAddress_Addr4 = BillRet.SelectSingleNode("./VendorAddress/Addr4").InnerText
                    If Not BillRet.SelectSingleNode("./VendorAddress/Addr5") Is Nothing Then .VendorAddress_Addr5 = BillRet.SelectSingleNode("./VendorAddress/Addr5").InnerText
                    If Not BillRet.SelectSingleNode("./VendorAddress/City") Is Nothing Then .VendorAddress_City = BillRet.SelectSingleNode("./VendorAddress/City").InnerText
                    If Not BillRet.SelectSingleNode("./VendorAddress/State") Is Nothing Then .VendorAddress_State = BillRet.SelectSingleNode("./VendorAddress/State").InnerText
                    If Not BillRet.SelectSingleNode("./VendorAddress/PostalCode") Is Nothing Then .VendorAddress_PostalCode = BillRet.SelectSingleNode("./VendorAddress/PostalCode").InnerText
                    If Not BillRet.SelectSingleNode("./VendorAddress/Country") Is Nothing Then .VendorAddress_Country = BillRet.SelectSingleNode("./VendorAddress/Country").InnerText
                    ' Note is read from inside VendorAddress, so it lands in VendorAddress_Note
                    ' and not in the bill's Memo.
                    If Not BillRet.SelectSingleNode("./VendorAddress/Note") Is Nothing Then .VendorAddress_Note = BillRet.SelectSingleNode("./VendorAddress/Note").InnerText
                End If

                ' OpenAmount and ExternalGUID come after the address block but do not depend on
                ' it; they are read whether or not VendorAddress exists.
                If Not BillRet.SelectSingleNode("./OpenAmount") Is Nothing Then .OpenAmount = BillRet.SelectSingleNode("./OpenAmount").InnerText
                If Not BillRet.SelectSingleNode("./ExternalGUID") Is Nothing Then .ExternalGUID = BillRet.SelectSingleNode("./ExternalGUID").InnerText
                'LinkedTxn
                Dim linkedTxnList As XmlNodeList = BillRet.SelectNodes("./LinkedTxn")
                ' SelectNodes returns the LinkedTxn children in document order. On an empty list
                ' the loop bound Count - 1 is -1, so the For body never runs and the bill's
                ' linkedTxnList keeps whatever it started with.
                If Not linkedTxnList Is Nothing Then
                    Dim iLoop1 As Integer = 0
                    ' This first instance is replaced at the top of every pass. The New LinkedTxn
                    ' on each iteration is what keeps every list entry a separate object; reusing
                    ' one instance would make every entry show the values of the last element.
                    Dim objLinedTxn As New LinkedTxn
                    For iLoop1 = 0 To linkedTxnList.Count - 1
                        objLinedTxn = New LinkedTxn
                        ' Item(iLoop1) takes the zero-based index, while the SeqNum set below is
                        ' one-based.
                        Dim linkedTxnNode As XmlNode = linkedTxnList.Item(iLoop1)
                        With objLinedTxn
                            ' Inside this With, .TxnID means the linked transaction's own TxnID
                            ' read from its element, not the bill's.
                            If Not linkedTxnNode.SelectSingleNode("./TxnID") Is Nothing Then .TxnID = linkedTxnNode.SelectSingleNode("./TxnID").InnerText
                            If Not linkedTxnNode.SelectSingleNode("./TxnType") Is Nothing Then .TxnType = linkedTxnNode.SelectSingleNode("./TxnType").InnerText
                            If Not linkedTxnNode.SelectSingleNode("./TxnDate") Is Nothing Then .TxnDate = linkedTxnNode.SelectSingleNode("./TxnDate").InnerText
                            If Not linkedTxnNode.SelectSingleNode("./RefNumber") Is Nothing Then .RefNumber = linkedTxnNode.SelectSingleNode("./RefNumber").InnerText
                            ' LinkType and Amount are copied as text like the other linked
                            ' transaction fields, with no check against the bill's amounts.
                            If Not linkedTxnNode.SelectSingleNode("./LinkType") Is Nothing Then .LinkType = linkedTxnNode.SelectSingleNode("./LinkType").InnerText
                            If Not linkedTxnNode.SelectSingleNode("./Amount") Is Nothing Then .Amount = linkedTxnNode.SelectSingleNode("./Amount").InnerText
                        End With
                        ' After the inner With ends, .TxnID resolves to objBill again, so
                        ' PARENT_IDKEY is the bill's TxnID and not the linked transaction's TxnID
                        ' read just above. If the bill had no TxnID element, this is whatever
                        ' objBill.TxnID started with.
                        objLinedTxn.PARENT_IDKEY = .TxnID
                        ' SeqNum is the 1-based position among this bill's LinkedTxn elements; for
                        ' example, the third LinkedTxn gets SeqNum 3.
                        objLinedTxn.SeqNum = (iLoop1 + 1)
                        ' Every LinkedTxn element is appended, even one with none of the child
                        ' fields, since no field is tested before the Add.
                        .linkedTxnList.Add(objLinedTxn)
                    Next
                End If
                ' Expense lines are collected one new ExpenseLineRet per ExpenseLineRet element,
                ' in document order, in the same way as the linked transactions.
                Dim expenseLineRetList As XmlNodeList = BillRet.SelectNodes("./ExpenseLineRet")
                If Not expenseLineRetList Is Nothing Then
                    Dim iLoop2 As Integer = 0
                    Dim objExpenseLineRet As New ExpenseLineRet
                    For iLoop2 = 0 To expenseLineRetList.Count - 1
                        ' A fresh object on each pass keeps the list entries separate, as in the
                        ' LinkedTxn loop.
                        objExpenseLineRet = New ExpenseLineRet
                        Dim expenseLineNode As XmlNode = expenseLineRetList.Item(iLoop2)
                        With objExpenseLineRet
                            ' TxnLineID is read first because it later decides whether this
                            ' expense line is kept at all.
                            If Not expenseLineNode.SelectSingleNode("./TxnLineID") Is Nothing Then .TxnLineID = expenseLineNode.SelectSingleNode("./TxnLineID").InnerText
                            'AccountRef
                            If Not expenseLineNode.SelectSingleNode("./AccountRef") Is Nothing Then
                                ' The expense line's AccountRef pair is read with the
                                ' parent-then-child tests used for the bill's references.
                                If Not expenseLineNode.SelectSingleNode("./AccountRef/ListID") Is Nothing Then .AccountRef_ListID = expenseLineNode.SelectSingleNode("./AccountRef/ListID").InnerText
                                If Not expenseLineNode.SelectSingleNode("./AccountRef/FullName") Is Nothing Then .AccountRef_FullName = expenseLineNode.SelectSingleNode("./AccountRef/FullName").InnerText
                            End If
                            ' Amount and Memo here belong to the expense line; the inner With
                            ' targets objExpenseLineRet, so the bill's Memo is not touched.
                            If Not expenseLineNode.SelectSingleNode("./Amount") Is Nothing Then .Amount = expenseLineNode.SelectSingleNode("./Amount").InnerText
                            If Not expenseLineNode.SelectSingleNode("./Memo") Is Nothing Then .Memo = expenseLineNode.SelectSingleNode("./Memo").InnerText
                            'CustomerRef
                            If Not expenseLineNode.SelectSingleNode("./CustomerRef") Is Nothing Then
                                ' CustomerRef, ClassRef, SalesTaxCodeRef and SalesRepRef on the
                                ' line are all optional pairs read with the same pattern; any that
                                ' are missing leave their properties unchanged.
                                If Not expenseLineNode.SelectSingleNode("./CustomerRef/ListID") Is Nothing Then .CustomerRef_ListID = expenseLineNode.SelectSingleNode("./CustomerRef/ListID").InnerText
                                If Not expenseLineNode.SelectSingleNode("./CustomerRef/FullName") Is Nothing Then .CustomerRef_FullName = expenseLineNode.SelectSingleNode("./CustomerRef/FullName").InnerText
                            End If
                            'ClassRef
                            If Not expenseLineNode.SelectSingleNode("./ClassRef") Is Nothing Then
                                If Not expenseLineNode.SelectSingleNode("./ClassRef/ListID") Is Nothing Then .ClassRef_ListID = expenseLineNode.SelectSingleNode("./ClassRef/ListID").InnerText
                                If Not expenseLineNode.SelectSingleNode("./ClassRef/FullName") Is Nothing Then .ClassRef_FullName = expenseLineNode.SelectSingleNode("./ClassRef/FullName").InnerText
                            End If
                            'SalesTaxCodeRef
                            If Not expenseLineNode.SelectSingleNode("./SalesTaxCodeRef") Is Nothing Then
                                If Not expenseLineNode.SelectSingleNode("./SalesTaxCodeRef/ListID") Is Nothing Then .SalesTaxCodeRef_ListID = expenseLineNode.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                                If Not expenseLineNode.SelectSingleNode("./SalesTaxCodeRef/FullName") Is Nothing Then .SalesTaxCodeRef_FullName = expenseLineNode.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                            End If
                            ' BillableStatus is stored as the element text with no mapping to a
                            ' fixed set of values here.
                            If Not expenseLineNode.SelectSingleNode("./BillableStatus") Is Nothing Then .BillableStatus = expenseLineNode.SelectSingleNode("./BillableStatus").InnerText
                            'SalesRepRef
                            If Not expenseLineNode.SelectSingleNode("./SalesRepRef") Is Nothing Then
                                If Not expenseLineNode.SelectSingleNode("./SalesRepRef/ListID") Is Nothing Then .SalesRepRef_ListID = expenseLineNode.SelectSingleNode("./SalesRepRef/ListID").InnerText
                                If Not expenseLineNode.SelectSingleNode("./SalesRepRef/FullName") Is Nothing Then .SalesRepRef_FullName = expenseLineNode.SelectSingleNode("./SalesRepRef/FullName").InnerText
                            End If
                        End With
                        'DataExtRet
                        Dim dataExtRetList As XmlNodeList = expenseLineNode.SelectNodes("./DataExtRet")
                        ' Custom data extensions are mapped by position, not by name: the first
                        ' DataExtRet child goes to CustomField1, the second to CustomField2, and
                        ' so on up to CustomField15. This loop sits after the line's End With, so
                        ' each target is written with objExpenseLineRet spelled out.
                        If Not dataExtRetList Is Nothing Then
                            Dim iLoop5 As Integer = 0
                            For iLoop5 = 0 To dataExtRetList.Count - 1
                                Dim dataExtRet As XmlNode = dataExtRetList.Item(iLoop5)
                                ' The zero-based index picks the target property. Each Exit Select
                                ' only leaves the Select block, since VB cases never fall through
                                ' to the next one.
                                Select Case iLoop5
                                    Case 0
                                        ' Each custom field holds the name and value joined by a
                                        ' colon; for example, DataExtName "Color" and DataExtValue
                                        ' "Red" give "Color:Red". Neither element is tested for
                                        ' Nothing, so a DataExtRet missing either one raises an
                                        ' exception, and the Catch then drops the whole bill.
                                        objExpenseLineRet.CustomField1 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Exit Select
                                    Case 1
                                        objExpenseLineRet.CustomField2 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Exit Select
                                    Case 2
                                        objExpenseLineRet.CustomField3 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Exit Select
                                    Case 3
                                        objExpenseLineRet.CustomField4 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Exit Select
                                    Case 4
                                        objExpenseLineRet.CustomField5 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Exit Select
                                    Case 5
                                        objExpenseLineRet.CustomField6 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Exit Select
                                    Case 6
                                        objExpenseLineRet.CustomField7 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Exit Select
                                    Case 7
                                        objExpenseLineRet.CustomField8 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Exit Select
                                    Case 8
                                        objExpenseLineRet.CustomField9 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Exit Select
                                    Case 9
                                        objExpenseLineRet.CustomField10 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Exit Select
                                    Case 10
                                        objExpenseLineRet.CustomField11 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Exit Select
                                    Case 11
                                        objExpenseLineRet.CustomField12 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Exit Select
                                    Case 12
                                        objExpenseLineRet.CustomField13 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Exit Select
                                    Case 13
                                        objExpenseLineRet.CustomField14 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Exit Select
                                    Case 14
                                        objExpenseLineRet.CustomField15 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                        Exit Select
                                    ' Indexes 15 and above match no property, so the sixteenth and
                                    ' later DataExtRet children are ignored. With 17 extensions,
                                    ' CustomField1 to CustomField15 are set and the last two are
                                    ' dropped.
                                    Case Else
                                        'Handles overflow
                                End Select
                            Next
                        End If
                        ' Set outside both inner blocks, so .TxnID refers to objBill and the
                        ' line's PARENT_IDKEY is the bill's TxnID.
                        objExpenseLineRet.PARENT_IDKEY = .TxnID
                        ' SeqNum is taken from the element position before the keep test below, so
                        ' a skipped line still uses up its number.
                        objExpenseLineRet.SeqNum = iLoop2 + 1
                        ' Only expense lines with a non-empty TxnLineID are kept. If the second of
                        ' three expense lines has no TxnLineID, the list ends up holding SeqNum 1
                        ' and 3. Item lines below are appended without this test.
                        If objExpenseLineRet.TxnLineID <> "" Then .expenseLineRetList.Add(objExpenseLineRet)

                    Next
                End If
                ' The "./ItemLineRet" query matches only item lines directly under the bill. Item
                ' lines inside an ItemGroupLineRet are not matched here and are read by the group
                ' loop further down, so none is counted twice.
                Dim itemLineRetList As XmlNodeList = BillRet.SelectNodes("./ItemLineRet")
                If Not itemLineRetList Is Nothing Then
                    Dim iLoop3 As Integer = 0
                    Dim objItemLineRet As New ItemLineRet
                    For iLoop3 = 0 To itemLineRetList.Count - 1
                        ' A new ItemLineRet per element keeps each entry in the bill's
                        ' itemLineRetList a separate object.
                        objItemLineRet = New ItemLineRet
                        Dim itemLineNode As XmlNode = itemLineRetList.Item(iLoop3)
                        With objItemLineRet
                            ' The item line's TxnLineID is read like the expense line's, but it is
                            ' never tested before the Add below.
                            If Not itemLineNode.SelectSingleNode("./TxnLineID") Is Nothing Then .TxnLineID = itemLineNode.SelectSingleNode("./TxnLineID").InnerText
                            'ItemRef
                            If Not itemLineNode.SelectSingleNode("./ItemRef") Is Nothing Then
                                ' ItemRef and SalesRepRef are optional pairs; a missing parent
                                ' element skips both of its inner lookups.
                                If Not itemLineNode.SelectSingleNode("./ItemRef/ListID") Is Nothing Then .ItemRef_ListID = itemLineNode.SelectSingleNode("./ItemRef/ListID").InnerText
                                If Not itemLineNode.SelectSingleNode("./ItemRef/FullName") Is Nothing Then .ItemRef_FullName = itemLineNode.SelectSingleNode("./ItemRef/FullName").InnerText
                            End If
                            'SalesRepRef
                            If Not itemLineNode.SelectSingleNode("./SalesRepRef") Is Nothing Then
                                If Not itemLineNode.SelectSingleNode("./SalesRepRef/ListID") Is Nothing Then .SalesRepRef_ListID = itemLineNode.SelectSingleNode("./SalesRepRef/ListID").InnerText
                                If Not itemLineNode.SelectSingleNode("./SalesRepRef/FullName") Is Nothing Then .SalesRepRef_FullName = itemLineNode.SelectSingleNode("./SalesRepRef/FullName").InnerText
                            End If
                            ' The XPath uses the element names InventorySiteRef and
                            ' InventorySiteLocationRef, while the values go into the shorter
                            ' InvSiteRef and InvSiteLocRef properties, so a search by one name
                            ' will not find the other.
                            If Not itemLineNode.SelectSingleNode("./InventorySiteRef") Is Nothing Then
                                If Not itemLineNode.SelectSingleNode("./InventorySiteRef/ListID") Is Nothing Then .InvSiteRef_ListID = itemLineNode.SelectSingleNode("./InventorySiteRef/ListID").InnerText
                                If Not itemLineNode.SelectSingleNode("./InventorySiteRef/FullName") Is Nothing Then .InvSiteRef_FullName = itemLineNode.SelectSingleNode("./InventorySiteRef/FullName").InnerText
                            End If
                            If Not itemLineNode.SelectSingleNode("./InventorySiteLocationRef") Is Nothing Then
                                If Not itemLineNode.SelectSingleNode("./InventorySiteLocationRef/ListID") Is Nothing Then .InvSiteLocRef_ListID = itemLineNode.SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText
                                If Not itemLineNode.SelectSingleNode("./InventorySiteLocationRef/FullName") Is Nothing Then .InvSiteLocRef_FullName = itemLineNode.SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText
                            End If
                            ' SerialNumber and LotNumber are taken as single text values per line,
                            ' exactly as the element holds them.
                            If Not itemLineNode.SelectSingleNode("./SerialNumber") Is Nothing Then .SerialNumber = itemLineNode.SelectSingleNode("./SerialNumber").InnerText
                            If Not itemLineNode.SelectSingleNode("./LotNumber") Is Nothing Then .LotNumber = itemLineNode.SelectSingleNode("./LotNumber").InnerText
                            If Not itemLineNode.SelectSingleNode("./Desc") Is Nothing Then .Desc = itemLineNode.SelectSingleNode("./Desc").InnerText
                            ' Quantity, UnitOfMeasure, Cost and Amount are copied as text with no
                            ' arithmetic check between them; for example, Quantity 2 and Cost 5
                            ' are stored alongside whatever Amount the XML gives, and nothing here
                            ' compares them.
                            If Not itemLineNode.SelectSingleNode("./Quantity") Is Nothing Then .Quantity = itemLineNode.SelectSingleNode("./Quantity").InnerText
                            If Not itemLineNode.SelectSingleNode("./UnitOfMeasure") Is Nothing Then .UnitOfMeasure = itemLineNode.SelectSingleNode("./UnitOfMeasure").InnerText
                            If Not itemLineNode.SelectSingleNode("./Cost") Is Nothing Then .Cost = itemLineNode.SelectSingleNode("./Cost").InnerText
                            If Not itemLineNode.SelectSingleNode("./Amount") Is Nothing Then .Amount = itemLineNode.SelectSingleNode("./Amount").InnerText
                            'CustomerRef
                            If Not itemLineNode.SelectSingleNode("./CustomerRef") Is Nothing Then
                                ' The line-level CustomerRef, ClassRef and SalesTaxCodeRef pairs
                                ' follow the same parent-then-child tests as the bill's
                                ' references.
                                If Not itemLineNode.SelectSingleNode("./CustomerRef/ListID") Is Nothing Then .CustomerRef_ListID = itemLineNode.SelectSingleNode("./CustomerRef/ListID").InnerText
                                If Not itemLineNode.SelectSingleNode("./CustomerRef/FullName") Is Nothing Then .CustomerRef_FullName = itemLineNode.SelectSingleNode("./CustomerRef/FullName").InnerText
                            End If
                            'ClassRef
                            If Not itemLineNode.SelectSingleNode("./ClassRef") Is Nothing Then
                                If Not itemLineNode.SelectSingleNode("./ClassRef/ListID") Is Nothing Then .ClassRef_ListID = itemLineNode.SelectSingleNode("./ClassRef/ListID").InnerText
                                If Not itemLineNode.SelectSingleNode("./ClassRef/FullName") Is Nothing Then .ClassRef_FullName = itemLineNode.SelectSingleNode("./ClassRef/FullName").InnerText
                            End If
                            'SalesTaxCodeRef
                            If Not itemLineNode.SelectSingleNode("./SalesTaxCodeRef") Is Nothing Then
                                If Not itemLineNode.SelectSingleNode("./SalesTaxCodeRef/ListID") Is Nothing Then .SalesTaxCodeRef_ListID = itemLineNode.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                                If Not itemLineNode.SelectSingleNode("./SalesTaxCodeRef/FullName") Is Nothing Then .SalesTaxCodeRef_FullName = itemLineNode.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                            End If
                            If Not itemLineNode.SelectSingleNode("./BillableStatus") Is Nothing Then .BillableStatus = itemLineNode.SelectSingleNode("./BillableStatus").InnerText
                            ' LinkToTxnTxnID and LinkToTxnTxnLineID feed LinkedTxnID and
                            ' LinkedTxnLineID on the line; these per-line links are kept apart
                            ' from the bill-level LinkedTxn list built earlier.
                            If Not itemLineNode.SelectSingleNode("./LinkToTxnTxnID") Is Nothing Then .LinkedTxnID = itemLineNode.SelectSingleNode("./LinkToTxnTxnID").InnerText
                            If Not itemLineNode.SelectSingleNode("./LinkToTxnTxnLineID") Is Nothing Then .LinkedTxnLineID = itemLineNode.SelectSingleNode("./LinkToTxnTxnLineID").InnerText

                            ' This DataExtRet loop runs inside the With on objItemLineRet, so each
                            ' .CustomFieldN targets the item line, unlike the expense loop, which
                            ' names its object because it sits after that line's End With.
                            Dim dataExtRetList As XmlNodeList = itemLineNode.SelectNodes("./DataExtRet")
                            If Not dataExtRetList Is Nothing Then
                                Dim iLoop7 As Integer = 0
                                For iLoop7 = 0 To dataExtRetList.Count - 1
                                    Dim dataExtRet As XmlNode = dataExtRetList.Item(iLoop7)
                                    ' Same positional mapping as for expense lines: index 0 fills
                                    ' CustomField1 and index 14 fills CustomField15, each as
                                    ' "name:value".
                                    Select Case iLoop7
                                        Case 0
                                            ' DataExtName and DataExtValue are read without a
                                            ' Nothing check here as well, so a DataExtRet lacking
                                            ' either element ends the whole bill in the Catch.
                                            .CustomField1 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                            Exit Select
                                        Case 1
                                            .CustomField2 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                            Exit Select
                                        Case 2
                                            .CustomField3 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                            Exit Select
                                        Case 3
                                            .CustomField4 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                            Exit Select
                                        Case 4
                                            .CustomField5 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                            Exit Select
                                        Case 5
                                            .CustomField6 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                            Exit Select
                                        Case 6
                                            .CustomField7 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                            Exit Select
                                        Case 7
                                            .CustomField8 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                            Exit Select
                                        Case 8
                                            .CustomField9 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                            Exit Select
                                        Case 9
                                            .CustomField10 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                            Exit Select
                                        Case 10
                                            .CustomField11 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                            Exit Select
                                        Case 11
                                            .CustomField12 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                            Exit Select
                                        Case 12
                                            .CustomField13 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                            Exit Select
                                        Case 13
                                            .CustomField14 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                            Exit Select
                                        Case 14
                                            .CustomField15 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                            Exit Select
                                        ' From the sixteenth DataExtRet onward nothing is stored
                                        ' for this item line.
                                        Case Else
                                            'Handles overflow
                                    End Select
                                Next
                            End If
                        End With
                        ' Placed after End With, so .TxnID resolves to objBill and the item line
                        ' is keyed to the bill.
                        objItemLineRet.PARENT_IDKEY = .TxnID
                        ' SeqNum numbers only the direct item lines, from 1, in document order.
                        objItemLineRet.SeqNum = iLoop3 + 1
                        ' Every direct item line is appended, even one without a TxnLineID, unlike
                        ' the expense lines.
                        .itemLineRetList.Add(objItemLineRet)
                    Next
                End If
                ' Each ItemGroupLineRet becomes one ItemGroupLineRet object with its own list of
                ' nested item lines, which go into the group's itemLineRetList rather than the
                ' bill's.
                Dim itemGroupLineRetList As XmlNodeList = BillRet.SelectNodes("./ItemGroupLineRet")
                If Not itemGroupLineRetList Is Nothing Then
                    Dim iLoop4 As Integer = 0
                    Dim objItemGroupLineRet As New ItemGroupLineRet
                    For iLoop4 = 0 To itemGroupLineRetList.Count - 1
                        ' A new group object per pass keeps each group and its nested list
                        ' separate.
                        objItemGroupLineRet = New ItemGroupLineRet
                        Dim itemGroupLineNode As XmlNode = itemGroupLineRetList.Item(iLoop4)
                        With objItemGroupLineRet
                            ' The group's TxnLineID is read here, before its inner item loop,
                            ' because each nested item line copies it as GroupPARENT_IDKEY.
                            If Not itemGroupLineNode.SelectSingleNode("./TxnLineID") Is Nothing Then .TxnLineID = itemGroupLineNode.SelectSingleNode("./TxnLineID").InnerText
                            'ItemGroupRef
                            If Not itemGroupLineNode.SelectSingleNode("./ItemGroupRef") Is Nothing Then
                                ' The ItemGroupRef pair identifies the group's item with the same
                                ' ListID and FullName pattern as the other references.
                                If Not itemGroupLineNode.SelectSingleNode("./ItemGroupRef/ListID") Is Nothing Then .ItemGroupRef_ListID = itemGroupLineNode.SelectSingleNode("./ItemGroupRef/ListID").InnerText
                                If Not itemGroupLineNode.SelectSingleNode("./ItemGroupRef/FullName") Is Nothing Then .ItemGroupRef_FullName = itemGroupLineNode.SelectSingleNode("./ItemGroupRef/FullName").InnerText
                            End If
                            If Not itemGroupLineNode.SelectSingleNode("./Desc") Is Nothing Then .Desc = itemGroupLineNode.SelectSingleNode("./Desc").InnerText
                            If Not itemGroupLineNode.SelectSingleNode("./Quantity") Is Nothing Then .Quantity = itemGroupLineNode.SelectSingleNode("./Quantity").InnerText
                            If Not itemGroupLineNode.SelectSingleNode("./UnitOfMeasure") Is Nothing Then .UnitOfMeasure = itemGroupLineNode.SelectSingleNode("./UnitOfMeasure").InnerText
                            ' TotalAmount is the group's own element text; it is not summed from
                            ' the nested lines here.
                            If Not itemGroupLineNode.SelectSingleNode("./TotalAmount") Is Nothing Then .TotalAmount = itemGroupLineNode.SelectSingleNode("./TotalAmount").InnerText
                            'DataExtRet
                            Dim dataExtRetList As XmlNodeList = itemGroupLineNode.SelectNodes("./DataExtRet")
                            ' Group-level custom fields are filled by position into CustomField1
                            ' to CustomField15 of the group object, separately from the custom
                            ' fields of its nested lines.
                            If Not dataExtRetList Is Nothing Then
                                Dim iLoop6 As Integer = 0
                                For iLoop6 = 0 To dataExtRetList.Count - 1
                                    Dim dataExtRet As XmlNode = dataExtRetList.Item(iLoop6)
                                    Select Case iLoop6
                                        Case 0
                                            ' Same "name:value" join as the line-level fields,
                                            ' with no Nothing check on either element, so a
                                            ' missing part sends the whole bill to the Catch.
                                            objItemGroupLineRet.CustomField1 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                            Exit Select
                                        Case 1
                                            objItemGroupLineRet.CustomField2 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                            Exit Select
                                        Case 2
                                            objItemGroupLineRet.CustomField3 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                            Exit Select
                                        Case 3
                                            objItemGroupLineRet.CustomField4 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                            Exit Select
                                        Case 4
                                            objItemGroupLineRet.CustomField5 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                            Exit Select
                                        Case 5
                                            objItemGroupLineRet.CustomField6 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                            Exit Select
                                        Case 6
                                            objItemGroupLineRet.CustomField7 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                            Exit Select
                                        Case 7
                                            objItemGroupLineRet.CustomField8 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                            Exit Select
                                        Case 8
                                            objItemGroupLineRet.CustomField9 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                            Exit Select
                                        Case 9
                                            objItemGroupLineRet.CustomField10 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                            Exit Select
                                        Case 10
                                            objItemGroupLineRet.CustomField11 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                            Exit Select
                                        Case 11
                                            objItemGroupLineRet.CustomField12 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                            Exit Select
                                        Case 12
                                            objItemGroupLineRet.CustomField13 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                            Exit Select
                                        Case 13
                                            objItemGroupLineRet.CustomField14 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                            Exit Select
                                        Case 14
                                            objItemGroupLineRet.CustomField15 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                            Exit Select
                                        ' Extensions past the fifteenth on a group are ignored.
                                        Case Else
                                            'Handles overflow
                                    End Select
                                Next
                            End If
                        End With
                        ' PARENT_IDKEY is the bill's TxnID, and SeqNum is the group's 1-based
                        ' position among the bill's groups, numbered apart from the direct item
                        ' lines; the first group gets 1 even when direct item lines come before
                        ' it.
                        objItemGroupLineRet.PARENT_IDKEY = .TxnID
                        objItemGroupLineRet.SeqNum = iLoop4 + 1
                        ' Only the ItemLineRet children of this group element are selected, so
                        ' each nested line belongs to exactly one group.
                        Dim itemLineRetList2 As XmlNodeList = itemGroupLineNode.SelectNodes("./ItemLineRet")
                        If Not itemLineRetList2 Is Nothing Then
                            Dim objItemLineRet As New ItemLineRet
                            Dim iLoop5 As Integer = 0
                            For iLoop5 = 0 To itemLineRetList2.Count - 1
                                Dim itemLineNode As XmlNode = itemLineRetList2.Item(iLoop5)
                                ' A new ItemLineRet per nested element keeps the group's entries
                                ' separate, as in the direct item loop.
                                objItemLineRet = New ItemLineRet
                                With objItemLineRet
                                    ' Nested lines are read with the same field set as direct item
                                    ' lines, so a field added to one block has to be added to the
                                    ' other for the two kinds of line to match.
                                    If Not itemLineNode.SelectSingleNode("./TxnLineID") Is Nothing Then .TxnLineID = itemLineNode.SelectSingleNode("./TxnLineID").InnerText
                                    'ItemRef
                                    If Not itemLineNode.SelectSingleNode("./ItemRef") Is Nothing Then
                                        If Not itemLineNode.SelectSingleNode("./ItemRef/ListID") Is Nothing Then .ItemRef_ListID = itemLineNode.SelectSingleNode("./ItemRef/ListID").InnerText
                                        If Not itemLineNode.SelectSingleNode("./ItemRef/FullName") Is Nothing Then .ItemRef_FullName = itemLineNode.SelectSingleNode("./ItemRef/FullName").InnerText
                                    End If
                                    'SalesRepRef
                                    If Not itemLineNode.SelectSingleNode("./SalesRepRef") Is Nothing Then
                                        If Not itemLineNode.SelectSingleNode("./SalesRepRef/ListID") Is Nothing Then .SalesRepRef_ListID = itemLineNode.SelectSingleNode("./SalesRepRef/ListID").InnerText
                                        If Not itemLineNode.SelectSingleNode("./SalesRepRef/FullName") Is Nothing Then .SalesRepRef_FullName = itemLineNode.SelectSingleNode("./SalesRepRef/FullName").InnerText
                                    End If
                                    ' The inventory site and location references are again stored
                                    ' under the shorter InvSiteRef and InvSiteLocRef property
                                    ' names.
                                    If Not itemLineNode.SelectSingleNode("./InventorySiteRef") Is Nothing Then
                                        If Not itemLineNode.SelectSingleNode("./InventorySiteRef/ListID") Is Nothing Then .InvSiteRef_ListID = itemLineNode.SelectSingleNode("./InventorySiteRef/ListID").InnerText
                                        If Not itemLineNode.SelectSingleNode("./InventorySiteRef/FullName") Is Nothing Then .InvSiteRef_FullName = itemLineNode.SelectSingleNode("./InventorySiteRef/FullName").InnerText
                                    End If
                                    If Not itemLineNode.SelectSingleNode("./InventorySiteLocationRef") Is Nothing Then
                                        If Not itemLineNode.SelectSingleNode("./InventorySiteLocationRef/ListID") Is Nothing Then .InvSiteLocRef_ListID = itemLineNode.SelectSingleNode("./InventorySiteLocationRef/ListID").InnerText
                                        If Not itemLineNode.SelectSingleNode("./InventorySiteLocationRef/FullName") Is Nothing Then .InvSiteLocRef_FullName = itemLineNode.SelectSingleNode("./InventorySiteLocationRef/FullName").InnerText
                                    End If
                                    If Not itemLineNode.SelectSingleNode("./SerialNumber") Is Nothing Then .SerialNumber = itemLineNode.SelectSingleNode("./SerialNumber").InnerText
                                    If Not itemLineNode.SelectSingleNode("./LotNumber") Is Nothing Then .LotNumber = itemLineNode.SelectSingleNode("./LotNumber").InnerText
                                    If Not itemLineNode.SelectSingleNode("./Desc") Is Nothing Then .Desc = itemLineNode.SelectSingleNode("./Desc").InnerText
                                    If Not itemLineNode.SelectSingleNode("./Quantity") Is Nothing Then .Quantity = itemLineNode.SelectSingleNode("./Quantity").InnerText
                                    If Not itemLineNode.SelectSingleNode("./UnitOfMeasure") Is Nothing Then .UnitOfMeasure = itemLineNode.SelectSingleNode("./UnitOfMeasure").InnerText
                                    If Not itemLineNode.SelectSingleNode("./Cost") Is Nothing Then .Cost = itemLineNode.SelectSingleNode("./Cost").InnerText
                                    ' Amounts on nested lines are copied as text and are not
                                    ' checked against the group's TotalAmount.
                                    If Not itemLineNode.SelectSingleNode("./Amount") Is Nothing Then .Amount = itemLineNode.SelectSingleNode("./Amount").InnerText
                                    'CustomerRef
                                    If Not itemLineNode.SelectSingleNode("./CustomerRef") Is Nothing Then
                                        If Not itemLineNode.SelectSingleNode("./CustomerRef/ListID") Is Nothing Then .CustomerRef_ListID = itemLineNode.SelectSingleNode("./CustomerRef/ListID").InnerText
                                        If Not itemLineNode.SelectSingleNode("./CustomerRef/FullName") Is Nothing Then .CustomerRef_FullName = itemLineNode.SelectSingleNode("./CustomerRef/FullName").InnerText
                                    End If
                                    'ClassRef
                                    If Not itemLineNode.SelectSingleNode("./ClassRef") Is Nothing Then
                                        If Not itemLineNode.SelectSingleNode("./ClassRef/ListID") Is Nothing Then .ClassRef_ListID = itemLineNode.SelectSingleNode("./ClassRef/ListID").InnerText
                                        If Not itemLineNode.SelectSingleNode("./ClassRef/FullName") Is Nothing Then .ClassRef_FullName = itemLineNode.SelectSingleNode("./ClassRef/FullName").InnerText
                                    End If
                                    'SalesTaxCodeRef
                                    If Not itemLineNode.SelectSingleNode("./SalesTaxCodeRef") Is Nothing Then
                                        If Not itemLineNode.SelectSingleNode("./SalesTaxCodeRef/ListID") Is Nothing Then .SalesTaxCodeRef_ListID = itemLineNode.SelectSingleNode("./SalesTaxCodeRef/ListID").InnerText
                                        If Not itemLineNode.SelectSingleNode("./SalesTaxCodeRef/FullName") Is Nothing Then .SalesTaxCodeRef_FullName = itemLineNode.SelectSingleNode("./SalesTaxCodeRef/FullName").InnerText
                                    End If
                                    If Not itemLineNode.SelectSingleNode("./BillableStatus") Is Nothing Then .BillableStatus = itemLineNode.SelectSingleNode("./BillableStatus").InnerText
                                    ' Per-line transaction links are read for nested lines just as
                                    ' for direct ones.
                                    If Not itemLineNode.SelectSingleNode("./LinkToTxnTxnID") Is Nothing Then .LinkedTxnID = itemLineNode.SelectSingleNode("./LinkToTxnTxnID").InnerText
                                    If Not itemLineNode.SelectSingleNode("./LinkToTxnTxnLineID") Is Nothing Then .LinkedTxnLineID = itemLineNode.SelectSingleNode("./LinkToTxnTxnLineID").InnerText

                                    ' Nested-line custom fields are filled on the nested
                                    ' ItemLineRet through the enclosing With, using the same
                                    ' positional mapping.
                                    Dim dataExtRetList As XmlNodeList = itemLineNode.SelectNodes("./DataExtRet")
                                    If Not dataExtRetList Is Nothing Then
                                        Dim iLoop7 As Integer = 0
                                        For iLoop7 = 0 To dataExtRetList.Count - 1
                                            Dim dataExtRet As XmlNode = dataExtRetList.Item(iLoop7)
                                            Select Case iLoop7
                                                Case 0
                                                    ' Each nested-line custom field is stored as
                                                    ' "name:value", read without a Nothing check on
                                                    ' either element.
                                                    .CustomField1 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                                    Exit Select
                                                Case 1
                                                    .CustomField2 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                                    Exit Select
                                                Case 2
                                                    .CustomField3 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                                    Exit Select
                                                Case 3
                                                    .CustomField4 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                                    Exit Select
                                                Case 4
                                                    .CustomField5 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                                    Exit Select
                                                Case 5
                                                    .CustomField6 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                                    Exit Select
                                                Case 6
                                                    .CustomField7 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                                    Exit Select
                                                Case 7
                                                    .CustomField8 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                                    Exit Select
                                                Case 8
                                                    .CustomField9 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                                    Exit Select
                                                Case 9
                                                    .CustomField10 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                                    Exit Select
                                                Case 10
                                                    .CustomField11 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                                    Exit Select
                                                Case 11
                                                    .CustomField12 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                                    Exit Select
                                                Case 12
                                                    .CustomField13 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                                    Exit Select
                                                Case 13
                                                    .CustomField14 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                                    Exit Select
                                                Case 14
                                                    .CustomField15 = dataExtRet.SelectSingleNode("./DataExtName").InnerText & ":" & dataExtRet.SelectSingleNode("./DataExtValue").InnerText
                                                    Exit Select
                                                ' The sixteenth and later extensions on a nested
                                                ' line are ignored.
                                                Case Else
                                                    'Handles overflow
                                            End Select
                                        Next
                                    End If
                                End With
                                ' Nested lines carry two keys: PARENT_IDKEY is the bill's TxnID,
                                ' from the outer With on objBill, and GroupPARENT_IDKEY is the
                                ' group's TxnLineID read earlier, or whatever that property
                                ' started with if the group had no TxnLineID element.
                                objItemLineRet.PARENT_IDKEY = .TxnID
                                objItemLineRet.GroupPARENT_IDKEY = objItemGroupLineRet.TxnLineID
                                ' SeqNum restarts at 1 in each group; for example, the second line
                                ' of any group gets 2, whatever the group's own SeqNum.
                                objItemLineRet.SeqNum = iLoop5 + 1
                                ' Every nested line is appended to its group, with no TxnLineID
                                ' test.
                                objItemGroupLineRet.itemLineRetList.Add(objItemLineRet)
                            Next
                        End If
                        ' The group is appended only after its nested lines are read, so it is
                        ' complete when it enters the bill's itemGroupLineRetList.
                        .itemGroupLineRetList.Add(objItemGroupLineRet)
                    Next
                End If
            End With
            ' Reached only when every step above has succeeded; because the bill is appended last,
            ' _billList never receives a half-built bill from this method.
            _billList.Add(objBill)
        Catch ex As Exception

            ' The exception is caught and not rethrown, so the caller sees no error and carries on
            ' with its next node. The message goes to glog with the method name appended; for
            ' example, a missing DataExtValue gives "Object reference not set to an instance of an
            ' object. Method: WalkBillRet".
            glog.LogEntry(gError, ex.Message & ". Method: WalkBillRet", gMyName, False)
            ' NewError also gets the exception message, together with TableNameQB, the method
            ' name, an empty string and Nothing; what it records is decided inside NewError.
            NewError(TableNameQB, "WalkBillRet", ex.Message, "", Nothing)
        End Try

    End Sub


End Class
