''' <summary>
''' One deposit with its lines and cash back. Every field is text and "" means not set, so the
''' builders leave empty fields out.
''' </summary>
Public Class Deposit

    ''' <summary>
    ''' Both builders write the lines last, after ExternalGUID in the add body, and both check
    ''' methods run each line's own check with the shared message string.
    ''' </summary>
    Public depositLineRetList As New List(Of DepositLineRet)
    ''' <summary>
    ''' Cash-back entries are written right after Memo and before CurrencyRef. Only
    ''' CheckBeforeSend_AddRq checks them; the modify check skips them.
    ''' </summary>
    Public cashBackInfoRetList As New List(Of CashBackInfoRet)
    ''' <summary>
    ''' TxnID is required and written first in the modify body. BuildXml_AddRq never writes it.
    ''' </summary>
    Public TxnID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    ''' <summary>
    ''' EditSequence goes with TxnID: the modify check needs both, and the modify body writes it
    ''' right after TxnID.
    ''' </summary>
    Public EditSequence As String = ""
    Public TxnNumber As String = ""
    Public TxnDate As String = ""
    Public DepositToAccountRef_ListID As String = ""
    Public DepositToAccountRef_FullName As String = ""
    Public Memo As String = ""
    Public DepositTotal As String = ""
    Public CurrencyRef_ListID As String = ""
    Public CurrencyRef_FullName As String = ""
    Public ExchangeRate As String = ""
    Public DepositTotalInHomeCurrency As String = ""
    Public ExternalGUID As String = ""
    Public UserData As String = ""
    Public Operation As String = ""

    ''' <summary>
    ''' dr is late-bound and indexed by column name, so a missing column throws and jumps to the
    ''' Catch. Fields read before that point hold the new row's values; fields after it keep
    ''' whatever they held before. Non-text column values are turned into text by the assignment.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            ' A DBNull key becomes "", so the record later fails CheckBeforeSend_ModRq with the
            ' TxnID message.
            If IsDBNull(dr("TxnID")) Then TxnID = "" Else TxnID = dr("TxnID")
            ' Set straight after the key so that a failure below is logged against this record.
            gIDKEYUpdating = TxnID
            If IsDBNull(dr("TimeCreated")) Then TimeCreated = "" Else TimeCreated = dr("TimeCreated")
            If IsDBNull(dr("TimeModified")) Then TimeModified = "" Else TimeModified = dr("TimeModified")
            If IsDBNull(dr("EditSequence")) Then EditSequence = "" Else EditSequence = dr("EditSequence")
            If IsDBNull(dr("TxnNumber")) Then TxnNumber = "" Else TxnNumber = dr("TxnNumber")
            If IsDBNull(dr("TxnDate")) Then TxnDate = "" Else TxnDate = dr("TxnDate")
            If IsDBNull(dr("DepositToAccountRef_ListID")) Then DepositToAccountRef_ListID = "" Else DepositToAccountRef_ListID = dr("DepositToAccountRef_ListID")
            If IsDBNull(dr("DepositToAccountRef_FullName")) Then DepositToAccountRef_FullName = "" Else DepositToAccountRef_FullName = dr("DepositToAccountRef_FullName")
            If IsDBNull(dr("Memo")) Then Memo = "" Else Memo = dr("Memo")
            If IsDBNull(dr("DepositTotal")) Then DepositTotal = "" Else DepositTotal = dr("DepositTotal")
            If IsDBNull(dr("CurrencyRef_ListID")) Then CurrencyRef_ListID = "" Else CurrencyRef_ListID = dr("CurrencyRef_ListID")
            If IsDBNull(dr("CurrencyRef_FullName")) Then CurrencyRef_FullName = "" Else CurrencyRef_FullName = dr("CurrencyRef_FullName")
            If IsDBNull(dr("ExchangeRate")) Then ExchangeRate = "" Else ExchangeRate = dr("ExchangeRate")
            If IsDBNull(dr("DepositTotalInHomeCurrency")) Then DepositTotalInHomeCurrency = "" Else DepositTotalInHomeCurrency = dr("DepositTotalInHomeCurrency")
            If IsDBNull(dr("ExternalGUID")) Then ExternalGUID = "" Else ExternalGUID = dr("ExternalGUID")
            If IsDBNull(dr("UserData")) Then UserData = "" Else UserData = dr("UserData")
            ' Lowercased so that "Add" and "add" select the same operation.
            If IsDBNull(dr("Operation")) Then Operation = "" Else Operation = LCase(dr("Operation"))
        Catch ex As Exception
            ' If reading TxnID itself throws, gIDKEYUpdating still holds the key of the record
            ' handled before, so the log names that record.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Deposit: " & gIDKEYUpdating, gMyName, False)
            NewError("Deposit", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Returns "" when the record may be sent, else the failed rules run together with no separator.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim ret As String = ""
            ' Either reference satisfies this rule. Messages are joined with no separator, so a
            ' record missing both the account and its lines returns the two sentences back to
            ' back.
            If DepositToAccountRef_ListID = "" And DepositToAccountRef_FullName = "" Then ret &= "To add a Deposit, you need to enter a deposit account ListID or FullName."
            If depositLineRetList.Count = 0 Then ret &= "To add a Deposit, you need to add at least one DepositLine."
            For Each line As DepositLineRet In depositLineRetList
                ' Each line and then each cash-back entry runs its own add check with ret, after
                ' the deposit-level rules.
                line.CheckBeforeSend_AddRq(ret)
            Next
            For Each cashBack As CashBackInfoRet In cashBackInfoRetList
                cashBack.CheckBeforeSend_AddRq(ret)
            Next
            Return ret
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. Deposit: " & gIDKEYUpdating, gMyName, False)
            NewError("Deposit", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            ' Returning the exception text makes the result non-empty, so a failed check reads the
            ' same as a failed rule.
            Return ex.Message
        End Try
    End Function

    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim ret As String = ""
            ' Both messages can appear together. Unlike the add check, there is no rule about the
            ' account or the line count, because a modify may change only some fields.
            If TxnID = "" Then ret &= "To update a Deposit record, you have to provide a valid TxnID."
            If EditSequence = "" Then ret &= "To update a Deposit record, you have to provide a valid EditSequence."
            For Each line As DepositLineRet In depositLineRetList
                line.CheckBeforeSend_ModRq(ret)
            Next
            Return ret
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_ModRq. Deposit: " & gIDKEYUpdating, gMyName, False)
            NewError("Deposit", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Call CheckBeforeSend_AddRq first. Writes the add body into the shared gXmlBuilder in qbXML order
    ''' and returns "" on success or the exception text. Only fields that are set are written.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            With gXmlBuilder
                ' QBFormatDate is called twice. If it gives "" for the stored text, TxnDate is
                ' left out without any error, and the request goes ahead without a date.
                If TxnDate <> "" Then If .QBFormatDate(TxnDate) <> "" Then .CreateElement("TxnDate", .QBFormatDate(TxnDate))
                ' The reference aggregate is opened only when at least one of its two parts is
                ' set, so an empty DepositToAccountRef element is never sent.
                If DepositToAccountRef_ListID <> "" Or DepositToAccountRef_FullName <> "" Then
                    .OpenAggregateOnly("DepositToAccountRef")
                    If DepositToAccountRef_ListID <> "" Then .CreateElement("ListID", DepositToAccountRef_ListID)
                    If DepositToAccountRef_FullName <> "" Then .CreateElement("FullName", DepositToAccountRef_FullName)
                    .EndAggregate("DepositToAccountRef")
                End If
                If Memo <> "" Then .CreateElement("Memo", Memo)
                For Each child As CashBackInfoRet In cashBackInfoRetList
                    child.BuildXml_AddRq()
                Next
                If CurrencyRef_ListID <> "" Or CurrencyRef_FullName <> "" Then
                    .OpenAggregateOnly("CurrencyRef")
                    If CurrencyRef_ListID <> "" Then .CreateElement("ListID", CurrencyRef_ListID)
                    If CurrencyRef_FullName <> "" Then .CreateElement("FullName", CurrencyRef_FullName)
                    .EndAggregate("CurrencyRef")
                End If
                ' ExchangeRate is sent only when the company has multi-currency on.
                If Preferences.IsMultiCurrencyOn Then
                    ' Decimal.Parse uses the current culture, so text such as "1,5" may read
                    ' differently across locales, and non-numeric text throws into the Catch.
                    ' Elements written before that point stay in gXmlBuilder.
                    If ExchangeRate <> "" Then .CreateElement("ExchangeRate", .QBFormatDecimal(Decimal.Parse(ExchangeRate)))
                End If
                If ExternalGUID <> "" Then .CreateElement("ExternalGUID", ExternalGUID)
                ' Lines come after ExternalGUID so that they close the add body, after every
                ' header field.
                For Each child As DepositLineRet In depositLineRetList
                    child.BuildXml_AddRq()
                Next
            End With
            ' "" tells the caller the body was written. The request aggregate around it is opened
            ' and closed outside this method.
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_AddRq. Deposit: " & gIDKEYUpdating, gMyName, False)
            NewError("Deposit", "BuildXml_AddRq", ex.Message, gIDKEYUpdating)
            ' The returned message is the exception text, not a rule message. gXmlBuilder keeps
            ' whatever was written before the failure.
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Call CheckBeforeSend_ModRq first. The key and EditSequence come first; an empty field leaves
    ''' that part of the stored record unchanged. Returns "" on success or the exception text.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        Try
            With gXmlBuilder
                ' This guard only matters when CheckBeforeSend_ModRq was skipped; an empty TxnID
                ' then leaves the key out of the request.
                If TxnID <> "" Then .CreateElement("TxnID", TxnID)
                If EditSequence <> "" Then .CreateElement("EditSequence", EditSequence)
                ' An unformattable date is dropped just as in the add body, so the stored date
                ' stays unchanged.
                If TxnDate <> "" Then If .QBFormatDate(TxnDate) <> "" Then .CreateElement("TxnDate", .QBFormatDate(TxnDate))
                If DepositToAccountRef_ListID <> "" Or DepositToAccountRef_FullName <> "" Then
                    .OpenAggregateOnly("DepositToAccountRef")
                    If DepositToAccountRef_ListID <> "" Then .CreateElement("ListID", DepositToAccountRef_ListID)
                    If DepositToAccountRef_FullName <> "" Then .CreateElement("FullName", DepositToAccountRef_FullName)
                    .EndAggregate("DepositToAccountRef")
                End If
                If Memo <> "" Then .CreateElement("Memo", Memo)
                ' Cash-back entries are built with their own modify method even though the modify
                ' check never checks them.
                For Each child As CashBackInfoRet In cashBackInfoRetList
                    child.BuildXml_ModRq()
                Next
                If CurrencyRef_ListID <> "" Or CurrencyRef_FullName <> "" Then
                    .OpenAggregateOnly("CurrencyRef")
                    If CurrencyRef_ListID <> "" Then .CreateElement("ListID", CurrencyRef_ListID)
                    If CurrencyRef_FullName <> "" Then .CreateElement("FullName", CurrencyRef_FullName)
                    .EndAggregate("CurrencyRef")
                End If
                ' ExchangeRate is sent only when the company has multi-currency on.
                If Preferences.IsMultiCurrencyOn Then
                    ' The same culture-dependent parse applies here as in the add body, so a bad
                    ' rate aborts the rest of the modify body.
                    If ExchangeRate <> "" Then .CreateElement("ExchangeRate", .QBFormatDecimal(Decimal.Parse(ExchangeRate)))
                End If
                ' The modify body has no ExternalGUID, so lines follow the exchange rate directly.
                For Each child As DepositLineRet In depositLineRetList
                    child.BuildXml_ModRq()
                Next
            End With
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. Deposit: " & gIDKEYUpdating, gMyName, False)
            NewError("Deposit", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            ' A failure leaves a partly written modify body in gXmlBuilder; only the returned text
            ' tells the caller it failed.
            Return ex.Message
        End Try
    End Function

End Class
