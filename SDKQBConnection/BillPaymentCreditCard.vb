''' <summary>
''' One bill payment by credit card with the bills it pays. Every field is text and "" means not
''' set, so the builder leaves empty fields out.
''' </summary>
Public Class BillPaymentCreditCard

    ''' <summary>
    ''' Holds one credit-card bill payment as text fields, fills them from a database row, checks
    ''' the rules for an add request, and writes that request's body. The order of calls is
    ''' SetDataFromDB, then CheckBeforeSend_AddRq, then BuildXml_AddRq, and the build should run
    ''' only when the check returned "". appliedToTxnRetList holds the applied transactions: the
    ''' check hands each one the running message text, and the builder writes them last, sorted by
    ''' SeqNum. All three methods log failures through glog and NewError under gIDKEYUpdating, which
    ''' SetDataFromDB sets from TxnID.
    ''' </summary>
    Public appliedToTxnRetList As New List(Of AppliedToTxnRet)
    Public TxnID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    Public EditSequence As String = ""
    Public TxnNumber As String = ""
    Public PayeeEntityRef_ListID As String = ""
    Public PayeeEntityRef_FullName As String = ""
    Public APAccountRef_ListID As String = ""
    Public APAccountRef_FullName As String = ""
    Public TxnDate As String = ""
    Public CreditCardAccountRef_ListID As String = ""
    Public CreditCardAccountRef_FullName As String = ""
    Public Amount As String = ""
    Public CurrencyRef_ListID As String = ""
    Public CurrencyRef_FullName As String = ""
    Public ExchangeRate As String = ""
    Public AmountInHomeCurrency As String = ""
    Public RefNumber As String = ""
    Public Memo As String = ""
    Public ExternalGUID As String = ""
    Public UserData As String = ""
    Public Operation As String = ""

    ''' <summary>
    ''' Each column is read by name from dr, which is late-bound. DBNull becomes "", and any other
    ''' value is converted to its string form on assignment. A missing column throws and the Catch
    ''' logs it. Every field after that column keeps the value it had before the call. The method
    ''' returns nothing, so a caller learns of a failure only through the log and NewError.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            ' TxnID is read first because gIDKEYUpdating, set from it on the next line, labels any
            ' error raised while the later columns are read.
            If IsDBNull(dr("TxnID")) Then TxnID = "" Else TxnID = dr("TxnID")
            ' Set straight after the key so that a failure below is logged against this record.
            gIDKEYUpdating = TxnID
            If IsDBNull(dr("TimeCreated")) Then TimeCreated = "" Else TimeCreated = dr("TimeCreated")
            If IsDBNull(dr("TimeModified")) Then TimeModified = "" Else TimeModified = dr("TimeModified")
            If IsDBNull(dr("EditSequence")) Then EditSequence = "" Else EditSequence = dr("EditSequence")
            If IsDBNull(dr("TxnNumber")) Then TxnNumber = "" Else TxnNumber = dr("TxnNumber")
            If IsDBNull(dr("PayeeEntityRef_ListID")) Then PayeeEntityRef_ListID = "" Else PayeeEntityRef_ListID = dr("PayeeEntityRef_ListID")
            If IsDBNull(dr("PayeeEntityRef_FullName")) Then PayeeEntityRef_FullName = "" Else PayeeEntityRef_FullName = dr("PayeeEntityRef_FullName")
            If IsDBNull(dr("APAccountRef_ListID")) Then APAccountRef_ListID = "" Else APAccountRef_ListID = dr("APAccountRef_ListID")
            If IsDBNull(dr("APAccountRef_FullName")) Then APAccountRef_FullName = "" Else APAccountRef_FullName = dr("APAccountRef_FullName")
            If IsDBNull(dr("TxnDate")) Then TxnDate = "" Else TxnDate = dr("TxnDate")
            If IsDBNull(dr("CreditCardAccountRef_ListID")) Then CreditCardAccountRef_ListID = "" Else CreditCardAccountRef_ListID = dr("CreditCardAccountRef_ListID")
            If IsDBNull(dr("CreditCardAccountRef_FullName")) Then CreditCardAccountRef_FullName = "" Else CreditCardAccountRef_FullName = dr("CreditCardAccountRef_FullName")
            If IsDBNull(dr("Amount")) Then Amount = "" Else Amount = dr("Amount")
            If IsDBNull(dr("CurrencyRef_ListID")) Then CurrencyRef_ListID = "" Else CurrencyRef_ListID = dr("CurrencyRef_ListID")
            If IsDBNull(dr("CurrencyRef_FullName")) Then CurrencyRef_FullName = "" Else CurrencyRef_FullName = dr("CurrencyRef_FullName")
            If IsDBNull(dr("ExchangeRate")) Then ExchangeRate = "" Else ExchangeRate = dr("ExchangeRate")
            If IsDBNull(dr("AmountInHomeCurrency")) Then AmountInHomeCurrency = "" Else AmountInHomeCurrency = dr("AmountInHomeCurrency")
            If IsDBNull(dr("RefNumber")) Then RefNumber = "" Else RefNumber = dr("RefNumber")
            If IsDBNull(dr("Memo")) Then Memo = "" Else Memo = dr("Memo")
            If IsDBNull(dr("ExternalGUID")) Then ExternalGUID = "" Else ExternalGUID = dr("ExternalGUID")
            If IsDBNull(dr("UserData")) Then UserData = "" Else UserData = dr("UserData")
            ' Lowercased so that "Add" and "add" select the same operation.
            If IsDBNull(dr("Operation")) Then Operation = "" Else Operation = LCase(dr("Operation"))
        Catch ex As Exception
            ' Nothing is reset here, so after a failure the object can hold this row's values up
            ' to the failing column and earlier values after it.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. BillPaymentCreditCard: " & gIDKEYUpdating, gMyName, False)
            NewError("BillPaymentCreditCard", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Returns "" when the record may be sent, else the failed rules run together with no separator.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        ' Every rule is tested, not just the first one that fails. A record with no payee, no
        ' credit card account and an empty list returns the three messages joined together, and
        ' the loop adds nothing because there is nothing to iterate.
        Try
            Dim ret As String = ""
            ' A reference passes when either its ListID or its FullName is set. APAccountRef is
            ' not required by this check.
            If PayeeEntityRef_ListID = "" And PayeeEntityRef_FullName = "" Then ret &= "To add a BillPaymentCreditCard, you need to enter a payee ListID or FullName."
            If CreditCardAccountRef_ListID = "" And CreditCardAccountRef_FullName = "" Then ret &= "To add a BillPaymentCreditCard, you need to enter a credit card account ListID or FullName."
            If appliedToTxnRetList.Count = 0 Then ret &= "To add a BillPaymentCreditCard, you need to apply it to at least one bill."
            ' Each applied transaction receives ret and runs its own checks. The value returned is
            ' whatever ret holds after the loop.
            For Each txn As AppliedToTxnRet In appliedToTxnRetList
                txn.CheckBeforeSend_AddRq(ret)
            Next
            Return ret
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. BillPaymentCreditCard: " & gIDKEYUpdating, gMyName, False)
            NewError("BillPaymentCreditCard", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            ' On an exception the message is returned in place of rule messages, so a caller that
            ' sends only on "" does not send this record as long as that message is not empty.
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Call CheckBeforeSend_AddRq first. Writes the add body into the shared gXmlBuilder in qbXML order
    ''' and returns "" on success or the exception text. Only fields that are set are written.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        ' Blocks are written in this order: PayeeEntityRef, APAccountRef, TxnDate,
        ' CreditCardAccountRef, RefNumber, Memo, ExchangeRate, ExternalGUID, then the applied
        ' transactions. gXmlBuilder is shared, so elements already written stay in it when a later
        ' step throws.
        Try
            With gXmlBuilder
                If PayeeEntityRef_ListID <> "" Or PayeeEntityRef_FullName <> "" Then
                    .OpenAggregateOnly("PayeeEntityRef")
                    If PayeeEntityRef_ListID <> "" Then .CreateElement("ListID", PayeeEntityRef_ListID)
                    If PayeeEntityRef_FullName <> "" Then .CreateElement("FullName", PayeeEntityRef_FullName)
                    .EndAggregate("PayeeEntityRef")
                End If
                If APAccountRef_ListID <> "" Or APAccountRef_FullName <> "" Then
                    .OpenAggregateOnly("APAccountRef")
                    If APAccountRef_ListID <> "" Then .CreateElement("ListID", APAccountRef_ListID)
                    If APAccountRef_FullName <> "" Then .CreateElement("FullName", APAccountRef_FullName)
                    .EndAggregate("APAccountRef")
                End If
                ' QBFormatDate is called twice, once to test the result and once to write it. When
                ' it returns "" for the stored text, TxnDate is left out rather than sent empty.
                If TxnDate <> "" Then If .QBFormatDate(TxnDate) <> "" Then .CreateElement("TxnDate", .QBFormatDate(TxnDate))
                If CreditCardAccountRef_ListID <> "" Or CreditCardAccountRef_FullName <> "" Then
                    .OpenAggregateOnly("CreditCardAccountRef")
                    If CreditCardAccountRef_ListID <> "" Then .CreateElement("ListID", CreditCardAccountRef_ListID)
                    If CreditCardAccountRef_FullName <> "" Then .CreateElement("FullName", CreditCardAccountRef_FullName)
                    .EndAggregate("CreditCardAccountRef")
                End If
                If RefNumber <> "" Then .CreateElement("RefNumber", RefNumber)
                If Memo <> "" Then .CreateElement("Memo", Memo)
                ' ExchangeRate is sent only when the company has multi-currency on.
                If Preferences.IsMultiCurrencyOn Then
                    ' Decimal.Parse reads ExchangeRate with the current culture's separators. Text
                    ' it cannot read throws, and the Catch returns the message.
                    If ExchangeRate <> "" Then .CreateElement("ExchangeRate", .QBFormatDecimal(Decimal.Parse(ExchangeRate)))
                End If
                If ExternalGUID <> "" Then .CreateElement("ExternalGUID", ExternalGUID)
                ' OrderBy is stable, so children are written by ascending SeqNum and ties keep
                ' their list order. SeqNum values 2, 0, 1 are written as 0, 1, 2. Each child
                ' writes into the same gXmlBuilder.
                For Each child As AppliedToTxnRet In appliedToTxnRetList.OrderBy(Function(l) l.SeqNum)
                    child.BuildXml_AddRq()
                Next
            End With
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_AddRq. BillPaymentCreditCard: " & gIDKEYUpdating, gMyName, False)
            NewError("BillPaymentCreditCard", "BuildXml_AddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

End Class
