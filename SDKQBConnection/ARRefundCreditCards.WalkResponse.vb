' Turns an XML response holding refund records into ARRefundCreditCard objects appended to a list
' the caller supplies. WalkARRefundCreditCardQueryRs loads the XML, either from its argument or
' from the shared gResponse, finds the response element, and passes each ARRefundCreditCardRet
' node to WalkARRefundCreditCardRet. That method copies each child element's text into the
' matching property, builds one AppliedToTxnRet per applied-transaction child, and then adds the
' finished record. Both methods stop early when the shared gCancel flag is set. Both catch every
' exception, logging it through glog and NewError instead of rethrowing, so the caller can receive
' a partial list with no error returned. gStatusCode is read here but not set, so it must already
' hold the status of the same response.
Imports System.Xml
Imports SDKDatabase
Imports Enumerations
Partial Public Class ARRefundCreditCards
    ''' <summary>
    ''' Handler signatures for cancel, error, progress and status notifications; the walk methods in
    ''' this file do not raise any of them.
    ''' </summary>
    Public Delegate Sub CancelEventEventHandler()
    Public Delegate Sub ErrorEventEventHandler(ByVal _Message As String)
    ''' <summary>
    ''' The progress handler receives how many records have been handled so far and the total
    ''' expected.
    ''' </summary>
    Public Delegate Sub RecordEventEventHandler(ByVal _CountSent As Integer, ByVal _CountTotal As Integer)
    Public Delegate Sub StatusEventEventHandler(ByVal _Status As String)

#Region "Walk Functions"
    ''' <summary>
    ''' Entry point of the walk: parses one response and fills the list. An empty or omitted
    ''' _Response falls back to gResponse. _AddRs chooses between the add-response and
    ''' query-response element names. Records are appended, so entries already in the list are kept.
    ''' </summary>
    Private Sub WalkARRefundCreditCardQueryRs(ByVal _aRRefundCreditCardList As List(Of ARRefundCreditCard), Optional ByVal _Response As String = "", Optional ByVal _AddRs As Boolean = False)
        Try
            ' Checking cancel before any parsing means a cancelled run leaves the list untouched.
            If gCancel Then Exit Sub
            Dim domdoc As New XmlDocument
            Dim nodelist As XmlNodeList
            If _Response <> "" Then
                ' Malformed XML makes LoadXml throw, which is handled by the catch below, so
                ' nothing is added and the error is logged.
                domdoc.LoadXml(_Response)
            Else
                domdoc.LoadXml(gResponse)
            End If

            ' Add and query replies wrap the same record element in different response tags, so
            ' only the outer tag name changes here.
            If _AddRs Then
                nodelist = domdoc.GetElementsByTagName("ARRefundCreditCardAddRs")
            Else
                nodelist = domdoc.GetElementsByTagName("ARRefundCreditCardQueryRs")
            End If
            ' When the expected response element is absent, the method returns quietly with the
            ' list unchanged and nothing logged.
            If nodelist.Count > 0 Then      ' We have a good response
                ' Only the first matching response element is kept, in the shared gResponseNode,
                ' which other code may read afterwards.
                gResponseNode = nodelist.Item(0)

                ' A negative status skips record walking entirely, so an empty result adds
                ' nothing. A status that cannot be converted to an integer throws and ends in the
                ' catch.
                If Convert.ToInt32(gStatusCode) >= 0 Then   ' error gStatusCode of -1 = no items found

                    ' The XPath begins with //, so it searches from the document root rather than
                    ' below gResponseNode. Record nodes under any response element in the document
                    ' are therefore walked, not just those under the first one.
                    Dim nodes As XmlNodeList = gResponseNode.SelectNodes("//ARRefundCreditCardRet")
                    For i As Integer = 0 To nodes.Count - 1
                        ' A cancel between records stops the loop, but records already added stay
                        ' in the list.
                        If gCancel Then Exit For
                        Dim node As XmlNode = nodes.Item(i)

                        ' Each record handles its own exceptions, so a bad record is logged and
                        ' skipped while the loop continues with the next one.
                        WalkARRefundCreditCardRet(node, _aRRefundCreditCardList)

                    Next
                End If
            End If
        Catch ex As Exception
            ' Both the log entry and NewError receive the exception message. The exception is then
            ' swallowed, so callers must check the error record rather than expect a throw.
            glog.LogEntry(gError, "Error Parsing ARRefundCreditCard Table." & ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkARRefundCreditCardQueryRs", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Builds one ARRefundCreditCard from a single record node and appends it to the list. Every
    ''' element is optional: a missing element leaves that property at its default value.
    ''' </summary>
    Private Sub WalkARRefundCreditCardRet(ByVal ARRefundCreditCardRet As XmlNode, ByVal _aRRefundCreditCardList As List(Of ARRefundCreditCard))
        Try
            If gCancel Then Exit Sub
            ' A Nothing node is ignored without logging, and no record is added.
            If ARRefundCreditCardRet Is Nothing Then    ' No record
                Exit Sub
            End If
            ' A new object is created per node, so list entries never share state.
            Dim qbARRefundCreditCard As New ARRefundCreditCard

            With qbARRefundCreditCard
                ' Each field uses the same pattern. The XPath is evaluated once to test for
                ' presence and again to read InnerText, and "./" keeps the lookup to direct
                ' children of this record.
                If ARRefundCreditCardRet.SelectSingleNode("./TxnID") IsNot Nothing Then .TxnID = ARRefundCreditCardRet.SelectSingleNode("./TxnID").InnerText
                If ARRefundCreditCardRet.SelectSingleNode("./TimeCreated") IsNot Nothing Then .TimeCreated = ARRefundCreditCardRet.SelectSingleNode("./TimeCreated").InnerText
                If ARRefundCreditCardRet.SelectSingleNode("./TimeModified") IsNot Nothing Then .TimeModified = ARRefundCreditCardRet.SelectSingleNode("./TimeModified").InnerText
                If ARRefundCreditCardRet.SelectSingleNode("./EditSequence") IsNot Nothing Then .EditSequence = ARRefundCreditCardRet.SelectSingleNode("./EditSequence").InnerText
                If ARRefundCreditCardRet.SelectSingleNode("./TxnNumber") IsNot Nothing Then .TxnNumber = ARRefundCreditCardRet.SelectSingleNode("./TxnNumber").InnerText
                ' The parent reference is tested first, and its ListID and FullName children are
                ' each optional. A CustomerRef holding only FullName sets that property alone.
                If ARRefundCreditCardRet.SelectSingleNode("./CustomerRef") IsNot Nothing Then
                    If ARRefundCreditCardRet.SelectSingleNode("./CustomerRef/ListID") IsNot Nothing Then .CustomerRef_ListID = ARRefundCreditCardRet.SelectSingleNode("./CustomerRef/ListID").InnerText
                    If ARRefundCreditCardRet.SelectSingleNode("./CustomerRef/FullName") IsNot Nothing Then .CustomerRef_FullName = ARRefundCreditCardRet.SelectSingleNode("./CustomerRef/FullName").InnerText
                End If
                If ARRefundCreditCardRet.SelectSingleNode("./RefundFromAccountRef") IsNot Nothing Then
                    If ARRefundCreditCardRet.SelectSingleNode("./RefundFromAccountRef/ListID") IsNot Nothing Then .RefundFromAccountRef_ListID = ARRefundCreditCardRet.SelectSingleNode("./RefundFromAccountRef/ListID").InnerText
                    If ARRefundCreditCardRet.SelectSingleNode("./RefundFromAccountRef/FullName") IsNot Nothing Then .RefundFromAccountRef_FullName = ARRefundCreditCardRet.SelectSingleNode("./RefundFromAccountRef/FullName").InnerText
                End If
                If ARRefundCreditCardRet.SelectSingleNode("./ARAccountRef") IsNot Nothing Then
                    If ARRefundCreditCardRet.SelectSingleNode("./ARAccountRef/ListID") IsNot Nothing Then .ARAccountRef_ListID = ARRefundCreditCardRet.SelectSingleNode("./ARAccountRef/ListID").InnerText
                    If ARRefundCreditCardRet.SelectSingleNode("./ARAccountRef/FullName") IsNot Nothing Then .ARAccountRef_FullName = ARRefundCreditCardRet.SelectSingleNode("./ARAccountRef/FullName").InnerText
                End If
                If ARRefundCreditCardRet.SelectSingleNode("./TxnDate") IsNot Nothing Then .TxnDate = ARRefundCreditCardRet.SelectSingleNode("./TxnDate").InnerText
                If ARRefundCreditCardRet.SelectSingleNode("./RefNumber") IsNot Nothing Then .RefNumber = ARRefundCreditCardRet.SelectSingleNode("./RefNumber").InnerText
                ' TotalAmount is taken as raw element text; any conversion depends on how the
                ' property is typed.
                If ARRefundCreditCardRet.SelectSingleNode("./TotalAmount") IsNot Nothing Then .TotalAmount = ARRefundCreditCardRet.SelectSingleNode("./TotalAmount").InnerText
                If ARRefundCreditCardRet.SelectSingleNode("./Address") IsNot Nothing Then
                    If ARRefundCreditCardRet.SelectSingleNode("./Address/Addr1") IsNot Nothing Then .Address_Addr1 = ARRefundCreditCardRet.SelectSingleNode("./Address/Addr1").InnerText
                    If ARRefundCreditCardRet.SelectSingleNode("./Address/Addr2") IsNot Nothing Then .Address_Addr2 = ARRefundCreditCardRet.SelectSingleNode("./Address/Addr2").InnerText
                    If ARRefundCreditCardRet.SelectSingleNode("./Address/Addr3") IsNot Nothing Then .Address_Addr3 = ARRefundCreditCardRet.SelectSingleNode("./Address/Addr3").InnerText
                    If ARRefundCreditCardRet.SelectSingleNode("./Address/Addr4") IsNot Nothing Then .Address_Addr4 = ARRefundCreditCardRet.SelectSingleNode("./Address/Addr4").InnerText
                    If ARRefundCreditCardRet.SelectSingleNode("./Address/Addr5") IsNot Nothing Then .Address_Addr5 = ARRefundCreditCardRet.SelectSingleNode("./Address/Addr5").InnerText
                    If ARRefundCreditCardRet.SelectSingleNode("./Address/City") IsNot Nothing Then .Address_City = ARRefundCreditCardRet.SelectSingleNode("./Address/City").InnerText
                    If ARRefundCreditCardRet.SelectSingleNode("./Address/State") IsNot Nothing Then .Address_State = ARRefundCreditCardRet.SelectSingleNode("./Address/State").InnerText
                    If ARRefundCreditCardRet.SelectSingleNode("./Address/PostalCode") IsNot Nothing Then .Address_PostalCode = ARRefundCreditCardRet.SelectSingleNode("./Address/PostalCode").InnerText
                    If ARRefundCreditCardRet.SelectSingleNode("./Address/Country") IsNot Nothing Then .Address_Country = ARRefundCreditCardRet.SelectSingleNode("./Address/Country").InnerText
                    If ARRefundCreditCardRet.SelectSingleNode("./Address/Note") IsNot Nothing Then .Address_Note = ARRefundCreditCardRet.SelectSingleNode("./Address/Note").InnerText
                End If
                If ARRefundCreditCardRet.SelectSingleNode("./PaymentMethodRef") IsNot Nothing Then
                    If ARRefundCreditCardRet.SelectSingleNode("./PaymentMethodRef/ListID") IsNot Nothing Then .PaymentMethodRef_ListID = ARRefundCreditCardRet.SelectSingleNode("./PaymentMethodRef/ListID").InnerText
                    If ARRefundCreditCardRet.SelectSingleNode("./PaymentMethodRef/FullName") IsNot Nothing Then .PaymentMethodRef_FullName = ARRefundCreditCardRet.SelectSingleNode("./PaymentMethodRef/FullName").InnerText
                End If
                If ARRefundCreditCardRet.SelectSingleNode("./Memo") IsNot Nothing Then .Memo = ARRefundCreditCardRet.SelectSingleNode("./Memo").InnerText
                ' Card details sit two levels deep. Input values map to CCTII_ properties and
                ' result values map to CCTRI_ properties, and each sub-block is read only if
                ' present.
                If ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo") IsNot Nothing Then
                    If ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo") IsNot Nothing Then
                        If ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardNumber") IsNot Nothing Then .CCTII_CreditCardNumber = ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardNumber").InnerText
                        If ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/ExpirationMonth") IsNot Nothing Then .CCTII_ExpirationMonth = ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/ExpirationMonth").InnerText
                        If ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/ExpirationYear") IsNot Nothing Then .CCTII_ExpirationYear = ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/ExpirationYear").InnerText
                        If ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/NameOnCard") IsNot Nothing Then .CCTII_NameOnCard = ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/NameOnCard").InnerText
                        If ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardAddress") IsNot Nothing Then .CCTII_CreditCardAddress = ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardAddress").InnerText
                        If ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardPostalCode") IsNot Nothing Then .CCTII_CreditCardPostalCode = ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardPostalCode").InnerText
                        If ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CommercialCardCode") IsNot Nothing Then .CCTII_CommercialCardCode = ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CommercialCardCode").InnerText
                        If ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/TransactionMode") IsNot Nothing Then .CCTII_TransactionMode = ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/TransactionMode").InnerText
                        If ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardTxnType") IsNot Nothing Then .CCTII_CreditCardTxnType = ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnInputInfo/CreditCardTxnType").InnerText
                    End If
                    ' The result block is checked independently of the input block, so a record
                    ' may fill either group, both, or neither.
                    If ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo") IsNot Nothing Then
                        If ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ResultCode") IsNot Nothing Then .CCTRI_ResultCode = ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ResultCode").InnerText
                        If ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ResultMessage") IsNot Nothing Then .CCTRI_ResultMessage = ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ResultMessage").InnerText
                        If ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/CreditCardTransID") IsNot Nothing Then .CCTRI_CreditCardTransID = ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/CreditCardTransID").InnerText
                        If ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/MerchantAccountNumber") IsNot Nothing Then .CCTRI_MerchantAccountNumber = ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/MerchantAccountNumber").InnerText
                        If ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AuthorizationCode") IsNot Nothing Then .CCTRI_AuthorizationCode = ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AuthorizationCode").InnerText
                        If ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AVSStreet") IsNot Nothing Then .CCTRI_AVSStreet = ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AVSStreet").InnerText
                        If ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AVSZip") IsNot Nothing Then .CCTRI_AVSZip = ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/AVSZip").InnerText
                        If ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/CardSecurityCodeMatch") IsNot Nothing Then .CCTRI_CardSecurityCodeMatch = ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/CardSecurityCodeMatch").InnerText
                        If ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ReconBatchID") IsNot Nothing Then .CCTRI_ReconBatchID = ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ReconBatchID").InnerText
                        If ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/PaymentGroupingCode") IsNot Nothing Then .CCTRI_PaymentGroupingCode = ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/PaymentGroupingCode").InnerText
                        If ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/PaymentStatus") IsNot Nothing Then .CCTRI_PaymentStatus = ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/PaymentStatus").InnerText
                        If ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/TxnAuthorizationTime") IsNot Nothing Then .CCTRI_TxnAuthorizationTime = ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/TxnAuthorizationTime").InnerText
                        If ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/TxnAuthorizationStamp") IsNot Nothing Then .CCTRI_TxnAuthorizationStamp = ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/TxnAuthorizationStamp").InnerText
                        If ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ClientTransID") IsNot Nothing Then .CCTRI_ClientTransID = ARRefundCreditCardRet.SelectSingleNode("./CreditCardTxnInfo/CreditCardTxnResultInfo/ClientTransID").InnerText
                    End If
                End If
                ' Home-currency and exchange-rate values are stored as text, just like the
                ' transaction-currency amounts above.
                If ARRefundCreditCardRet.SelectSingleNode("./TotalAmountInHomeCurrency") IsNot Nothing Then .TotalAmountInHomeCurrency = ARRefundCreditCardRet.SelectSingleNode("./TotalAmountInHomeCurrency").InnerText
                If ARRefundCreditCardRet.SelectSingleNode("./ExchangeRate") IsNot Nothing Then .ExchangeRate = ARRefundCreditCardRet.SelectSingleNode("./ExchangeRate").InnerText
                If ARRefundCreditCardRet.SelectSingleNode("./CurrencyRef") IsNot Nothing Then
                    If ARRefundCreditCardRet.SelectSingleNode("./CurrencyRef/ListID") IsNot Nothing Then .CurrencyRef_ListID = ARRefundCreditCardRet.SelectSingleNode("./CurrencyRef/ListID").InnerText
                    If ARRefundCreditCardRet.SelectSingleNode("./CurrencyRef/FullName") IsNot Nothing Then .CurrencyRef_FullName = ARRefundCreditCardRet.SelectSingleNode("./CurrencyRef/FullName").InnerText
                End If
                ' Applied-transaction children are collected in document order. With no matches,
                ' the loop below runs zero times and the record still gets added.
                Dim nodelistAppliedTxn As XmlNodeList = ARRefundCreditCardRet.SelectNodes("./RefundAppliedToTxnRet")
                If nodelistAppliedTxn IsNot Nothing Then
                    Dim loopcnt As Integer = 0
                    ' The initial instance is replaced on every pass, so each list entry is a
                    ' separate object.
                    Dim qbAppliedToTxnRet As New AppliedToTxnRet
                    For loopcnt = 0 To nodelistAppliedTxn.Count - 1
                        Dim node As XmlNode = nodelistAppliedTxn.Item(loopcnt)
                        qbAppliedToTxnRet = New AppliedToTxnRet
                        With qbAppliedToTxnRet
                            If node.SelectSingleNode("./TxnID") IsNot Nothing Then .TxnID = node.SelectSingleNode("./TxnID").InnerText
                            If node.SelectSingleNode("./TxnType") IsNot Nothing Then .TxnType = node.SelectSingleNode("./TxnType").InnerText
                            If node.SelectSingleNode("./TxnDate") IsNot Nothing Then .TxnDate = node.SelectSingleNode("./TxnDate").InnerText
                            If node.SelectSingleNode("./RefNumber") IsNot Nothing Then .RefNumber = node.SelectSingleNode("./RefNumber").InnerText
                            If node.SelectSingleNode("./CreditRemaining") IsNot Nothing Then .CreditRemaining = node.SelectSingleNode("./CreditRemaining").InnerText
                            ' The RefundAmount element is stored in the Amount property, unlike
                            ' the other fields, which keep their element names.
                            If node.SelectSingleNode("./RefundAmount") IsNot Nothing Then .Amount = node.SelectSingleNode("./RefundAmount").InnerText
                            If node.SelectSingleNode("./CreditRemainingInHomeCurrency") IsNot Nothing Then .CreditRemainingInHomeCurrency = node.SelectSingleNode("./CreditRemainingInHomeCurrency").InnerText
                            If node.SelectSingleNode("./RefundAmountInHomeCurrency") IsNot Nothing Then .RefundAmountInHomeCurrency = node.SelectSingleNode("./RefundAmountInHomeCurrency").InnerText

                        End With
                        ' The inner With has ended, so this call targets the refund record's
                        ' appliedToTxnRetList. For example, two RefundAppliedToTxnRet children
                        ' produce two entries, in the same order.
                        .appliedToTxnRetList.Add(qbAppliedToTxnRet)
                    Next

                End If
            End With

            ' The record is appended only after every field has been read. An exception anywhere
            ' above skips the whole record instead of adding a partly filled one.
            _aRRefundCreditCardList.Add(qbARRefundCreditCard)
        Catch ex As Exception
            ' Unlike the outer method, the log text here carries only the exception message, with
            ' no table prefix.
            glog.LogEntry(gError, ex.Message, gMyName, False)
            NewError(TableNameQB, "WalkARRefundCreditCardRet", ex.Message, "", Nothing)
        End Try
    End Sub
#End Region

End Class
