' Turns one vendor-credit XML element into a VendorCredit object, including its linked
' transactions, expense lines, item lines and item group lines, and appends it to the caller's
' list. Header fields are read first by relative XPath. Each repeated child element is then walked
' in document order: one child object is built per element, stamped with the credit's TxnID as
' PARENT_IDKEY and a 1-based SeqNum, and added to the matching list on the credit. Item group
' lines hold their own nested item lines, which are also stamped with the group's TxnLineID. The
' credit reaches the caller's list only if every step succeeds; on any exception the error is
' logged and reported and that credit is left out.
Option Strict Off
Option Explicit On

Imports System.Xml
Imports System.Data.OleDb
Imports System.Data.Common
Imports System.Data.SqlClient
Partial Public Class VendorCredits

    ''' <summary>
    ''' Handles exactly one credit element per call and appends at most one VendorCredit to
    ''' _vendorCreditList. The caller owns that list and must pass a non-Nothing instance. If it
    ''' were Nothing, the Add at the very end would throw and be caught here, so the credit would be
    ''' reported as an error rather than returned. The method returns nothing itself; success is
    ''' seen only as one more entry in the list.
    ''' </summary>
    Private Sub WalkVendorCreditRet(ByVal VendorCreditRet As XmlNode, ByVal _vendorCreditList As List(Of VendorCredit))

        ' The single Try wraps the whole walk, from the first field read to the final Add. Any
        ' failure in any section, for example a missing DataExtName, ends the walk for this
        ' credit. Because the Add to the caller's list is the last step, a partly filled credit
        ' never reaches the list.
        Try
            ' gCancel is checked only here, on entry. Once the walk has started, setting the flag
            ' does not stop it, so the current credit is always finished (or fails) as a whole.
            ' Callers that loop over many credits get a stop between credits, not inside one.
            If gCancel = True Then
                Exit Sub
            End If

            ' A Nothing element returns quietly: nothing is added, nothing is logged and NewError
            ' is not called. This differs from a malformed element, which goes through the Catch
            ' and is reported.
            If VendorCreditRet Is Nothing Then
                Exit Sub
            End If

            ' A new VendorCredit is built on each call, so no state carries over between credits.
            ' Inside the With, a bare leading dot refers to nObj. Nested With blocks later change
            ' that target, which is why child code names nObj explicitly. Any field whose element
            ' is absent keeps whatever value VendorCredit gives it on construction.
            Dim nObj As New VendorCredit
            With nObj

                'Get value of TxnID
                Dim TxnID As XmlNode = VendorCreditRet.SelectSingleNode("./TxnID")
                ' Each field follows the same pattern: SelectSingleNode looks up a direct child by
                ' relative path. An absent element leaves the property untouched. An element that
                ' is present but empty assigns an empty string, because its InnerText is "". If
                ' the child appears twice, SelectSingleNode returns the first one. TxnID must be
                ' read before any child section, because every child later copies nObj.TxnID as
                ' its PARENT_IDKEY.
                If Not TxnID Is Nothing Then .TxnID = TxnID.InnerText

                'Get value of TimeCreated
                Dim TimeCreated As XmlNode = VendorCreditRet.SelectSingleNode("./TimeCreated")
                ' TimeCreated and TimeModified are copied as raw text with no parsing here. Any
                ' date or time interpretation depends on the property type of VendorCredit and on
                ' how the value is used later.
                If Not TimeCreated Is Nothing Then .TimeCreated = TimeCreated.InnerText

                'Get value of TimeModified
                Dim TimeModified As XmlNode = VendorCreditRet.SelectSingleNode("./TimeModified")
                If Not TimeModified Is Nothing Then .TimeModified = TimeModified.InnerText

                'Get value of EditSequence
                Dim EditSequence As XmlNode = VendorCreditRet.SelectSingleNode("./EditSequence")
                ' EditSequence is stored as text exactly as received, alongside TxnID. No
                ' comparison or validation of it is done in this method.
                If Not EditSequence Is Nothing Then .EditSequence = EditSequence.InnerText

                'Get value of TxnNumber
                Dim TxnNumber As XmlNode = VendorCreditRet.SelectSingleNode("./TxnNumber")
                ' TxnNumber is copied as text. Under Option Strict Off, if the property is
                ' numeric, the string is converted at run time. Text that cannot convert would
                ' throw and send the whole credit to the Catch.
                If Not TxnNumber Is Nothing Then .TxnNumber = TxnNumber.InnerText

                'Get value of VendorRef
                Dim VendorRef As XmlNode = VendorCreditRet.SelectSingleNode("./VendorRef")
                ' Reference blocks first test that the ref element exists, then read ListID and
                ' FullName by their full paths from the credit node. Those paths reach the same
                ' elements a lookup under the ref node would. If the ref is absent, both fields
                ' are skipped. If it holds only FullName, ListID keeps its default while FullName
                ' is set.
                If Not VendorRef Is Nothing Then
                    'Get value of ListID
                    Dim VendorRef_ListID As XmlNode = VendorCreditRet.SelectSingleNode("./VendorRef/ListID")
                    If Not VendorRef_ListID Is Nothing Then .VendorRef_ListID = VendorRef_ListID.InnerText
                    'Get value of FullName
                    Dim VendorRef_FullName As XmlNode = VendorCreditRet.SelectSingleNode("./VendorRef/FullName")
                    If Not VendorRef_FullName Is Nothing Then .VendorRef_FullName = VendorRef_FullName.InnerText
                End If

                'Get value of APAccountRef
                Dim APAccountRef As XmlNode = VendorCreditRet.SelectSingleNode("./APAccountRef")
                ' The AP account reference uses the same two-step pattern. Its ListID and FullName
                ' land in the APAccountRef_ prefixed properties, so they cannot be confused with
                ' the vendor's pair.
                If Not APAccountRef Is Nothing Then
                    'Get value of ListID
                    Dim APAccountRef_ListID As XmlNode = VendorCreditRet.SelectSingleNode("./APAccountRef/ListID")
                    If Not APAccountRef_ListID Is Nothing Then .APAccountRef_ListID = APAccountRef_ListID.InnerText
                    'Get value of FullName
                    Dim APAccountRef_FullName As XmlNode = VendorCreditRet.SelectSingleNode("./APAccountRef/FullName")
                    If Not APAccountRef_FullName Is Nothing Then .APAccountRef_FullName = APAccountRef_FullName.InnerText
                End If

                'Get value of IsTaxIncluded
                Dim IsTaxIncluded As XmlNode = VendorCreditRet.SelectSingleNode("./IsTaxIncluded")
                ' IsTaxIncluded is assigned straight from its text. With Option Strict Off, a
                ' non-String property receives a run-time conversion of that text. A value the
                ' conversion rejects would raise an exception here and drop the whole credit
                ' through the Catch.
                If Not IsTaxIncluded Is Nothing Then .IsTaxIncluded = IsTaxIncluded.InnerText

                'Get value of SalesTaxCodeRef
                Dim SalesTaxCodeRef As XmlNode = VendorCreditRet.SelectSingleNode("./SalesTaxCodeRef")
                ' The header-level sales tax code ref fills nObj's SalesTaxCodeRef_ properties.
                ' Expense and item lines later read their own SalesTaxCodeRef into their own
                ' objects, so the header value is never copied down to them.
                If Not SalesTaxCodeRef Is Nothing Then
                    'Get value of ListID
                    Dim SalesTaxCodeRef_ListID As XmlNode = VendorCreditRet.SelectSingleNode("./SalesTaxCodeRef/ListID")
                    If Not SalesTaxCodeRef_ListID Is Nothing Then .SalesTaxCodeRef_ListID = SalesTaxCodeRef_ListID.InnerText
                    'Get value of FullName
                    Dim SalesTaxCodeRef_FullName As XmlNode = VendorCreditRet.SelectSingleNode("./SalesTaxCodeRef/FullName")
                    If Not SalesTaxCodeRef_FullName Is Nothing Then .SalesTaxCodeRef_FullName = SalesTaxCodeRef_FullName.InnerText
                End If

                'Get value of TxnDate
                Dim TxnDate As XmlNode = VendorCreditRet.SelectSingleNode("./TxnDate")
                ' The header TxnDate is kept as text. Linked transactions carry their own TxnDate,
                ' read separately from each LinkedTxn element.
                If Not TxnDate Is Nothing Then .TxnDate = TxnDate.InnerText

                'Get value of CreditAmount
                Dim CreditAmount As XmlNode = VendorCreditRet.SelectSingleNode("./CreditAmount")
                ' CreditAmount is copied as text and not checked against the sum of expense or
                ' item line amounts. Whatever the element says is stored, even if the lines add up
                ' differently.
                If Not CreditAmount Is Nothing Then .CreditAmount = CreditAmount.InnerText

                'Get value of CurrencyRef
                Dim CurrencyRef As XmlNode = VendorCreditRet.SelectSingleNode("./CurrencyRef")
                ' CurrencyRef follows the usual ref pattern. Credits without this element simply
                ' leave both CurrencyRef_ properties at their defaults.
                If Not CurrencyRef Is Nothing Then
                    'Get value of ListID
                    Dim CurrencyRef_ListID As XmlNode = VendorCreditRet.SelectSingleNode("./CurrencyRef/ListID")
                    If Not CurrencyRef_ListID Is Nothing Then .CurrencyRef_ListID = CurrencyRef_ListID.InnerText
                    'Get value of FullName
                    Dim CurrencyRef_FullName As XmlNode = VendorCreditRet.SelectSingleNode("./CurrencyRef/FullName")
                    If Not CurrencyRef_FullName Is Nothing Then .CurrencyRef_FullName = CurrencyRef_FullName.InnerText
                End If

                'Get value of ExchangeRate
                Dim ExchangeRate As XmlNode = VendorCreditRet.SelectSingleNode("./ExchangeRate")
                ' ExchangeRate and CreditAmountInHomeCurrency are read as independent values.
                ' Nothing here multiplies CreditAmount by ExchangeRate, so the home-currency
                ' figure is exactly what the element holds.
                If Not ExchangeRate Is Nothing Then .ExchangeRate = ExchangeRate.InnerText

                'Get value of CreditAmountInHomeCurrency
                Dim CreditAmountInHomeCurrency As XmlNode = VendorCreditRet.SelectSingleNode("./CreditAmountInHomeCurrency")
                If Not CreditAmountInHomeCurrency Is Nothing Then .CreditAmountInHomeCurrency = CreditAmountInHomeCurrency.InnerText

                'Get value of RefNumber
                Dim RefNumber As XmlNode = VendorCreditRet.SelectSingleNode("./RefNumber")
                ' RefNumber is the credit's own reference text. Each LinkedTxn has its own
                ' RefNumber, which is read from that LinkedTxn element instead.
                If Not RefNumber Is Nothing Then .RefNumber = RefNumber.InnerText

                'Get value of Memo
                Dim Memo As XmlNode = VendorCreditRet.SelectSingleNode("./Memo")
                ' The header Memo uses the local name Memo. The expense-line reader later uses
                ' Memo1 because a nested block may not reuse a name already declared in its
                ' enclosing block in Visual Basic.
                If Not Memo Is Nothing Then .Memo = Memo.InnerText

                'Get value of OpenAmount
                Dim OpenAmount As XmlNode = VendorCreditRet.SelectSingleNode("./OpenAmount")
                ' OpenAmount is copied as text, independent of CreditAmount and of the linked
                ' transaction amounts read below.
                If Not OpenAmount Is Nothing Then .OpenAmount = OpenAmount.InnerText

                'Get value of ExternalGUID
                Dim ExternalGUID As XmlNode = VendorCreditRet.SelectSingleNode("./ExternalGUID")
                ' ExternalGUID is stored as received, without any check that it is a well-formed
                ' GUID.
                If Not ExternalGUID Is Nothing Then .ExternalGUID = ExternalGUID.InnerText

                'Get value of LinkedTxn
                Dim LinkedTxnList As XmlNodeList = VendorCreditRet.SelectNodes("./LinkedTxn")
                ' With zero LinkedTxn elements, Count - 1 is -1, so the range 0 To -1 runs no
                ' passes and linkedTxnList is left as constructed. "./LinkedTxn" matches direct
                ' children only, so elements nested deeper are not collected here.
                If Not LinkedTxnList Is Nothing Then
                    ' This instance is replaced on the first pass, before any field is written, so
                    ' it is never added to a list.
                    Dim rptObjLinkedTxn As New LinkedTxn
                    ' The counter serves as both the list index and the source of SeqNum, so
                    ' SeqNum always follows document order.
                    Dim iLinkedTxnCounter As Integer = 0
                    ' The loop relies on the node list's Count as read when the loop starts. The
                    ' XML is only read, never changed, during the walk, so the count stays valid.
                    For iLinkedTxnCounter = 0 To LinkedTxnList.Count - 1

                        ' A fresh object per element is required because the list stores
                        ' references. Reusing one instance would leave every entry pointing at the
                        ' same object, holding the last element's values.
                        rptObjLinkedTxn = New LinkedTxn
                        ' Item(i) returns elements in document order, so the first LinkedTxn in
                        ' the XML becomes SeqNum 1.
                        Dim LinkedTxnRet As XmlNode = LinkedTxnList.Item(iLinkedTxnCounter)

                        'Get value of TxnID
                        With rptObjLinkedTxn
                            ' The suffixed name TxnID1 avoids the header's TxnID local, which is
                            ' still in scope in this enclosing block. Inside this With, the dot
                            ' writes to the linked transaction's TxnID, not the credit's.
                            Dim TxnID1 As XmlNode = LinkedTxnRet.SelectSingleNode("./TxnID")
                            If Not TxnID1 Is Nothing Then .TxnID = TxnID1.InnerText

                            'Get value of TxnType
                            Dim TxnType As XmlNode = LinkedTxnRet.SelectSingleNode("./TxnType")
                            ' TxnType is copied as text. No branching on the transaction type
                            ' happens here, so every linked type is handled the same way.
                            If Not TxnType Is Nothing Then .TxnType = TxnType.InnerText

                            'Get value of TxnDate
                            Dim TxnDate1 As XmlNode = LinkedTxnRet.SelectSingleNode("./TxnDate")
                            ' TxnDate1 holds the linked transaction's own date. It is kept apart
                            ' from the header TxnDate for the same scoping reason as TxnID1.
                            If Not TxnDate1 Is Nothing Then .TxnDate = TxnDate1.InnerText

                            'Get value of RefNumber
                            Dim RefNumber1 As XmlNode = LinkedTxnRet.SelectSingleNode("./RefNumber")
                            ' The linked transaction's RefNumber is read from the LinkedTxn
                            ' element and does not overwrite the credit's RefNumber.
                            If Not RefNumber1 Is Nothing Then .RefNumber = RefNumber1.InnerText

                            'Get value of LinkType
                            Dim LinkType As XmlNode = LinkedTxnRet.SelectSingleNode("./LinkType")
                            ' LinkType is copied as text with no interpretation in this method.
                            If Not LinkType Is Nothing Then .LinkType = LinkType.InnerText

                            'Get value of Amount
                            Dim Amount As XmlNode = LinkedTxnRet.SelectSingleNode("./Amount")
                            ' The linked Amount is stored per entry. Nothing here totals these
                            ' amounts or compares them with OpenAmount.
                            If Not Amount Is Nothing Then .Amount = Amount.InnerText

                            ' PARENT_IDKEY copies the credit's TxnID, read near the top of the
                            ' method. If the credit had no TxnID element, every child gets
                            ' whatever default nObj.TxnID holds, so children of such credits share
                            ' one key.
                            .PARENT_IDKEY = nObj.TxnID
                            ' SeqNum is 1-based. For example, a credit with three LinkedTxn
                            ' elements gives counters 0, 1 and 2, which become SeqNum 1, 2 and 3.
                            .SeqNum = iLinkedTxnCounter + 1
                            ' The object is added only after all its fields are set. The Add
                            ' assumes VendorCredit already holds a linkedTxnList instance; a
                            ' Nothing list would throw and send the credit to the Catch.
                            nObj.linkedTxnList.Add(rptObjLinkedTxn)

                        End With

                    Next iLinkedTxnCounter
                End If

                'Get value of ExpenseLineRet
                Dim ExpenseLineRetList As XmlNodeList = VendorCreditRet.SelectNodes("./ExpenseLineRet")

                ' Expense lines are gathered the same way as linked transactions. Zero matches
                ' leave expenseLineRetList unchanged, and only direct children of the credit
                ' element are considered.
                If Not ExpenseLineRetList Is Nothing Then
                    ' This iCounter lives only in this If block. The item-line and group-line
                    ' sections each declare their own iCounter, which Visual Basic allows because
                    ' these blocks are siblings, not nested.
                    Dim iCounter As Integer = 0
                    ' The instance made here is replaced on the first pass, before any use, just
                    ' like the linked transaction holder.
                    Dim rptObjExpenseLineRetList As New ExpenseLineRet
                    For iCounter = 0 To ExpenseLineRetList.Count - 1

                        ' A new ExpenseLineRet per element keeps each list entry independent, so
                        ' no two expense lines share one object.
                        rptObjExpenseLineRetList = New ExpenseLineRet
                        ' The local named ExpenseLineRet holds the XML node. The object being
                        ' filled is rptObjExpenseLineRetList, reached through the With below.
                        Dim ExpenseLineRet As XmlNode = ExpenseLineRetList.Item(iCounter)

                        With rptObjExpenseLineRetList

                            'Get value of TxnLineID
                            Dim TxnLineID As XmlNode = ExpenseLineRet.SelectSingleNode("./TxnLineID")
                            ' TxnLineID identifies the line within the credit and is stored as
                            ' text. No other expense field depends on it here.
                            If Not TxnLineID Is Nothing Then .TxnLineID = TxnLineID.InnerText

                            'Get value of AccountRef
                            Dim AccountRef As XmlNode = ExpenseLineRet.SelectSingleNode("./AccountRef")
                            ' AccountRef follows the usual ref pattern, with paths taken from the
                            ' expense line node, so each line reads only its own account.
                            If Not AccountRef Is Nothing Then

                                'Get value of ListID
                                Dim AccountRef_ListID As XmlNode = ExpenseLineRet.SelectSingleNode("./AccountRef/ListID")
                                If Not AccountRef_ListID Is Nothing Then .AccountRef_ListID = AccountRef_ListID.InnerText

                                'Get value of FullName
                                Dim AccountRef_FullName As XmlNode = ExpenseLineRet.SelectSingleNode("./AccountRef/FullName")
                                If Not AccountRef_FullName Is Nothing Then .AccountRef_FullName = AccountRef_FullName.InnerText

                            End If

                            'Get value of Amount
                            Dim Amount As XmlNode = ExpenseLineRet.SelectSingleNode("./Amount")
                            ' The line Amount is copied as text and is not summed into any header
                            ' field.
                            If Not Amount Is Nothing Then .Amount = Amount.InnerText

                            'Get value of Memo
                            Dim Memo1 As XmlNode = ExpenseLineRet.SelectSingleNode("./Memo")
                            ' Memo1 is the line memo. It is written to the expense line object,
                            ' leaving the credit's Memo unchanged.
                            If Not Memo1 Is Nothing Then .Memo = Memo1.InnerText

                            'Get value of CustomerRef
                            Dim CustomerRef As XmlNode = ExpenseLineRet.SelectSingleNode("./CustomerRef")
                            ' CustomerRef on an expense line fills that line's CustomerRef_ pair.
                            ' When the ref is absent, both stay at their defaults.
                            If Not CustomerRef Is Nothing Then

                                'Get value of ListID
                                Dim CustomerRef_ListID As XmlNode = ExpenseLineRet.SelectSingleNode("./CustomerRef/ListID")
                                If Not CustomerRef_ListID Is Nothing Then .CustomerRef_ListID = CustomerRef_ListID.InnerText

                                'Get value of FullName
                                Dim CustomerRef_FullName As XmlNode = ExpenseLineRet.SelectSingleNode("./CustomerRef/FullName")
                                If Not CustomerRef_FullName Is Nothing Then .CustomerRef_FullName = CustomerRef_FullName.InnerText

                            End If

                            'Get value of ClassRef
                            Dim ClassRef As XmlNode = ExpenseLineRet.SelectSingleNode("./ClassRef")
                            ' ClassRef uses the same pattern and writes only to this expense line.
                            If Not ClassRef Is Nothing Then

                                'Get value of ListID
                                Dim ClassRef_ListID As XmlNode = ExpenseLineRet.SelectSingleNode("./ClassRef/ListID")
                                If Not ClassRef_ListID Is Nothing Then .ClassRef_ListID = ClassRef_ListID.InnerText

                                'Get value of FullName
                                Dim ClassRef_FullName As XmlNode = ExpenseLineRet.SelectSingleNode("./ClassRef/FullName")
                                If Not ClassRef_FullName Is Nothing Then .ClassRef_FullName = ClassRef_FullName.InnerText

                            End If

                            'Get value of SalesTaxCodeRef
                            Dim SalesTaxCodeRef1 As XmlNode = ExpenseLineRet.SelectSingleNode("./SalesTaxCodeRef")
                            ' The suffixed SalesTaxCodeRef1 name is needed because the header's
                            ' SalesTaxCodeRef local is still in scope in the enclosing block.
                            If Not SalesTaxCodeRef1 Is Nothing Then

                                'Get value of ListID
                                Dim SalesTaxCodeRef_ListID1 As XmlNode = ExpenseLineRet.SelectSingleNode("./SalesTaxCodeRef/ListID")
                                If Not SalesTaxCodeRef_ListID1 Is Nothing Then .SalesTaxCodeRef_ListID = SalesTaxCodeRef_ListID1.InnerText

                                'Get value of FullName
                                Dim SalesTaxCodeRef_FullName1 As XmlNode = ExpenseLineRet.SelectSingleNode("./SalesTaxCodeRef/FullName")
                                If Not SalesTaxCodeRef_FullName1 Is Nothing Then .SalesTaxCodeRef_FullName = SalesTaxCodeRef_FullName1.InnerText

                            End If

                            'Get value of BillableStatus
                            Dim BillableStatus As XmlNode = ExpenseLineRet.SelectSingleNode("./BillableStatus")
                            ' BillableStatus is copied as text, with no mapping to any fixed set
                            ' of values in this method.
                            If Not BillableStatus Is Nothing Then .BillableStatus = BillableStatus.InnerText

                            'Get value of SalesRepRef
                            Dim SalesRepRef As XmlNode = ExpenseLineRet.SelectSingleNode("./SalesRepRef")
                            ' SalesRepRef uses the standard ref pattern. The same name is reused
                            ' in the sibling item-line block below, which is allowed because the
                            ' two blocks do not nest.
                            If Not SalesRepRef Is Nothing Then

                                'Get value of ListID
                                Dim SalesRepRef_ListID As XmlNode = ExpenseLineRet.SelectSingleNode("./SalesRepRef/ListID")
                                If Not SalesRepRef_ListID Is Nothing Then .SalesRepRef_ListID = SalesRepRef_ListID.InnerText

                                'Get value of FullName
                                Dim SalesRepRef_FullName As XmlNode = ExpenseLineRet.SelectSingleNode("./SalesRepRef/FullName")
                                If Not SalesRepRef_FullName Is Nothing Then .SalesRepRef_FullName = SalesRepRef_FullName.InnerText

                            End If

                            'Get value of DataExtRet
                            Dim DataExtRetList1 As XmlNodeList = ExpenseLineRet.SelectNodes("./DataExtRet")
                            ' DataExtRet entries are spread over CustomField1 to CustomField15 by
                            ' position. A line with no entries leaves every CustomField at its
                            ' default.
                            If Not DataExtRetList1 Is Nothing Then

                                ' j is declared within this If block. Each DataExtRet block in the
                                ' method declares its own j for the same reason.
                                Dim j As Integer = 0

                                ' For example, three DataExtRet elements give j = 0, 1 and 2,
                                ' filling CustomField1 to CustomField3 while CustomField4 to
                                ' CustomField15 keep their defaults.
                                For j = 0 To DataExtRetList1.Count - 1

                                    ' Entries are taken in document order, so reordering
                                    ' DataExtRet elements in the XML changes which CustomField
                                    ' each one lands in.
                                    Dim DataExtRet1 As XmlNode = DataExtRetList1.Item(j)

                                    ' Each branch stores the name, a colon and the value. For
                                    ' example, DataExtName "Color" with DataExtValue "Red" becomes
                                    ' "Color:Red". If either child is missing, SelectSingleNode
                                    ' gives Nothing, reading its InnerText throws, and the whole
                                    ' credit goes to the Catch. At j = 15 and beyond, no branch
                                    ' matches, so a 16th entry onward is skipped.
                                    If j = 0 Then
                                        'Get value of DataExtName
                                        .CustomField1 = DataExtRet1.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet1.SelectSingleNode("./DataExtValue").InnerText()

                                    ElseIf j = 1 Then
                                        'Get value of DataExtName
                                        .CustomField2 = DataExtRet1.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet1.SelectSingleNode("./DataExtValue").InnerText()

                                    ElseIf j = 2 Then
                                        'Get value of DataExtName
                                        .CustomField3 = DataExtRet1.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet1.SelectSingleNode("./DataExtValue").InnerText()

                                    ElseIf j = 3 Then
                                        'Get value of DataExtName
                                        .CustomField4 = DataExtRet1.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet1.SelectSingleNode("./DataExtValue").InnerText()

                                    ElseIf j = 4 Then
                                        'Get value of DataExtName
                                        .CustomField5 = DataExtRet1.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet1.SelectSingleNode("./DataExtValue").InnerText()

                                    ElseIf j = 5 Then
                                        'Get value of DataExtName
                                        .CustomField6 = DataExtRet1.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet1.SelectSingleNode("./DataExtValue").InnerText()

                                    ElseIf j = 6 Then
                                        'Get value of DataExtName
                                        .CustomField7 = DataExtRet1.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet1.SelectSingleNode("./DataExtValue").InnerText()

                                    ElseIf j = 7 Then
                                        'Get value of DataExtName
                                        .CustomField8 = DataExtRet1.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet1.SelectSingleNode("./DataExtValue").InnerText()

                                    ElseIf j = 8 Then
                                        'Get value of DataExtName
                                        .CustomField9 = DataExtRet1.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet1.SelectSingleNode("./DataExtValue").InnerText()

                                    ElseIf j = 9 Then
                                        'Get value of DataExtName
                                        .CustomField10 = DataExtRet1.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet1.SelectSingleNode("./DataExtValue").InnerText()

                                    ElseIf j = 10 Then
                                        'Get value of DataExtName
                                        .CustomField11 = DataExtRet1.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet1.SelectSingleNode("./DataExtValue").InnerText()

                                    ElseIf j = 11 Then
                                        'Get value of DataExtName
                                        .CustomField12 = DataExtRet1.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet1.SelectSingleNode("./DataExtValue").InnerText()

                                    ElseIf j = 12 Then
                                        'Get value of DataExtName
                                        .CustomField13 = DataExtRet1.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet1.SelectSingleNode("./DataExtValue").InnerText()

                                    ElseIf j = 13 Then
                                        'Get value of DataExtName
                                        .CustomField14 = DataExtRet1.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet1.SelectSingleNode("./DataExtValue").InnerText()

                                    ElseIf j = 14 Then
                                        'Get value of DataExtName
                                        .CustomField15 = DataExtRet1.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet1.SelectSingleNode("./DataExtValue").InnerText()

                                    End If

                                Next

                            End If

                            ' The expense line is keyed to the credit's TxnID, read at the top of
                            ' the method, not to its own TxnLineID.
                            .PARENT_IDKEY = nObj.TxnID
                            ' SeqNum counts expense lines on their own. For example, the second
                            ' ExpenseLineRet gets SeqNum 2 no matter how many linked transactions
                            ' came before it.
                            .SeqNum = iCounter + 1
                            ' The line is added after its custom fields are filled. The Add
                            ' assumes expenseLineRetList was created with the VendorCredit.
                            nObj.expenseLineRetList.Add(rptObjExpenseLineRetList)

                        End With

                    Next
                End If

                'Get value of ItemLineRet
                Dim ItemLineRetList As XmlNodeList = VendorCreditRet.SelectNodes("./ItemLineRet")

                ' "./ItemLineRet" matches only direct children of the credit. Item lines nested
                ' inside ItemGroupLineRet elements are therefore not collected here; they are
                ' picked up later under their group, so no line is counted twice.
                If Not ItemLineRetList Is Nothing Then
                    ' This iCounter is a new variable, separate from the expense section's, and
                    ' again starts at 0.
                    Dim iCounter As Integer = 0
                    ' This holder is replaced on the first pass, before any field is set.
                    Dim rptObjItemLineRetList As New ItemLineRet
                    For iCounter = 0 To ItemLineRetList.Count - 1

                        ' A fresh ItemLineRet per element keeps each list entry its own object.
                        rptObjItemLineRetList = New ItemLineRet
                        ' The node local shares its name with the ItemLineRet type. The object
                        ' being filled is reached through the With that follows.
                        Dim ItemLineRet As XmlNode = ItemLineRetList.Item(iCounter)

                        With rptObjItemLineRetList
                            'Get value of TxnLineID
                            Dim TxnLineID1 As XmlNode = ItemLineRet.SelectSingleNode("./TxnLineID")
                            ' TxnLineID1 avoids a clash with TxnLineID, which is scoped to the
                            ' sibling expense block and is therefore not visible here.
                            If Not TxnLineID1 Is Nothing Then .TxnLineID = TxnLineID1.InnerText

                            'Get value of ItemRef
                            Dim ItemRef As XmlNode = ItemLineRet.SelectSingleNode("./ItemRef")
                            ' ItemRef is read by full path from the item line node. An item line
                            ' without ItemRef leaves both ItemRef_ fields at their defaults.
                            If Not ItemRef Is Nothing Then

                                'Get value of ListID
                                Dim ItemRef_ListID As XmlNode = ItemLineRet.SelectSingleNode("./ItemRef/ListID")
                                If Not ItemRef_ListID Is Nothing Then .ItemRef_ListID = ItemRef_ListID.InnerText

                                'Get value of FullName
                                Dim ItemRef_FullName As XmlNode = ItemLineRet.SelectSingleNode("./ItemRef/FullName")
                                If Not ItemRef_FullName Is Nothing Then .ItemRef_FullName = ItemRef_FullName.InnerText

                            End If

                            'Get value of SalesRepRef
                            Dim SalesRepRef As XmlNode = ItemLineRet.SelectSingleNode("./SalesRepRef")
                            ' SalesRepRef on an item line writes to that line's SalesRepRef_ pair,
                            ' separate from any expense line's values.
                            If Not SalesRepRef Is Nothing Then

                                'Get value of ListID
                                Dim SalesRepRef_ListID As XmlNode = ItemLineRet.SelectSingleNode("./SalesRepRef/ListID")
                                If Not SalesRepRef_ListID Is Nothing Then .SalesRepRef_ListID = SalesRepRef_ListID.InnerText

                                'Get value of FullName
                                Dim SalesRepRef_FullName As XmlNode = ItemLineRet.SelectSingleNode("./SalesRepRef/FullName")
                                If Not SalesRepRef_FullName Is Nothing Then .SalesRepRef_FullName = SalesRepRef_FullName.InnerText

                            End If

                            'Get value of InventorySiteRef
                            Dim InventorySiteRef As XmlNode = ItemLineRet.SelectSingleNode("./InventorySiteRef")
                            ' InventorySiteRef values land in properties prefixed InvSiteRef_. The
                            ' XML path uses the long element name while the properties use the
                            ' short prefix.
                            If Not InventorySiteRef Is Nothing Then

                                'Get value of ListID
                                Dim InvSiteRef_ListID As XmlNode = ItemLineRet.SelectSingleNode("./InventorySiteRef/ListID")
                                If Not InvSiteRef_ListID Is Nothing Then .InvSiteRef_ListID = InvSiteRef_ListID.InnerText

                                'Get value of FullName
                                Dim InvSiteRef_FullName As XmlNode = ItemLineRet.SelectSingleNode("./InventorySiteRef/FullName")
                                If Not InvSiteRef_FullName Is Nothing Then .InvSiteRef_FullName = InvSiteRef_FullName.InnerText

                            End If

                            'Get value of InventorySiteLocationRef
                            Dim InvSiteLocRef As XmlNode = ItemLineRet.SelectSingleNode("./InventorySiteLocationRef")
                            ' InventorySiteLocationRef maps to the InvSiteLocRef_ properties. As
                            ' with the site ref, the outer element must exist before its children
                            ' are read.
                            If Not InvSiteLocRef Is Nothing Then

                                'Get value of ListID
                                Dim InvSiteLocRef_ListID As XmlNode = ItemLineRet.SelectSingleNode("./InventorySiteLocationRef/ListID")
                                If Not InvSiteLocRef_ListID Is Nothing Then .InvSiteLocRef_ListID = InvSiteLocRef_ListID.InnerText

                                'Get value of FullName
                                Dim InvSiteLocRef_FullName As XmlNode = ItemLineRet.SelectSingleNode("./InventorySiteLocationRef/FullName")
                                If Not InvSiteLocRef_FullName Is Nothing Then .InvSiteLocRef_FullName = InvSiteLocRef_FullName.InnerText

                            End If

                            'Get value of SerialNumber
                            Dim SerialNumber As XmlNode = ItemLineRet.SelectSingleNode("./SerialNumber")
                            ' SerialNumber and the following LotNumber are read independently, so
                            ' a line may carry either, both or neither.
                            If Not SerialNumber Is Nothing Then .SerialNumber = SerialNumber.InnerText

                            'Get value of LotNumber
                            Dim LotNumber As XmlNode = ItemLineRet.SelectSingleNode("./LotNumber")
                            If Not LotNumber Is Nothing Then .LotNumber = LotNumber.InnerText

                            'Get value of Desc
                            Dim Desc As XmlNode = ItemLineRet.SelectSingleNode("./Desc")
                            ' Desc, Quantity, UnitOfMeasure, Cost and Amount are each copied as
                            ' text. No quantity-times-cost check is made against Amount.
                            If Not Desc Is Nothing Then .Desc = Desc.InnerText

                            'Get value of Quantity
                            Dim Quantity As XmlNode = ItemLineRet.SelectSingleNode("./Quantity")
                            If Not Quantity Is Nothing Then .Quantity = Quantity.InnerText

                            'Get value of UnitOfMeasure
                            Dim UnitOfMeasure As XmlNode = ItemLineRet.SelectSingleNode("./UnitOfMeasure")
                            If Not UnitOfMeasure Is Nothing Then .UnitOfMeasure = UnitOfMeasure.InnerText

                            'Get value of Cost
                            Dim Cost As XmlNode = ItemLineRet.SelectSingleNode("./Cost")
                            ' Cost is stored as received. With Option Strict Off, a non-String
                            ' property gets a run-time conversion, and an unconvertible value
                            ' would end the credit in the Catch.
                            If Not Cost Is Nothing Then .Cost = Cost.InnerText

                            'Get value of Amount
                            Dim Amount1 As XmlNode = ItemLineRet.SelectSingleNode("./Amount")
                            ' Amount1 is needed because this section also declares Amount names.
                            ' Here the value goes to the item line's Amount.
                            If Not Amount1 Is Nothing Then .Amount = Amount1.InnerText

                            'Get value of CustomerRef
                            Dim CustomerRef1 As XmlNode = ItemLineRet.SelectSingleNode("./CustomerRef")
                            ' CustomerRef1 fills the item line's CustomerRef_ pair. It is suffixed
                            ' because CustomerRef is scoped to the sibling expense block.
                            If Not CustomerRef1 Is Nothing Then

                                'Get value of ListID
                                Dim CustomerRef_ListID1 As XmlNode = ItemLineRet.SelectSingleNode("./CustomerRef/ListID")
                                If Not CustomerRef_ListID1 Is Nothing Then .CustomerRef_ListID = CustomerRef_ListID1.InnerText

                                'Get value of FullName
                                Dim CustomerRef_FullName1 As XmlNode = ItemLineRet.SelectSingleNode("./CustomerRef/FullName")
                                If Not CustomerRef_FullName1 Is Nothing Then .CustomerRef_FullName = CustomerRef_FullName1.InnerText

                            End If

                            'Get value of ClassRef
                            Dim ClassRef1 As XmlNode = ItemLineRet.SelectSingleNode("./ClassRef")
                            ' ClassRef1 follows the same pattern and writes only to this item
                            ' line.
                            If Not ClassRef1 Is Nothing Then

                                'Get value of ListID
                                Dim ClassRef_ListID1 As XmlNode = ItemLineRet.SelectSingleNode("./ClassRef/ListID")
                                If Not ClassRef_ListID1 Is Nothing Then .ClassRef_ListID = ClassRef_ListID1.InnerText

                                'Get value of FullName
                                Dim ClassRef_FullName1 As XmlNode = ItemLineRet.SelectSingleNode("./ClassRef/FullName")
                                If Not ClassRef_FullName1 Is Nothing Then .ClassRef_FullName = ClassRef_FullName1.InnerText

                            End If

                            'Get value of SalesTaxCodeRef
                            Dim SalesTaxCodeRef2 As XmlNode = ItemLineRet.SelectSingleNode("./SalesTaxCodeRef")
                            ' The line-level tax code is kept on the item line and is independent
                            ' of the header's SalesTaxCodeRef.
                            If Not SalesTaxCodeRef2 Is Nothing Then

                                'Get value of ListID
                                Dim SalesTaxCodeRef_ListID2 As XmlNode = ItemLineRet.SelectSingleNode("./SalesTaxCodeRef/ListID")
                                If Not SalesTaxCodeRef_ListID2 Is Nothing Then .SalesTaxCodeRef_ListID = SalesTaxCodeRef_ListID2.InnerText

                                'Get value of FullName
                                Dim SalesTaxCodeRef_FullName2 As XmlNode = ItemLineRet.SelectSingleNode("./SalesTaxCodeRef/FullName")
                                If Not SalesTaxCodeRef_FullName2 Is Nothing Then .SalesTaxCodeRef_FullName = SalesTaxCodeRef_FullName2.InnerText

                            End If

                            'Get value of BillableStatus
                            Dim BillableStatus1 As XmlNode = ItemLineRet.SelectSingleNode("./BillableStatus")
                            ' BillableStatus1 is copied as text onto the item line.
                            If Not BillableStatus1 Is Nothing Then .BillableStatus = BillableStatus1.InnerText

                            'Get value of LinkToTxnTxnID
                            Dim LinkToTxnTxnID As XmlNode = ItemLineRet.SelectSingleNode("./LinkToTxnTxnID")
                            ' The element LinkToTxnTxnID is stored in the property LinkedTxnID, so
                            ' the XML name and the property name differ.
                            If Not LinkToTxnTxnID Is Nothing Then .LinkedTxnID = LinkToTxnTxnID.InnerText

                            'Get value of LinkToTxnTxnLineID
                            Dim LinkToTxnTxnLineID As XmlNode = ItemLineRet.SelectSingleNode("./LinkToTxnTxnLineID")
                            ' LinkToTxnTxnLineID is stored in LinkedTxnLineID, pairing with the
                            ' transaction id read just above.
                            If Not LinkToTxnTxnLineID Is Nothing Then .LinkedTxnLineID = LinkToTxnTxnLineID.InnerText

                            'Get value of DataExtRet
                            Dim DataExtRetList2 As XmlNodeList = ItemLineRet.SelectNodes("./DataExtRet")
                            ' Item-line DataExtRet entries use the same positional mapping as
                            ' expense lines: the first entry goes to CustomField1, and so on, up
                            ' to 15.
                            If Not DataExtRetList2 Is Nothing Then

                                Dim j As Integer = 0

                                ' With no entries, the range 0 To -1 skips the loop, and every
                                ' CustomField on this item line keeps its default.
                                For j = 0 To DataExtRetList2.Count - 1

                                    Dim DataExtRet2 As XmlNode = DataExtRetList2.Item(j)

                                    ' Each branch joins the name, a colon and the value. A
                                    ' DataExtRet lacking DataExtName or DataExtValue throws on
                                    ' InnerText and drops the whole credit. Entries past the
                                    ' fifteenth are ignored.
                                    If j = 0 Then
                                        'Get value of DataExtName
                                        .CustomField1 = DataExtRet2.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet2.SelectSingleNode("./DataExtValue").InnerText()

                                    ElseIf j = 1 Then
                                        'Get value of DataExtName
                                        .CustomField2 = DataExtRet2.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet2.SelectSingleNode("./DataExtValue").InnerText()

                                    ElseIf j = 2 Then
                                        'Get value of DataExtName
                                        .CustomField3 = DataExtRet2.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet2.SelectSingleNode("./DataExtValue").InnerText()

                                    ElseIf j = 3 Then
                                        'Get value of DataExtName
                                        .CustomField4 = DataExtRet2.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet2.SelectSingleNode("./DataExtValue").InnerText()

                                    ElseIf j = 4 Then
                                        'Get value of DataExtName
                                        .CustomField5 = DataExtRet2.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet2.SelectSingleNode("./DataExtValue").InnerText()

                                    ElseIf j = 5 Then
                                        'Get value of DataExtName
                                        .CustomField6 = DataExtRet2.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet2.SelectSingleNode("./DataExtValue").InnerText()

                                    ElseIf j = 6 Then
                                        'Get value of DataExtName
                                        .CustomField7 = DataExtRet2.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet2.SelectSingleNode("./DataExtValue").InnerText()

                                    ElseIf j = 7 Then
                                        'Get value of DataExtName
                                        .CustomField8 = DataExtRet2.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet2.SelectSingleNode("./DataExtValue").InnerText()

                                    ElseIf j = 8 Then
                                        'Get value of DataExtName
                                        .CustomField9 = DataExtRet2.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet2.SelectSingleNode("./DataExtValue").InnerText()

                                    ElseIf j = 9 Then
                                        'Get value of DataExtName
                                        .CustomField10 = DataExtRet2.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet2.SelectSingleNode("./DataExtValue").InnerText()

                                    ElseIf j = 10 Then
                                        'Get value of DataExtName
                                        .CustomField11 = DataExtRet2.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet2.SelectSingleNode("./DataExtValue").InnerText()

                                    ElseIf j = 11 Then
                                        'Get value of DataExtName
                                        .CustomField12 = DataExtRet2.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet2.SelectSingleNode("./DataExtValue").InnerText()

                                    ElseIf j = 12 Then
                                        'Get value of DataExtName
                                        .CustomField13 = DataExtRet2.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet2.SelectSingleNode("./DataExtValue").InnerText()

                                    ElseIf j = 13 Then
                                        'Get value of DataExtName
                                        .CustomField14 = DataExtRet2.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet2.SelectSingleNode("./DataExtValue").InnerText()

                                    ElseIf j = 14 Then
                                        'Get value of DataExtName
                                        .CustomField15 = DataExtRet2.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet2.SelectSingleNode("./DataExtValue").InnerText()

                                    End If

                                Next

                            End If

                            ' Top-level item lines are keyed to the credit's TxnID. Unlike lines
                            ' inside a group, they get no GroupPARENT_IDKEY here.
                            .PARENT_IDKEY = nObj.TxnID
                            ' SeqNum restarts at 1 for item lines, separate from expense-line
                            ' numbering. The first ItemLineRet is 1 even if expense lines exist.
                            .SeqNum = iCounter + 1
                            ' The item line joins nObj's itemLineRetList only after its custom
                            ' fields are complete.
                            nObj.itemLineRetList.Add(rptObjItemLineRetList)

                        End With

                    Next
                End If

                'Get value of ItemGroupLineRet
                Dim ItemGroupLineRetList As XmlNodeList = VendorCreditRet.SelectNodes("./ItemGroupLineRet")

                ' Item group lines are walked last. Each group object carries its own list of
                ' nested item lines.
                If Not ItemGroupLineRetList Is Nothing Then
                    Dim iCounter As Integer = 0
                    ' This holder is replaced on the first pass, before any field is written.
                    Dim rptObjItemGroupLineRetList As New ItemGroupLineRet
                    For iCounter = 0 To ItemGroupLineRetList.Count - 1

                        ' A new group object per element is needed because each group also owns
                        ' its nested itemLineRetList. A shared instance would merge the lines of
                        ' every group into one.
                        rptObjItemGroupLineRetList = New ItemGroupLineRet
                        Dim ItemGroupLineRet As XmlNode = ItemGroupLineRetList.Item(iCounter)

                        With rptObjItemGroupLineRetList
                            'Get value of TxnLineID
                            Dim TxnLineID2 As XmlNode = ItemGroupLineRet.SelectSingleNode("./TxnLineID")
                            ' The group's TxnLineID is read before its nested lines are walked.
                            ' Each nested line copies it as GroupPARENT_IDKEY, so reading it later
                            ' would stamp the nested lines with the default instead.
                            If Not TxnLineID2 Is Nothing Then .TxnLineID = TxnLineID2.InnerText

                            'Get value of ItemGroupRef
                            Dim ItemGroupRef As XmlNode = ItemGroupLineRet.SelectSingleNode("./ItemGroupRef")
                            ' ItemGroupRef fills the group's ItemGroupRef_ pair, read by full path
                            ' from the group node.
                            If Not ItemGroupRef Is Nothing Then

                                'Get value of ListID
                                Dim ItemGroupRef_ListID As XmlNode = ItemGroupLineRet.SelectSingleNode("./ItemGroupRef/ListID")
                                If Not ItemGroupRef_ListID Is Nothing Then .ItemGroupRef_ListID = ItemGroupRef_ListID.InnerText

                                'Get value of FullName
                                Dim ItemGroupRef_FullName As XmlNode = ItemGroupLineRet.SelectSingleNode("./ItemGroupRef/FullName")
                                If Not ItemGroupRef_FullName Is Nothing Then .ItemGroupRef_FullName = ItemGroupRef_FullName.InnerText

                            End If

                            'Get value of Desc
                            Dim Desc As XmlNode = ItemGroupLineRet.SelectSingleNode("./Desc")
                            ' Desc, Quantity and UnitOfMeasure here describe the group as a whole.
                            ' Each nested line reads its own copies below.
                            If Not Desc Is Nothing Then .Desc = Desc.InnerText

                            'Get value of Quantity
                            Dim Quantity As XmlNode = ItemGroupLineRet.SelectSingleNode("./Quantity")
                            If Not Quantity Is Nothing Then .Quantity = Quantity.InnerText

                            'Get value of UnitOfMeasure
                            Dim UnitOfMeasure As XmlNode = ItemGroupLineRet.SelectSingleNode("./UnitOfMeasure")
                            If Not UnitOfMeasure Is Nothing Then .UnitOfMeasure = UnitOfMeasure.InnerText

                            'Get value of TotalAmount
                            Dim TotalAmount As XmlNode = ItemGroupLineRet.SelectSingleNode("./TotalAmount")
                            ' TotalAmount is copied as text and is not compared with the sum of
                            ' the nested lines' Amount values.
                            If Not TotalAmount Is Nothing Then .TotalAmount = TotalAmount.InnerText

                            'Get value of DataExtRet
                            Dim DataExtRetList3 As XmlNodeList = ItemGroupLineRet.SelectNodes("./DataExtRet")
                            ' Group-level DataExtRet entries fill the group's own CustomField1 to
                            ' CustomField15 by position. Nested lines get theirs separately.
                            If Not DataExtRetList3 Is Nothing Then

                                Dim j As Integer = 0

                                For j = 0 To DataExtRetList3.Count - 1

                                    Dim DataExtRet3 As XmlNode = DataExtRetList3.Item(j)

                                    ' For example, a group with two DataExtRet entries sets
                                    ' CustomField1 and CustomField2 to "name:value" strings. A
                                    ' missing name or value child throws and drops the whole
                                    ' credit.
                                    If j = 0 Then
                                        'Get value of DataExtName
                                        .CustomField1 = DataExtRet3.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet3.SelectSingleNode("./DataExtValue").InnerText()

                                    ElseIf j = 1 Then
                                        'Get value of DataExtName
                                        .CustomField2 = DataExtRet3.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet3.SelectSingleNode("./DataExtValue").InnerText()

                                    ElseIf j = 2 Then
                                        'Get value of DataExtName
                                        .CustomField3 = DataExtRet3.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet3.SelectSingleNode("./DataExtValue").InnerText()

                                    ElseIf j = 3 Then
                                        'Get value of DataExtName
                                        .CustomField4 = DataExtRet3.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet3.SelectSingleNode("./DataExtValue").InnerText()

                                    ElseIf j = 4 Then
                                        'Get value of DataExtName
                                        .CustomField5 = DataExtRet3.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet3.SelectSingleNode("./DataExtValue").InnerText()

                                    ElseIf j = 5 Then
                                        'Get value of DataExtName
                                        .CustomField6 = DataExtRet3.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet3.SelectSingleNode("./DataExtValue").InnerText()

                                    ElseIf j = 6 Then
                                        'Get value of DataExtName
                                        .CustomField7 = DataExtRet3.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet3.SelectSingleNode("./DataExtValue").InnerText()

                                    ElseIf j = 7 Then
                                        'Get value of DataExtName
                                        .CustomField8 = DataExtRet3.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet3.SelectSingleNode("./DataExtValue").InnerText()

                                    ElseIf j = 8 Then
                                        'Get value of DataExtName
                                        .CustomField9 = DataExtRet3.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet3.SelectSingleNode("./DataExtValue").InnerText()

                                    ElseIf j = 9 Then
                                        'Get value of DataExtName
                                        .CustomField10 = DataExtRet3.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet3.SelectSingleNode("./DataExtValue").InnerText()

                                    ElseIf j = 10 Then
                                        'Get value of DataExtName
                                        .CustomField11 = DataExtRet3.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet3.SelectSingleNode("./DataExtValue").InnerText()

                                    ElseIf j = 11 Then
                                        'Get value of DataExtName
                                        .CustomField12 = DataExtRet3.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet3.SelectSingleNode("./DataExtValue").InnerText()

                                    ElseIf j = 12 Then
                                        'Get value of DataExtName
                                        .CustomField13 = DataExtRet3.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet3.SelectSingleNode("./DataExtValue").InnerText()

                                    ElseIf j = 13 Then
                                        'Get value of DataExtName
                                        .CustomField14 = DataExtRet3.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet3.SelectSingleNode("./DataExtValue").InnerText()

                                    ElseIf j = 14 Then
                                        'Get value of DataExtName
                                        .CustomField15 = DataExtRet3.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet3.SelectSingleNode("./DataExtValue").InnerText()

                                    End If

                                Next

                            End If

                            ' The group is keyed to the credit's TxnID, like every other direct
                            ' child of the credit.
                            .PARENT_IDKEY = nObj.TxnID
                            ' SeqNum counts groups in document order. For example, the second
                            ' ItemGroupLineRet gets SeqNum 2.
                            .SeqNum = iCounter + 1

                            ' The path is relative to the group node, so only this group's nested
                            ' lines are selected and no line from another group or from the credit
                            ' level is picked up.
                            Dim ItemLineRetList1 As XmlNodeList = ItemGroupLineRet.SelectNodes("./ItemLineRet")
                            If Not ItemLineRetList1 Is Nothing Then

                                ' The instance created here is replaced on the first pass.
                                Dim rptObjItemLineRet As New ItemLineRet
                                Dim u As Integer = 0
                                ' u restarts at 0 for each group. For example, if group 1 has
                                ' three lines and group 2 has two, the nested SeqNums are 1, 2, 3
                                ' and then 1, 2.
                                For u = 0 To ItemLineRetList1.Count - 1
                                    ' Nested lines are taken in document order within the group.
                                    Dim ItemLineRet3 As XmlNode = ItemLineRetList1.Item(u)
                                    ' A new ItemLineRet per nested element keeps the entries in
                                    ' the group's list distinct.
                                    rptObjItemLineRet = New ItemLineRet
                                    With rptObjItemLineRet

                                        'Get value of TxnLineID
                                        Dim TxnLineID3 As XmlNode = ItemLineRet3.SelectSingleNode("./TxnLineID")
                                        ' Nested lines use suffix 3 or 2 names because the group
                                        ' block's own locals, such as Desc and Quantity, are still
                                        ' in scope here.
                                        If Not TxnLineID3 Is Nothing Then .TxnLineID = TxnLineID3.InnerText

                                        'Get value of ItemRef
                                        Dim ItemRef2 As XmlNode = ItemLineRet3.SelectSingleNode("./ItemRef")
                                        ' The nested ItemRef is read from the nested line node,
                                        ' not from the group.
                                        If Not ItemRef2 Is Nothing Then

                                            'Get value of ListID
                                            Dim ItemRef_ListID2 As XmlNode = ItemLineRet3.SelectSingleNode("./ItemRef/ListID")
                                            If Not ItemRef_ListID2 Is Nothing Then .ItemRef_ListID = ItemRef_ListID2.InnerText

                                            'Get value of FullName
                                            Dim ItemRef_FullName2 As XmlNode = ItemLineRet3.SelectSingleNode("./ItemRef/FullName")
                                            If Not ItemRef_FullName2 Is Nothing Then .ItemRef_FullName = ItemRef_FullName2.InnerText

                                        End If

                                        'Get value of SalesRepRef
                                        Dim SalesRepRef2 As XmlNode = ItemLineRet3.SelectSingleNode("./SalesRepRef")
                                        If Not SalesRepRef2 Is Nothing Then

                                            'Get value of ListID
                                            Dim SalesRepRef_ListID2 As XmlNode = ItemLineRet3.SelectSingleNode("./SalesRepRef/ListID")
                                            If Not SalesRepRef_ListID2 Is Nothing Then .SalesRepRef_ListID = SalesRepRef_ListID2.InnerText

                                            'Get value of FullName
                                            Dim SalesRepRef_FullName2 As XmlNode = ItemLineRet3.SelectSingleNode("./SalesRepRef/FullName")
                                            If Not SalesRepRef_FullName2 Is Nothing Then .SalesRepRef_FullName = SalesRepRef_FullName2.InnerText

                                        End If

                                        'Get value of InventorySiteRef
                                        Dim InventorySiteRef2 As XmlNode = ItemLineRet3.SelectSingleNode("./InventorySiteRef")
                                        If Not InventorySiteRef2 Is Nothing Then

                                            'Get value of ListID
                                            Dim InvSiteRef_ListID2 As XmlNode = ItemLineRet3.SelectSingleNode("./InventorySiteRef/ListID")
                                            If Not InvSiteRef_ListID2 Is Nothing Then .InvSiteRef_ListID = InvSiteRef_ListID2.InnerText

                                            'Get value of FullName
                                            Dim InvSiteRef_FullName2 As XmlNode = ItemLineRet3.SelectSingleNode("./InventorySiteRef/FullName")
                                            If Not InvSiteRef_FullName2 Is Nothing Then .InvSiteRef_FullName = InvSiteRef_FullName2.InnerText

                                        End If

                                        'Get value of InventorySiteLocationRef
                                        Dim InvSiteLocRef2 As XmlNode = ItemLineRet3.SelectSingleNode("./InventorySiteLocationRef")
                                        If Not InvSiteLocRef2 Is Nothing Then

                                            'Get value of ListID
                                            Dim InvSiteLocRef_ListID2 As XmlNode = ItemLineRet3.SelectSingleNode("./InventorySiteLocationRef/ListID")
                                            If Not InvSiteLocRef_ListID2 Is Nothing Then .InvSiteLocRef_ListID = InvSiteLocRef_ListID2.InnerText

                                            'Get value of FullName
                                            Dim InvSiteLocRef_FullName2 As XmlNode = ItemLineRet3.SelectSingleNode("./InventorySiteLocationRef/FullName")
                                            If Not InvSiteLocRef_FullName2 Is Nothing Then .InvSiteLocRef_FullName = InvSiteLocRef_FullName2.InnerText

                                        End If

                                        'Get value of SerialNumber
                                        Dim SerialNumber2 As XmlNode = ItemLineRet3.SelectSingleNode("./SerialNumber")
                                        If Not SerialNumber2 Is Nothing Then .SerialNumber = SerialNumber2.InnerText

                                        'Get value of LotNumber
                                        Dim LotNumber2 As XmlNode = ItemLineRet3.SelectSingleNode("./LotNumber")
                                        If Not LotNumber2 Is Nothing Then .LotNumber = LotNumber2.InnerText

                                        'Get value of Desc
                                        Dim Desc2 As XmlNode = ItemLineRet3.SelectSingleNode("./Desc")
                                        ' Desc2 belongs to the nested line and leaves the group's
                                        ' Desc unchanged.
                                        If Not Desc2 Is Nothing Then .Desc = Desc2.InnerText

                                        'Get value of Quantity
                                        Dim Quantity2 As XmlNode = ItemLineRet3.SelectSingleNode("./Quantity")
                                        ' Quantity2 and the fields read after it fill the nested
                                        ' line with the same mapping used for top-level item
                                        ' lines.
                                        If Not Quantity2 Is Nothing Then .Quantity = Quantity2.InnerText

                                        'Get value of UnitOfMeasure
                                        Dim UnitOfMeasure2 As XmlNode = ItemLineRet3.SelectSingleNode("./UnitOfMeasure")
                                        If Not UnitOfMeasure2 Is Nothing Then .UnitOfMeasure = UnitOfMeasure2.InnerText

                                        'Get value of Cost
                                        Dim Cost2 As XmlNode = ItemLineRet3.SelectSingleNode("./Cost")
                                        If Not Cost2 Is Nothing Then .Cost = Cost2.InnerText

                                        'Get value of Amount
                                        Dim Amount2 As XmlNode = ItemLineRet3.SelectSingleNode("./Amount")
                                        If Not Amount2 Is Nothing Then .Amount = Amount2.InnerText

                                        'Get value of CustomerRef
                                        Dim CustomerRef2 As XmlNode = ItemLineRet3.SelectSingleNode("./CustomerRef")
                                        If Not CustomerRef2 Is Nothing Then

                                            'Get value of ListID
                                            Dim CustomerRef_ListID2 As XmlNode = ItemLineRet3.SelectSingleNode("./CustomerRef/ListID")
                                            If Not CustomerRef_ListID2 Is Nothing Then .CustomerRef_ListID = CustomerRef_ListID2.InnerText

                                            'Get value of FullName
                                            Dim CustomerRef_FullName2 As XmlNode = ItemLineRet3.SelectSingleNode("./CustomerRef/FullName")
                                            If Not CustomerRef_FullName2 Is Nothing Then .CustomerRef_FullName = CustomerRef_FullName2.InnerText

                                        End If

                                        'Get value of ClassRef
                                        Dim ClassRef2 As XmlNode = ItemLineRet3.SelectSingleNode("./ClassRef")
                                        If Not ClassRef2 Is Nothing Then

                                            'Get value of ListID
                                            Dim ClassRef_ListID2 As XmlNode = ItemLineRet3.SelectSingleNode("./ClassRef/ListID")
                                            If Not ClassRef_ListID2 Is Nothing Then .ClassRef_ListID = ClassRef_ListID2.InnerText

                                            'Get value of FullName
                                            Dim ClassRef_FullName2 As XmlNode = ItemLineRet3.SelectSingleNode("./ClassRef/FullName")
                                            If Not ClassRef_FullName2 Is Nothing Then .ClassRef_FullName = ClassRef_FullName2.InnerText

                                        End If

                                        'Get value of SalesTaxCodeRef
                                        Dim SalesTaxCodeRef3 As XmlNode = ItemLineRet3.SelectSingleNode("./SalesTaxCodeRef")
                                        If Not SalesTaxCodeRef3 Is Nothing Then

                                            'Get value of ListID
                                            Dim SalesTaxCodeRef_ListID3 As XmlNode = ItemLineRet3.SelectSingleNode("./SalesTaxCodeRef/ListID")
                                            If Not SalesTaxCodeRef_ListID3 Is Nothing Then .SalesTaxCodeRef_ListID = SalesTaxCodeRef_ListID3.InnerText

                                            'Get value of FullName
                                            Dim SalesTaxCodeRef_FullName3 As XmlNode = ItemLineRet3.SelectSingleNode("./SalesTaxCodeRef/FullName")
                                            If Not SalesTaxCodeRef_FullName3 Is Nothing Then .SalesTaxCodeRef_FullName = SalesTaxCodeRef_FullName3.InnerText

                                        End If

                                        'Get value of BillableStatus
                                        Dim BillableStatus2 As XmlNode = ItemLineRet3.SelectSingleNode("./BillableStatus")
                                        If Not BillableStatus2 Is Nothing Then .BillableStatus = BillableStatus2.InnerText

                                        'Get value of LinkToTxnTxnID
                                        Dim LinkToTxnTxnID2 As XmlNode = ItemLineRet3.SelectSingleNode("./LinkToTxnTxnID")
                                        ' As at the top level, LinkToTxnTxnID is stored in
                                        ' LinkedTxnID on the nested line.
                                        If Not LinkToTxnTxnID2 Is Nothing Then .LinkedTxnID = LinkToTxnTxnID2.InnerText

                                        'Get value of LinkToTxnTxnLineID
                                        Dim LinkToTxnTxnLineID2 As XmlNode = ItemLineRet3.SelectSingleNode("./LinkToTxnTxnLineID")
                                        If Not LinkToTxnTxnLineID2 Is Nothing Then .LinkedTxnLineID = LinkToTxnTxnLineID2.InnerText

                                        'Get value of DataExtRet
                                        Dim DataExtRetList4 As XmlNodeList = ItemLineRet3.SelectNodes("./DataExtRet")
                                        ' Nested-line DataExtRet entries fill that line's
                                        ' CustomFields, following the same positional rules as
                                        ' top-level item lines.
                                        If Not DataExtRetList4 Is Nothing Then

                                            Dim j As Integer = 0

                                            ' Entries are walked by position as in the other
                                            ' lines, each index writing its own CustomField.
                                            For j = 0 To DataExtRetList4.Count - 1

                                                Dim DataExtRet4 As XmlNode = DataExtRetList4.Item(j)

                                                ' Each branch concatenates name, colon and value. A
                                                ' missing child throws, ending this credit in the
                                                ' Catch. Entries past the fifteenth fall through
                                                ' every branch.
                                                If j = 0 Then
                                                    'Get value of DataExtName
                                                    .CustomField1 = DataExtRet4.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet4.SelectSingleNode("./DataExtValue").InnerText()

                                                ElseIf j = 1 Then
                                                    'Get value of DataExtName
                                                    .CustomField2 = DataExtRet4.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet4.SelectSingleNode("./DataExtValue").InnerText()

                                                ElseIf j = 2 Then
                                                    'Get value of DataExtName
                                                    .CustomField3 = DataExtRet4.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet4.SelectSingleNode("./DataExtValue").InnerText()

                                                ElseIf j = 3 Then
                                                    'Get value of DataExtName
                                                    .CustomField4 = DataExtRet4.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet4.SelectSingleNode("./DataExtValue").InnerText()

                                                ElseIf j = 4 Then
                                                    'Get value of DataExtName
                                                    .CustomField5 = DataExtRet4.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet4.SelectSingleNode("./DataExtValue").InnerText()

                                                ElseIf j = 5 Then
                                                    'Get value of DataExtName
                                                    .CustomField6 = DataExtRet4.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet4.SelectSingleNode("./DataExtValue").InnerText()

                                                ElseIf j = 6 Then
                                                    'Get value of DataExtName
                                                    .CustomField7 = DataExtRet4.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet4.SelectSingleNode("./DataExtValue").InnerText()

                                                ElseIf j = 7 Then
                                                    'Get value of DataExtName
                                                    .CustomField8 = DataExtRet4.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet4.SelectSingleNode("./DataExtValue").InnerText()

                                                ElseIf j = 8 Then
                                                    'Get value of DataExtName
                                                    .CustomField9 = DataExtRet4.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet4.SelectSingleNode("./DataExtValue").InnerText()

                                                ElseIf j = 9 Then
                                                    'Get value of DataExtName
                                                    .CustomField10 = DataExtRet4.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet4.SelectSingleNode("./DataExtValue").InnerText()

                                                ElseIf j = 10 Then
                                                    'Get value of DataExtName
                                                    .CustomField11 = DataExtRet4.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet4.SelectSingleNode("./DataExtValue").InnerText()

                                                ElseIf j = 11 Then
                                                    'Get value of DataExtName
                                                    .CustomField12 = DataExtRet4.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet4.SelectSingleNode("./DataExtValue").InnerText()

                                                ElseIf j = 12 Then
                                                    'Get value of DataExtName
                                                    .CustomField13 = DataExtRet4.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet4.SelectSingleNode("./DataExtValue").InnerText()

                                                ElseIf j = 13 Then
                                                    'Get value of DataExtName
                                                    .CustomField14 = DataExtRet4.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet4.SelectSingleNode("./DataExtValue").InnerText()

                                                ElseIf j = 14 Then
                                                    'Get value of DataExtName
                                                    .CustomField15 = DataExtRet4.SelectSingleNode("./DataExtName").InnerText() + ":" + DataExtRet4.SelectSingleNode("./DataExtValue").InnerText()

                                                End If

                                            Next

                                        End If

                                        ' PARENT_IDKEY on a nested line is the credit's TxnID, not
                                        ' the group's. The group link is carried separately in
                                        ' GroupPARENT_IDKEY.
                                        rptObjItemLineRet.PARENT_IDKEY = nObj.TxnID
                                        ' This reads the enclosing group's TxnLineID, so each
                                        ' nested line is tied to its group.
                                        rptObjItemLineRet.GroupPARENT_IDKEY = rptObjItemGroupLineRetList.TxnLineID
                                        ' u + 1 gives a 1-based position within this group only.
                                        rptObjItemLineRet.SeqNum = u + 1
                                        ' The nested line goes into the group's list, not into
                                        ' nObj.itemLineRetList. Code that needs every item line
                                        ' must also look inside each group.
                                        rptObjItemGroupLineRetList.itemLineRetList.Add(rptObjItemLineRet)

                                    End With

                                Next

                            End If

                        End With
                        ' The group is added after its nested lines are complete, outside the
                        ' inner With. Reading the group through nObj's list therefore always shows
                        ' all of its lines.
                        nObj.itemGroupLineRetList.Add(rptObjItemGroupLineRetList)

                    Next
                End If

                ' This is the only write to the caller's list. Reaching it means every section
                ' succeeded, so a credit appears in the list either whole or not at all.
                _vendorCreditList.Add(nObj)

            End With

        Catch ex As Exception
            ' The exception is swallowed, not rethrown, so the caller sees no error. It only finds
            ' that no credit was added for this element. Only the message is passed to the log.
            glog.LogEntry(gError, ex.Message, gAppName, False)
            ' The failure is also recorded against TableNameQB under this method's name. No
            ' element data is included beyond the exception message.
            NewError(TableNameQB, "WalkVendorCreditRet", ex.Message, "", Nothing)
        End Try

    End Sub

End Class
