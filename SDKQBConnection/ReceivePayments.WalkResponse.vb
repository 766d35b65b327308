' Turns a QuickBooks-style receive-payment XML response into ReceivePayment objects that are
' appended to a list the caller supplies. WalkReceivePaymentQueryRs picks the response text, finds
' the first query, add or modify response element and stores it in the shared gResponseNode. It
' then hands each ReceivePaymentRet element to WalkReceivePaymentRet, which copies its child
' values into one ReceivePayment, including the nested AppliedToTxnRet and LinkedTxn lists. The
' shared gCancel flag is polled between records so a walk can stop partway, and errors are logged
' and recorded through glog and NewError instead of being thrown. ReceivePaymentToDeposit is a
' separate flat record of string fields.
Imports System.Xml
Partial Public Class ReceivePayments

#Region "Shared Enums"
#End Region

#Region "Events"
    ''' <summary>
    ''' Signature for a cancel notification that carries no data.
    ''' </summary>
    Public Delegate Sub CancelEventEventHandler()
    ''' <summary>
    ''' Signature for progress notifications: _CountSent is how many records have been handled so
    ''' far and _CountTotal is the expected total, so a caller can show, for example, 3 of 10.
    ''' </summary>
    Public Delegate Sub RecordEventEventHandler(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    ''' <summary>
    ''' Signature for notifications that carry a single free-text status message.
    ''' </summary>
    Public Delegate Sub StatusEventEventHandler(ByVal _Status As String)

#End Region

#Region "Walk Response File"
#End Region

#Region "Walk Response Data"
    ''' <summary>
    ''' Entry point of the walk. The response text comes from _Response or, if that is empty, from
    ''' gResponse. The two flags choose which response element to look for, and each
    ''' ReceivePaymentRet found is parsed into a new item on _receivePaymentList. The list belongs
    ''' to the caller and is only appended to, never cleared, so calling this twice with the same
    ''' list accumulates the records of both responses.
    ''' </summary>
    Private Sub WalkReceivePaymentQueryRs(ByVal _receivePaymentList As List(Of ReceivePayment),
                               Optional _Response As String = "",
                               Optional _AddRs As Boolean = False,
                               Optional _ModRs As Boolean = False)
        Try

            ' Checked before any parsing, so a cancel raised before the call leaves the list and
            ' gResponseNode untouched.
            If gCancel Then Exit Sub

            Dim tDoc As New XmlDocument
            ' An explicit _Response takes priority; the shared gResponse is read only when the
            ' argument is left at its empty default. LoadXml throws on malformed text, and the
            ' Catch below handles that.
            If _Response <> "" Then
                tDoc.LoadXml(_Response)
            Else
                tDoc.LoadXml(gResponse)
            End If
            Dim tNodeList As XmlNodeList
            ' _AddRs is tested first, so passing both flags as True searches only for
            ' ReceivePaymentAddRs. With neither flag set, the query response element is used.
            If _AddRs Then
                tNodeList = tDoc.GetElementsByTagName("ReceivePaymentAddRs")
            ElseIf _ModRs Then
                tNodeList = tDoc.GetElementsByTagName("ReceivePaymentModRs")
            Else
                tNodeList = tDoc.GetElementsByTagName("ReceivePaymentQueryRs")
            End If
            ' If the response has no element of the chosen kind, the method returns quietly. No
            ' error is logged, and gResponseNode keeps whatever value it held before.
            If tNodeList.Count <= 0 Then Exit Sub
            ' Only the first matching response element is kept in the shared gResponseNode; any
            ' later ones of the same name are ignored here.
            gResponseNode = tNodeList.Item(0)

            ' A negative status code stops the walk before any record is read. A value that
            ' Convert.ToInt32 cannot convert throws, and the Catch below logs it as a parse error.
            If Convert.ToInt32(gStatusCode) < 0 Then Exit Sub

            ' The leading // makes this XPath search the whole document from its root rather than
            ' only beneath gResponseNode. Every ReceivePaymentRet in the loaded response is
            ' therefore walked, in document order.
            Dim tNodeList2 As XmlNodeList = gResponseNode.SelectNodes("//ReceivePaymentRet")
            Dim i As Integer
            For i = 0 To tNodeList2.Count - 1
                ' Cancel is polled before each record, so records already parsed stay in the
                ' caller's list when the loop stops early.
                If gCancel Then
                    Exit Sub
                End If
                Dim tNode As XmlNode = tNodeList2.Item(i)
                ' Each record is parsed and appended by the helper. Because the helper catches its
                ' own exceptions, a bad record is skipped and the loop carries on with the next
                ' one.
                WalkReceivePaymentRet(tNode, _receivePaymentList)
            Next i
        Catch ex As Exception
            ' Reached for load, conversion or XPath failures at this level. It logs under gMyName
            ' and also records the failure through NewError against TableNameQB, tagged with this
            ' method's name; nothing is rethrown to the caller.
            glog.LogEntry(gError, "Error Parsing ReceivePayment Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkReceivePaymentQueryRs", ex.Message, "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Builds one ReceivePayment from a single ReceivePaymentRet node and appends it to
    ''' _receivePaymentList. Every value is taken from a direct child path of the node, so elements
    ''' nested elsewhere are not picked up. A missing element leaves the matching property at its
    ''' default, and the record reaches the list only if the whole method completes without an
    ''' exception.
    ''' </summary>
    Private Sub WalkReceivePaymentRet(ByVal ReceivePaymentRet As XmlNode,
                                      ByVal _receivePaymentList As List(Of ReceivePayment))
        'aggiungo un elemento alla lista
        Try
            ' Cancel is checked again so that a single call made outside the loop also respects
            ' it.
            If gCancel Then Exit Sub
            ' A missing node produces no record and no error entry.
            If ReceivePaymentRet Is Nothing Then Exit Sub
            Dim tcustomerjob As New ReceivePayment
            With tcustomerjob
                ' Pattern used for every scalar field: the empty Then branch means "element
                ' absent, keep the default", and the Else branch copies the element's InnerText.
                ' For example, a TxnID element containing 1A-2B gives TxnID = "1A-2B".
                If ReceivePaymentRet.SelectSingleNode("./TxnID") Is Nothing Then
                Else
                    .TxnID = ReceivePaymentRet.SelectSingleNode("./TxnID").InnerText
                End If
                If ReceivePaymentRet.SelectSingleNode("./TimeCreated") Is Nothing Then
                Else
                    .TimeCreated = ReceivePaymentRet.SelectSingleNode("./TimeCreated").InnerText
                End If
                If ReceivePaymentRet.SelectSingleNode("./TimeModified") Is Nothing Then
                Else
                    .TimeModified = ReceivePaymentRet.SelectSingleNode("./TimeModified").InnerText
                End If
                If ReceivePaymentRet.SelectSingleNode("./EditSequence") Is Nothing Then
                Else
                    .EditSequence = ReceivePaymentRet.SelectSingleNode("./EditSequence").InnerText
                End If
                If ReceivePaymentRet.SelectSingleNode("./TxnNumber") Is Nothing Then
                Else
                    .TxnNumber = ReceivePaymentRet.SelectSingleNode("./TxnNumber").InnerText
                End If
                ' Reference elements are handled in two levels. ListID and FullName are looked up
                ' only when the CustomerRef element exists, and each of them is copied
                ' independently, so a reference that carries only FullName still fills
                ' CustomerRef_FullName.
                If ReceivePaymentRet.SelectSingleNode("./CustomerRef") Is Nothing Then
                Else
                    If ReceivePaymentRet.SelectSingleNode("./CustomerRef/ListID") Is Nothing Then
                    Else
                        .CustomerRef_ListID = ReceivePaymentRet.SelectSingleNode("./CustomerRef/ListID").InnerText
                    End If
                    If ReceivePaymentRet.SelectSingleNode("./CustomerRef/FullName") Is Nothing Then
                    Else
                        .CustomerRef_FullName = ReceivePaymentRet.SelectSingleNode("./CustomerRef/FullName").InnerText
                    End If
                End If
                ' Same two-level pattern as CustomerRef, filling the ARAccountRef_ListID and
                ' ARAccountRef_FullName pair.
                If ReceivePaymentRet.SelectSingleNode("./ARAccountRef") Is Nothing Then
                Else
                    If ReceivePaymentRet.SelectSingleNode("./ARAccountRef/ListID") Is Nothing Then
                    Else
                        .ARAccountRef_ListID = ReceivePaymentRet.SelectSingleNode("./ARAccountRef/ListID").InnerText
                    End If
                    If ReceivePaymentRet.SelectSingleNode("./ARAccountRef/FullName") Is Nothing Then
                    Else
                        .ARAccountRef_FullName = ReceivePaymentRet.SelectSingleNode("./ARAccountRef/FullName").InnerText
                    End If
                End If
                If ReceivePaymentRet.SelectSingleNode("./TxnDate") Is Nothing Then
                Else
                    .TxnDate = ReceivePaymentRet.SelectSingleNode("./TxnDate").InnerText
                End If
                If ReceivePaymentRet.SelectSingleNode("./RefNumber") Is Nothing Then
                Else
                    .RefNumber = ReceivePaymentRet.SelectSingleNode("./RefNumber").InnerText
                End If
                ' The amount is assigned directly from the element text; no rounding or parsing is
                ' done in this method.
                If ReceivePaymentRet.SelectSingleNode("./TotalAmount") Is Nothing Then
                Else
                    .TotalAmount = ReceivePaymentRet.SelectSingleNode("./TotalAmount").InnerText
                End If
                ' Currency reference, read with the same ListID/FullName pattern; both fields stay
                ' at their defaults when CurrencyRef is absent.
                If ReceivePaymentRet.SelectSingleNode("./CurrencyRef") Is Nothing Then
                Else
                    If ReceivePaymentRet.SelectSingleNode("./CurrencyRef/ListID") Is Nothing Then
                    Else
                        .CurrencyRef_ListID = ReceivePaymentRet.SelectSingleNode("./CurrencyRef/ListID").InnerText
                    End If
                    If ReceivePaymentRet.SelectSingleNode("./CurrencyRef/FullName") Is Nothing Then
                    Else
                        .CurrencyRef_FullName = ReceivePaymentRet.SelectSingleNode("./CurrencyRef/FullName").InnerText
                    End If
                End If
                If ReceivePaymentRet.SelectSingleNode("./ExchangeRate") Is Nothing Then
                Else
                    .ExchangeRate = ReceivePaymentRet.SelectSingleNode("./ExchangeRate").InnerText
                End If
                If ReceivePaymentRet.SelectSingleNode("./TotalAmountInHomeCurrency") Is Nothing Then
                Else
                    .TotalAmountInHomeCurrency = ReceivePaymentRet.SelectSingleNode("./TotalAmountInHomeCurrency").InnerText
                End If
                ' Payment method reference, read with the same two-level lookup.
                If ReceivePaymentRet.SelectSingleNode("./PaymentMethodRef") Is Nothing Then
                Else
                    If ReceivePaymentRet.SelectSingleNode("./PaymentMethodRef/ListID") Is Nothing Then
                    Else
                        .PaymentMethodRef_ListID = ReceivePaymentRet.SelectSingleNode("./PaymentMethodRef/ListID").InnerText
                    End If
                    If ReceivePaymentRet.SelectSingleNode("./PaymentMethodRef/FullName") Is Nothing Then
                    Else
                        .PaymentMethodRef_FullName = ReceivePaymentRet.SelectSingleNode("./PaymentMethodRef/FullName").InnerText
                    End If
                End If
                If ReceivePaymentRet.SelectSingleNode("./Memo") Is Nothing Then
                Else
                    .Memo = ReceivePaymentRet.SelectSingleNode("./Memo").InnerText
                End If
                ' Deposit account reference, again read only when its parent element is present.
                If ReceivePaymentRet.SelectSingleNode("./DepositToAccountRef") Is Nothing Then
                Else
                    If ReceivePaymentRet.SelectSingleNode("./DepositToAccountRef/ListID") Is Nothing Then
                    Else
                        .DepositToAccountRef_ListID = ReceivePaymentRet.SelectSingleNode("./DepositToAccountRef/ListID").InnerText
                    End If
                    If ReceivePaymentRet.SelectSingleNode("./DepositToAccountRef/FullName") Is Nothing Then
                    Else
                        .DepositToAccountRef_FullName = ReceivePaymentRet.SelectSingleNode("./DepositToAccountRef/FullName").InnerText
                    End If
                End If
                If ReceivePaymentRet.SelectSingleNode("./UnusedPayment") Is Nothing Then
                Else
                    .UnusedPayment = ReceivePaymentRet.SelectSingleNode("./UnusedPayment").InnerText
                End If
                If ReceivePaymentRet.SelectSingleNode("./UnusedCredits") Is Nothing Then
                Else
                    .UnusedCredits = ReceivePaymentRet.SelectSingleNode("./UnusedCredits").InnerText
                End If
                ' The credit-card block has two independent subgroups, input info and result info.
                ' Either one may be present without the other, and each field inside them is
                ' copied only if its own element exists.
                If ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo") Is Nothing Then
                Else
                    ' Input-side values are copied into the CCTII_-prefixed properties, one
                    ' element per property, for up to nine elements.
                    If ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo") Is Nothing Then
                    Else
                        If ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardNumber") Is Nothing Then
                        Else
                            .CCTII_CreditCardNumber = ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardNumber").InnerText
                        End If
                        If ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/ExpirationMonth") Is Nothing Then
                        Else
                            .CCTII_ExpirationMonth = ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/ExpirationMonth").InnerText
                        End If
                        If ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/ExpirationYear") Is Nothing Then
                        Else
                            .CCTII_ExpirationYear = ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/ExpirationYear").InnerText
                        End If
                        If ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/NameOnCard") Is Nothing Then
                        Else
                            .CCTII_NameOnCard = ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/NameOnCard").InnerText
                        End If
                        If ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardAddress") Is Nothing Then
                        Else
                            .CCTII_CreditCardAddress = ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardAddress").InnerText
                        End If
                        If ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardPostalCode") Is Nothing Then
                        Else
                            .CCTII_CreditCardPostalCode = ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardPostalCode").InnerText
                        End If
                        If ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CommercialCardCode") Is Nothing Then
                        Else
                            .CCTII_CommercialCardCode = ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CommercialCardCode").InnerText
                        End If
                        If ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/TransactionMode") Is Nothing Then
                        Else
                            .CCTII_TransactionMode = ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/TransactionMode").InnerText
                        End If
                        If ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardTxnType") Is Nothing Then
                        Else
                            .CCTII_CreditCardTxnType = ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardTxnType").InnerText
                        End If
                    End If
                    ' Result-side values are copied into the CCTRI_-prefixed properties, again one
                    ' element per property.
                    If ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo") Is Nothing Then
                    Else
                        If ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ResultCode") Is Nothing Then
                        Else
                            .CCTRI_ResultCode = ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ResultCode").InnerText
                        End If
                        If ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ResultMessage") Is Nothing Then
                        Else
                            .CCTRI_ResultMessage = ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ResultMessage").InnerText
                        End If
                        If ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/CreditCardTransID") Is Nothing Then
                        Else
                            .CCTRI_CreditCardTransID = ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/CreditCardTransID").InnerText
                        End If
                        If ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/MerchantAccountNumber") Is Nothing Then
                        Else
                            .CCTRI_MerchantAccountNumber = ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/MerchantAccountNumber").InnerText
                        End If
                        If ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AuthorizationCode") Is Nothing Then
                        Else
                            .CCTRI_AuthorizationCode = ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AuthorizationCode").InnerText
                        End If
                        If ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AVSStreet") Is Nothing Then
                        Else
                            .CCTRI_AVSStreet = ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AVSStreet").InnerText
                        End If
                        If ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AVSZip") Is Nothing Then
                        Else
                            .CCTRI_AVSZip = ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AVSZip").InnerText
                        End If
                        If ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/CardSecurityCodeMatch") Is Nothing Then
                        Else
                            .CCTRI_CardSecurityCodeMatch = ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/CardSecurityCodeMatch").InnerText
                        End If
                        If ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ReconBatchID") Is Nothing Then
                        Else
                            .CCTRI_ReconBatchID = ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ReconBatchID").InnerText
                        End If
                        If ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/PaymentGroupingCode") Is Nothing Then
                        Else
                            .CCTRI_PaymentGroupingCode = ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/PaymentGroupingCode").InnerText
                        End If
                        If ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/PaymentStatus") Is Nothing Then
                        Else
                            .CCTRI_PaymentStatus = ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/PaymentStatus").InnerText
                        End If
                        If ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/TxnAuthorizationTime") Is Nothing Then
                        Else
                            .CCTRI_TxnAuthorizationTime = ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/TxnAuthorizationTime").InnerText
                        End If
                        If ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/TxnAuthorizationStamp") Is Nothing Then
                        Else
                            .CCTRI_TxnAuthorizationStamp = ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/TxnAuthorizationStamp").InnerText
                        End If
                        If ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ClientTransID") Is Nothing Then
                        Else
                            .CCTRI_ClientTransID = ReceivePaymentRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ClientTransID").InnerText
                        End If
                    End If
                End If
                ' Last scalar field; the child collections are read after it.
                If ReceivePaymentRet.SelectSingleNode("./ExternalGUID") Is Nothing Then
                Else
                    .ExternalGUID = ReceivePaymentRet.SelectSingleNode("./ExternalGUID").InnerText
                End If
                'appliedToTxnRetList ParentDesc= ReceivePayment
                Dim dList As XmlNodeList
                ' The relative path selects only the direct AppliedToTxnRet children of this
                ' payment. If there are none, the list is empty and the loop below does not run.
                dList = ReceivePaymentRet.SelectNodes("./AppliedToTxnRet")
                If dList Is Nothing Then
                Else
                    Dim x As Integer = 0
                    ' Replaced at the top of every pass, so this first instance is never used as a
                    ' record.
                    Dim rec As New AppliedToTxnRet
                    For x = 0 To dList.Count - 1
                        ' A fresh instance for each element, so that values and linked
                        ' transactions from the previous element cannot carry over into fields
                        ' that the next element lacks.
                        rec = New AppliedToTxnRet
                        Dim xNode As XmlNode
                        xNode = dList.Item(x)
                        With rec
                            ' Same presence-check pattern as the parent record, applied to this
                            ' applied-transaction element.
                            If xNode.SelectSingleNode("./TxnID") Is Nothing Then
                            Else
                                .TxnID = xNode.SelectSingleNode("./TxnID").InnerText
                            End If
                            If xNode.SelectSingleNode("./TxnType") Is Nothing Then
                            Else
                                .TxnType = xNode.SelectSingleNode("./TxnType").InnerText
                            End If
                            If xNode.SelectSingleNode("./TxnDate") Is Nothing Then
                            Else
                                .TxnDate = xNode.SelectSingleNode("./TxnDate").InnerText
                            End If
                            If xNode.SelectSingleNode("./RefNumber") Is Nothing Then
                            Else
                                .RefNumber = xNode.SelectSingleNode("./RefNumber").InnerText
                            End If
                            If xNode.SelectSingleNode("./BalanceRemaining") Is Nothing Then
                            Else
                                .BalanceRemaining = xNode.SelectSingleNode("./BalanceRemaining").InnerText
                            End If
                            If xNode.SelectSingleNode("./Amount") Is Nothing Then
                            Else
                                .Amount = xNode.SelectSingleNode("./Amount").InnerText
                            End If
                            If xNode.SelectSingleNode("./DiscountAmount") Is Nothing Then
                            Else
                                .DiscountAmount = xNode.SelectSingleNode("./DiscountAmount").InnerText
                            End If
                            ' Discount account reference of the applied transaction, read with the
                            ' same ListID/FullName pattern.
                            If xNode.SelectSingleNode("./DiscountAccountRef") Is Nothing Then
                            Else
                                If xNode.SelectSingleNode("./DiscountAccountRef/ListID") Is Nothing Then
                                Else
                                    .DiscountAccountRef_ListID = xNode.SelectSingleNode("./DiscountAccountRef/ListID").InnerText
                                End If
                                If xNode.SelectSingleNode("./DiscountAccountRef/FullName") Is Nothing Then
                                Else
                                    .DiscountAccountRef_FullName = xNode.SelectSingleNode("./DiscountAccountRef/FullName").InnerText
                                End If
                            End If
                            ' Discount class reference, read the same way.
                            If xNode.SelectSingleNode("./DiscountClassRef") Is Nothing Then
                            Else
                                If xNode.SelectSingleNode("./DiscountClassRef/ListID") Is Nothing Then
                                Else
                                    .DiscountClassRef_ListID = xNode.SelectSingleNode("./DiscountClassRef/ListID").InnerText
                                End If
                                If xNode.SelectSingleNode("./DiscountClassRef/FullName") Is Nothing Then
                                Else
                                    .DiscountClassRef_FullName = xNode.SelectSingleNode("./DiscountClassRef/FullName").InnerText
                                End If
                            End If
                            'linkedTxnList ParentDesc= AppliedToTxnRet
                            Dim eList As XmlNodeList
                            ' Direct LinkedTxn children of this applied transaction only; no match
                            ' means an empty list and no iterations.
                            eList = xNode.SelectNodes("./LinkedTxn")
                            If eList Is Nothing Then
                            Else
                                ' Like rec, this instance is replaced at the start of each pass,
                                ' so every LinkedTxn added to the list is a separate object.
                                Dim recx2 As New LinkedTxn
                                Dim y As Integer = 0
                                For y = 0 To eList.Count - 1
                                    recx2 = New LinkedTxn
                                    Dim x2Node As XmlNode
                                    x2Node = eList.Item(y)
                                    With recx2
                                        If x2Node.SelectSingleNode("./TxnID") Is Nothing Then
                                        Else
                                            .TxnID = x2Node.SelectSingleNode("./TxnID").InnerText
                                        End If
                                        If x2Node.SelectSingleNode("./TxnType") Is Nothing Then
                                        Else
                                            .TxnType = x2Node.SelectSingleNode("./TxnType").InnerText
                                        End If
                                        If x2Node.SelectSingleNode("./TxnDate") Is Nothing Then
                                        Else
                                            .TxnDate = x2Node.SelectSingleNode("./TxnDate").InnerText
                                        End If
                                        If x2Node.SelectSingleNode("./RefNumber") Is Nothing Then
                                        Else
                                            .RefNumber = x2Node.SelectSingleNode("./RefNumber").InnerText
                                        End If
                                        If x2Node.SelectSingleNode("./LinkType") Is Nothing Then
                                        Else
                                            .LinkType = x2Node.SelectSingleNode("./LinkType").InnerText
                                        End If
                                        If x2Node.SelectSingleNode("./Amount") Is Nothing Then
                                        Else
                                            .Amount = x2Node.SelectSingleNode("./Amount").InnerText
                                        End If
                                    End With
                                    ' Links the child to its parent applied transaction. This
                                    ' works only because rec.TxnID was already filled in the With
                                    ' block above, so the assignment must stay after the field
                                    ' copying.
                                    recx2.PARENT_IDKEY = rec.TxnID
                                    ' Position is one-based in document order: the third LinkedTxn
                                    ' under an applied transaction (y = 2) gets SeqNum 3.
                                    recx2.SeqNum = y + 1
                                    ' Added to the current rec before rec itself goes into the
                                    ' payment's list.
                                    rec.linkedTxnList.Add(recx2)
                                Next y
                            End If
                        End With
                        ' Ties the applied transaction to the payment through the payment's TxnID,
                        ' which was read at the top of this With block. If the payment had no
                        ' TxnID element, this gets whatever default TxnID holds.
                        rec.PARENT_IDKEY = tcustomerjob.TxnID
                        ' One-based position among the payment's applied transactions: x = 0 gives
                        ' SeqNum 1.
                        rec.SeqNum = x + 1
                        ' Appended in document order, after all of its LinkedTxn entries have been
                        ' attached.
                        tcustomerjob.appliedToTxnRetList.Add(rec)
                    Next x
                End If
            End With
            ' The record is appended only here, after every field and child list has been filled,
            ' so a failure anywhere above leaves this payment out of the list entirely.
            _receivePaymentList.Add(tcustomerjob)
        Catch ex As Exception
            ' The error is logged under gAppName and recorded through NewError, and then the
            ' method returns normally. The calling loop therefore continues with the next
            ' ReceivePaymentRet.
            glog.LogEntry(gError, ex.Message, gAppName, False)
            NewError(TableNameQB, "WalkReceivePaymentRet", ex.Message, "", Nothing)
        End Try
    End Sub
#End Region

End Class

#Region "Misc"
''' <summary>
''' A flat record of string fields; all of them start as empty strings rather than Nothing, so unset
''' values can be compared against "" without null checks. No code in this file fills or reads it.
''' </summary>
Public Class ReceivePaymentToDeposit
    Public TxnID As String = ""
    Public TxnLineID As String = ""
    Public TxnType As String = ""
    Public CustomerRef_ListID As String = ""   'IDTYPE
    Public CustomerRef_FullName As String = ""   'STRTYPE
    Public TxnDate As String = ""   'DATETIMETYPE
    Public RefNumber As String = ""  'STRTYPE
    ''' <summary>
    ''' Held as text like the other fields; nothing here converts it to a number.
    ''' </summary>
    Public Amount As String = ""
    Public CurrencyRef_ListID As String = ""   'IDTYPE
    Public CurrencyRef_FullName As String = ""   'STRTYPE
    ''' <summary>
    ''' A string, like the amounts; its format depends on whatever code assigns it.
    ''' </summary>
    Public ExchangeRate As String = ""
    Public AmountInHomeCurrency As String = ""
    ''' <summary>
    ''' A free-form string that is not tied to any XML element read in this file.
    ''' </summary>
    Public UserData As String = ""
End Class
#End Region
