' Turns an XML response into BillPaymentCheck objects appended to a list the caller supplies.
' WalkBillPaymentCheckQueryRs loads either the passed string or the shared gResponse and selects
' the Add, Mod or Query response element. If gStatusCode is not negative, it hands each direct
' BillPaymentCheckRet child to WalkBillPaymentCheckRet, which copies element text into a new
' object with nested AppliedToTxnRet and LinkedTxn lists. Both methods read the shared flag
' gCancel, and the first one overwrites the shared gResponseNode. Exceptions are caught, logged
' through glog.LogEntry and passed to NewError, so callers never see them thrown.
Imports System.Xml
Imports SDKDatabase

Partial Public Class BillPaymentChecks
#Region "Wlk"
    ''' <summary>
    ''' The list is filled in place, and records already added stay in it even if a later step fails
    ''' or is cancelled. The _AddRs and _ModRs flags only choose which response element is read.
    ''' </summary>
    Private Sub WalkBillPaymentCheckQueryRs(ByVal _billPaymentCheckList As List(Of BillPaymentCheck),
                                              Optional ByVal _Response As String = "",
                                           Optional ByVal _AddRs As Boolean = False,
                                           Optional ByVal _ModRs As Boolean = False)
        ' A malformed response makes LoadXml throw, and a non-numeric gStatusCode makes
        ' Convert.ToInt32 throw. Both end in the Catch block with nothing more added to the list.
        Try
            If gCancel Then
                Exit Sub
            End If

            '1) Get BillPaymentCheckQueryRs
            Dim doc As System.Xml.XmlDocument = New System.Xml.XmlDocument
            ' An empty _Response falls back to the shared gResponse, so callers that already
            ' stored the reply there can omit the argument.
            If _Response <> "" Then
                doc.LoadXml(_Response)
            Else
                doc.LoadXml(gResponse)
            End If

            '2) Node list

            Dim nodelist As System.Xml.XmlNodeList
            ' _AddRs is tested first, so if both flags are True the Add response is read and
            ' _ModRs is ignored.
            If _AddRs = True Then
                nodelist = doc.GetElementsByTagName("BillPaymentCheckAddRs")
            ElseIf _ModRs = True Then
                nodelist = doc.GetElementsByTagName("BillPaymentCheckModRs")
            Else
                nodelist = doc.GetElementsByTagName("BillPaymentCheckQueryRs")
            End If

            '3) Look for matches
            If nodelist.Count > 0 Then
                ' Only the first matching element is used, and it is stored in the shared
                ' gResponseNode for later use. When no element matches, gResponseNode keeps its
                ' previous value and the list is unchanged. Records are walked only when
                ' gStatusCode converts to zero or more, so a negative status adds nothing.
                gResponseNode = nodelist.Item(0)

                '4) check status
                If Convert.ToInt32(gStatusCode) >= 0 Then
                    '5) Process Nodes
                    Dim dataRowList As XmlNodeList = gResponseNode.SelectNodes("./BillPaymentCheckRet")
                    ' The "./" path matches only direct BillPaymentCheckRet children of the
                    ' response element. With no children the loop body never runs.
                    For N As Integer = 0 To dataRowList.Count - 1
                        ' Cancel is checked before each record, so a cancel partway through leaves
                        ' the list with only the records parsed so far. For example, cancelling
                        ' during the third of five records leaves two.
                        If gCancel Then
                            Exit Sub
                        End If

                        Dim dataRow As XmlNode = dataRowList.Item(N)
                        ' Each record is parsed independently. A failure inside one record is
                        ' caught in WalkBillPaymentCheckRet and does not stop the remaining
                        ' records.
                        WalkBillPaymentCheckRet(dataRow, _billPaymentCheckList)
                    Next N
                End If
            End If


        Catch ex As Exception
            ' The message combines a fixed prefix with ex.Message and is logged under gMyName.
            glog.LogEntry(gError, "Error Parsing BillPaymentCheck Table." + ex.Message, gMyName)
            NewError(TableNameQB, "WalkItemServiceQueryRs", ex.Message, "")
        End Try

    End Sub
    ''' <summary>
    ''' Builds one BillPaymentCheck from a single record node and appends it to the list only after
    ''' every field and child list has been read. An exception anywhere in between means that record
    ''' is dropped entirely.
    ''' </summary>
    Private Sub WalkBillPaymentCheckRet(ByVal BillPaymentCheckRet As XmlNode, ByVal _billPaymentCheckList As List(Of BillPaymentCheck))
        Try
            'Insert a row into a record set.
            'Each iteration will correspond to a row. 
            'e.g. a single Transaction
            If gCancel Then
                ' A cancel here skips the record without adding anything.
                Exit Sub
            End If

            '1)Check Parameters
            If BillPaymentCheckRet Is Nothing Then
                ' A Nothing node returns quietly, and nothing is added to the list.
                Exit Sub
            End If

            '2) Get Object
            Dim _billPaymentCheck As New BillPaymentCheck
            With _billPaymentCheck
                ' Each field follows the same pattern: if the child element is missing, the Then
                ' branch is empty and the property keeps its default value; otherwise its
                ' InnerText string is assigned. The node is selected twice, once to test and once
                ' to read.
                If (BillPaymentCheckRet.SelectSingleNode("./TxnID")) Is Nothing Then Else .TxnID = BillPaymentCheckRet.SelectSingleNode("./TxnID").InnerText
                If (BillPaymentCheckRet.SelectSingleNode("./TimeCreated")) Is Nothing Then Else .TimeCreated = BillPaymentCheckRet.SelectSingleNode("./TimeCreated").InnerText
                If (BillPaymentCheckRet.SelectSingleNode("./TimeModified")) Is Nothing Then Else .TimeModified = BillPaymentCheckRet.SelectSingleNode("./TimeModified").InnerText
                If (BillPaymentCheckRet.SelectSingleNode("./EditSequence")) Is Nothing Then Else .EditSequence = BillPaymentCheckRet.SelectSingleNode("./EditSequence").InnerText
                If (BillPaymentCheckRet.SelectSingleNode("./TxnNumber")) Is Nothing Then Else .TxnNumber = BillPaymentCheckRet.SelectSingleNode("./TxnNumber").InnerText
                ' The inner ListID and FullName paths start from the record, not from the
                ' reference element, so this outer test only skips lookups when the whole
                ' reference is absent.
                If (BillPaymentCheckRet.SelectSingleNode("./PayeeEntityRef")) IsNot Nothing Then
                    If (BillPaymentCheckRet.SelectSingleNode("./PayeeEntityRef/ListID")) Is Nothing Then Else .PayeeEntityRef_ListID = BillPaymentCheckRet.SelectSingleNode("./PayeeEntityRef/ListID").InnerText
                    If (BillPaymentCheckRet.SelectSingleNode("./PayeeEntityRef/FullName")) Is Nothing Then Else .PayeeEntityRef_FullName = BillPaymentCheckRet.SelectSingleNode("./PayeeEntityRef/FullName").InnerText
                End If
                If (BillPaymentCheckRet.SelectSingleNode("./APAccountRef")) IsNot Nothing Then
                    If (BillPaymentCheckRet.SelectSingleNode("./APAccountRef/ListID")) Is Nothing Then Else .APAccountRef_ListID = BillPaymentCheckRet.SelectSingleNode("./APAccountRef/ListID").InnerText
                    If (BillPaymentCheckRet.SelectSingleNode("./APAccountRef/FullName")) Is Nothing Then Else .APAccountRef_FullName = BillPaymentCheckRet.SelectSingleNode("./APAccountRef/FullName").InnerText
                End If
                If (BillPaymentCheckRet.SelectSingleNode("./TxnDate")) Is Nothing Then Else .TxnDate = BillPaymentCheckRet.SelectSingleNode("./TxnDate").InnerText
                If (BillPaymentCheckRet.SelectSingleNode("./BankAccountRef")) IsNot Nothing Then
                    If (BillPaymentCheckRet.SelectSingleNode("./BankAccountRef/ListID")) Is Nothing Then Else .BankAccountRef_ListID = BillPaymentCheckRet.SelectSingleNode("./BankAccountRef/ListID").InnerText
                    If (BillPaymentCheckRet.SelectSingleNode("./BankAccountRef/FullName")) Is Nothing Then Else .BankAccountRef_FullName = BillPaymentCheckRet.SelectSingleNode("./BankAccountRef/FullName").InnerText
                End If
                ' Amount, like the other numeric-looking fields, is taken as the raw InnerText
                ' string.
                If (BillPaymentCheckRet.SelectSingleNode("./Amount")) Is Nothing Then Else .Amount = BillPaymentCheckRet.SelectSingleNode("./Amount").InnerText
                If (BillPaymentCheckRet.SelectSingleNode("./CurrencyRef")) IsNot Nothing Then
                    If (BillPaymentCheckRet.SelectSingleNode("./CurrencyRef/ListID")) Is Nothing Then Else .CurrencyRef_ListID = BillPaymentCheckRet.SelectSingleNode("./CurrencyRef/ListID").InnerText
                    If (BillPaymentCheckRet.SelectSingleNode("./CurrencyRef/FullName")) Is Nothing Then Else .CurrencyRef_FullName = BillPaymentCheckRet.SelectSingleNode("./CurrencyRef/FullName").InnerText
                End If
                If (BillPaymentCheckRet.SelectSingleNode("./ExchangeRate")) Is Nothing Then Else .ExchangeRate = BillPaymentCheckRet.SelectSingleNode("./ExchangeRate").InnerText
                If (BillPaymentCheckRet.SelectSingleNode("./AmountInHomeCurrency")) Is Nothing Then Else .AmountInHomeCurrency = BillPaymentCheckRet.SelectSingleNode("./AmountInHomeCurrency").InnerText
                If (BillPaymentCheckRet.SelectSingleNode("./RefNumber")) Is Nothing Then Else .RefNumber = BillPaymentCheckRet.SelectSingleNode("./RefNumber").InnerText
                If (BillPaymentCheckRet.SelectSingleNode("./Memo")) Is Nothing Then Else .Memo = BillPaymentCheckRet.SelectSingleNode("./Memo").InnerText
                ' The nested address elements are flattened into separate Address_ properties, one
                ' per element.
                If (BillPaymentCheckRet.SelectSingleNode("./Address")) IsNot Nothing Then
                    If (BillPaymentCheckRet.SelectSingleNode("./Address/Addr1")) Is Nothing Then Else .Address_Addr1 = BillPaymentCheckRet.SelectSingleNode("./Address/Addr1").InnerText
                    If (BillPaymentCheckRet.SelectSingleNode("./Address/Addr2")) Is Nothing Then Else .Address_Addr2 = BillPaymentCheckRet.SelectSingleNode("./Address/Addr2").InnerText
                    If (BillPaymentCheckRet.SelectSingleNode("./Address/Addr3")) Is Nothing Then Else .Address_Addr3 = BillPaymentCheckRet.SelectSingleNode("./Address/Addr3").InnerText
                    If (BillPaymentCheckRet.SelectSingleNode("./Address/Addr4")) Is Nothing Then Else .Address_Addr4 = BillPaymentCheckRet.SelectSingleNode("./Address/Addr4").InnerText
                    If (BillPaymentCheckRet.SelectSingleNode("./Address/Addr5")) Is Nothing Then Else .Address_Addr5 = BillPaymentCheckRet.SelectSingleNode("./Address/Addr5").InnerText
                    If (BillPaymentCheckRet.SelectSingleNode("./Address/City")) Is Nothing Then Else .Address_City = BillPaymentCheckRet.SelectSingleNode("./Address/City").InnerText
                    If (BillPaymentCheckRet.SelectSingleNode("./Address/State")) Is Nothing Then Else .Address_State = BillPaymentCheckRet.SelectSingleNode("./Address/State").InnerText
                    If (BillPaymentCheckRet.SelectSingleNode("./Address/PostalCode")) Is Nothing Then Else .Address_PostalCode = BillPaymentCheckRet.SelectSingleNode("./Address/PostalCode").InnerText
                    If (BillPaymentCheckRet.SelectSingleNode("./Address/Country")) Is Nothing Then Else .Address_Country = BillPaymentCheckRet.SelectSingleNode("./Address/Country").InnerText
                    If (BillPaymentCheckRet.SelectSingleNode("./Address/Note")) Is Nothing Then Else .Address_Note = BillPaymentCheckRet.SelectSingleNode("./Address/Note").InnerText
                End If
                If (BillPaymentCheckRet.SelectSingleNode("./IsToBePrinted")) Is Nothing Then Else .IsToBePrinted = BillPaymentCheckRet.SelectSingleNode("./IsToBePrinted").InnerText
                If (BillPaymentCheckRet.SelectSingleNode("./ExternalGUID")) Is Nothing Then Else .ExternalGUID = BillPaymentCheckRet.SelectSingleNode("./ExternalGUID").InnerText
                Dim tmpNDL As XmlNodeList
                ' Every direct AppliedToTxnRet child is collected, and the loop below runs once
                ' per match. When there are none, the check keeps an empty appliedToTxnRetList.
                tmpNDL = BillPaymentCheckRet.SelectNodes("./AppliedToTxnRet")
                If tmpNDL IsNot Nothing Then
                    Dim i As Integer = 0
                    ' This first instance is replaced at the top of every iteration and is never
                    ' added to the list itself.
                    Dim _appliedToTxnRet As New AppliedToTxnRet
                    For i = 0 To tmpNDL.Count - 1
                        ' A new object per iteration is required. Reusing one instance would fill
                        ' the list with references to the same object, all holding the last
                        ' element's values.
                        _appliedToTxnRet = New AppliedToTxnRet
                        Dim tmpNode As XmlNode
                        tmpNode = tmpNDL.Item(i)
                        With _appliedToTxnRet
                            ' TxnID is read before the LinkedTxn loop, so the children below can
                            ' copy it as their parent key.
                            If (tmpNode.SelectSingleNode("./TxnID")) Is Nothing Then Else .TxnID = tmpNode.SelectSingleNode("./TxnID").InnerText
                            If (tmpNode.SelectSingleNode("./TxnType")) Is Nothing Then Else .TxnType = tmpNode.SelectSingleNode("./TxnType").InnerText
                            If (tmpNode.SelectSingleNode("./TxnDate")) Is Nothing Then Else .TxnDate = tmpNode.SelectSingleNode("./TxnDate").InnerText
                            If (tmpNode.SelectSingleNode("./RefNumber")) Is Nothing Then Else .RefNumber = tmpNode.SelectSingleNode("./RefNumber").InnerText
                            If (tmpNode.SelectSingleNode("./BalanceRemaining")) Is Nothing Then Else .BalanceRemaining = tmpNode.SelectSingleNode("./BalanceRemaining").InnerText
                            If (tmpNode.SelectSingleNode("./Amount")) Is Nothing Then Else .Amount = tmpNode.SelectSingleNode("./Amount").InnerText
                            If (tmpNode.SelectSingleNode("./DiscountAmount")) Is Nothing Then Else .DiscountAmount = tmpNode.SelectSingleNode("./DiscountAmount").InnerText
                            If (tmpNode.SelectSingleNode("./DiscountAccountRef")) IsNot Nothing Then
                                If (tmpNode.SelectSingleNode("./DiscountAccountRef/ListID")) Is Nothing Then Else .DiscountAccountRef_ListID = tmpNode.SelectSingleNode("./DiscountAccountRef/ListID").InnerText
                                If (tmpNode.SelectSingleNode("./DiscountAccountRef/FullName")) Is Nothing Then Else .DiscountAccountRef_FullName = tmpNode.SelectSingleNode("./DiscountAccountRef/FullName").InnerText
                            End If
                            If (tmpNode.SelectSingleNode("./DiscountClassRef")) IsNot Nothing Then
                                If (tmpNode.SelectSingleNode("./DiscountClassRef/ListID")) Is Nothing Then Else .DiscountClassRef_ListID = tmpNode.SelectSingleNode("./DiscountClassRef/ListID").InnerText
                                If (tmpNode.SelectSingleNode("./DiscountClassRef/FullName")) Is Nothing Then Else .DiscountClassRef_FullName = tmpNode.SelectSingleNode("./DiscountClassRef/FullName").InnerText
                            End If
                            Dim tmpNDL1 As XmlNodeList
                            ' LinkedTxn elements are nested inside each AppliedToTxnRet, so the
                            ' search is relative to tmpNode, not to the whole record.
                            tmpNDL1 = tmpNode.SelectNodes("./LinkedTxn")
                            If tmpNDL1 IsNot Nothing Then
                                Dim _linkedTxn = New LinkedTxn
                                Dim i1 As Integer = 0
                                For i1 = 0 To tmpNDL1.Count - 1
                                    ' A new LinkedTxn per element, for the same reason as the
                                    ' AppliedToTxnRet objects above.
                                    _linkedTxn = New LinkedTxn
                                    Dim tmpNode1 As XmlNode
                                    tmpNode1 = tmpNDL1.Item(i1)
                                    With _linkedTxn
                                        If (tmpNode1.SelectSingleNode("./TxnID")) Is Nothing Then Else .TxnID = tmpNode1.SelectSingleNode("./TxnID").InnerText
                                        If (tmpNode1.SelectSingleNode("./TxnType")) Is Nothing Then Else .TxnType = tmpNode1.SelectSingleNode("./TxnType").InnerText
                                        If (tmpNode1.SelectSingleNode("./TxnDate")) Is Nothing Then Else .TxnDate = tmpNode1.SelectSingleNode("./TxnDate").InnerText
                                        If (tmpNode1.SelectSingleNode("./RefNumber")) Is Nothing Then Else .RefNumber = tmpNode1.SelectSingleNode("./RefNumber").InnerText
                                        If (tmpNode1.SelectSingleNode("./LinkType")) Is Nothing Then Else .LinkType = tmpNode1.SelectSingleNode("./LinkType").InnerText
                                        If (tmpNode1.SelectSingleNode("./Amount")) Is Nothing Then Else .Amount = tmpNode1.SelectSingleNode("./Amount").InnerText
                                    End With
                                    ' Links the child to its parent by the parent's TxnID. If the
                                    ' parent had no TxnID element, this copies the property's
                                    ' default value instead.
                                    _linkedTxn.PARENT_IDKEY = _appliedToTxnRet.TxnID
                                    ' SeqNum is 1-based and restarts for each AppliedToTxnRet. For
                                    ' example, the third LinkedTxn (i1 = 2) gets 3, and the first
                                    ' link under the next AppliedToTxnRet gets 1 again.
                                    _linkedTxn.SeqNum = i1 + 1
                                    _appliedToTxnRet.linkedTxnList.Add(_linkedTxn)
                                Next
                            End If
                        End With
                        ' The check's TxnID was assigned near the top of the With block, so it is
                        ' already set when each applied transaction copies it here.
                        _appliedToTxnRet.PARENT_IDKEY = _billPaymentCheck.TxnID
                        ' As with LinkedTxn, numbering is 1-based in element order. The second
                        ' AppliedToTxnRet (i = 1) gets SeqNum 2.
                        _appliedToTxnRet.SeqNum = i + 1
                        _billPaymentCheck.appliedToTxnRetList.Add(_appliedToTxnRet)
                    Next
                End If

            End With

            ' This is reached only after the whole record has parsed without an exception, so the
            ' list never holds a half-built check.
            _billPaymentCheckList.Add(_billPaymentCheck)

        Catch ex As Exception
            ' Record-level errors are logged under gAppName. The caller's loop then continues with
            ' the next record.
            glog.LogEntry(gError, ex.Message, gAppName)
            NewError(TableNameQB, "WalkItemServiceRet", ex.Message, "")
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Delegate signatures for cancel, progress and status notifications. The progress delegate
    ''' carries a count sent and a total, and the status delegate carries a text message.
    ''' </summary>
    Public Delegate Sub CancelEventEventHandler()
    Public Delegate Sub RecordEventEventHandler(_CountSent As Integer, _CountTotal As Integer)
    Public Delegate Sub StatusEventEventHandler(_Status As String)

End Class
