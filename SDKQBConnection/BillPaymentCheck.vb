''' <summary>
''' One bill payment by check with the bills it pays. Every field is text and "" means not set, so
''' the builders leave empty fields out.
''' </summary>
Public Class BillPaymentCheck

    ''' <summary>
    ''' These are the bill lines this payment is applied to. An add needs at least one. Both
    ''' CheckBeforeSend methods pass each entry the running error text, and both builders write the
    ''' entries after the header fields, ordered by SeqNum.
    ''' </summary>
    Public appliedToTxnRetList As New List(Of AppliedToTxnRet)
    ''' <summary>
    ''' An update needs both TxnID and EditSequence to be non-empty, and BuildXml_ModRq writes them
    ''' first.
    ''' </summary>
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
    Public BankAccountRef_ListID As String = ""
    Public BankAccountRef_FullName As String = ""
    Public Amount As String = ""
    Public CurrencyRef_ListID As String = ""
    Public CurrencyRef_FullName As String = ""
    Public ExchangeRate As String = ""
    Public AmountInHomeCurrency As String = ""
    Public RefNumber As String = ""
    Public Memo As String = ""
    Public Address_Addr1 As String = ""
    Public Address_Addr2 As String = ""
    Public Address_Addr3 As String = ""
    Public Address_Addr4 As String = ""
    Public Address_Addr5 As String = ""
    Public Address_City As String = ""
    Public Address_State As String = ""
    Public Address_PostalCode As String = ""
    Public Address_Country As String = ""
    Public Address_Note As String = ""
    Public IsToBePrinted As String = ""
    Public ExternalGUID As String = ""
    Public UserData As String = ""
    Public Operation As String = ""

    ''' <summary>
    ''' Copies one row into the fields by column name. A DBNull becomes "" and any other value is
    ''' converted to String on assignment. appliedToTxnRetList is not touched. If a column is
    ''' missing or cannot be converted, the fields already assigned keep their new values and the
    ''' later ones keep their old values. The error is logged and recorded but not rethrown.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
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
            If IsDBNull(dr("BankAccountRef_ListID")) Then BankAccountRef_ListID = "" Else BankAccountRef_ListID = dr("BankAccountRef_ListID")
            If IsDBNull(dr("BankAccountRef_FullName")) Then BankAccountRef_FullName = "" Else BankAccountRef_FullName = dr("BankAccountRef_FullName")
            ' Amount is kept as text and parsed with Decimal.Parse only by BuildXml_ModRq, so a
            ' non-numeric value fails at build time rather than here.
            If IsDBNull(dr("Amount")) Then Amount = "" Else Amount = dr("Amount")
            If IsDBNull(dr("CurrencyRef_ListID")) Then CurrencyRef_ListID = "" Else CurrencyRef_ListID = dr("CurrencyRef_ListID")
            If IsDBNull(dr("CurrencyRef_FullName")) Then CurrencyRef_FullName = "" Else CurrencyRef_FullName = dr("CurrencyRef_FullName")
            If IsDBNull(dr("ExchangeRate")) Then ExchangeRate = "" Else ExchangeRate = dr("ExchangeRate")
            If IsDBNull(dr("AmountInHomeCurrency")) Then AmountInHomeCurrency = "" Else AmountInHomeCurrency = dr("AmountInHomeCurrency")
            If IsDBNull(dr("RefNumber")) Then RefNumber = "" Else RefNumber = dr("RefNumber")
            If IsDBNull(dr("Memo")) Then Memo = "" Else Memo = dr("Memo")
            If IsDBNull(dr("Address_Addr1")) Then Address_Addr1 = "" Else Address_Addr1 = dr("Address_Addr1")
            If IsDBNull(dr("Address_Addr2")) Then Address_Addr2 = "" Else Address_Addr2 = dr("Address_Addr2")
            If IsDBNull(dr("Address_Addr3")) Then Address_Addr3 = "" Else Address_Addr3 = dr("Address_Addr3")
            If IsDBNull(dr("Address_Addr4")) Then Address_Addr4 = "" Else Address_Addr4 = dr("Address_Addr4")
            If IsDBNull(dr("Address_Addr5")) Then Address_Addr5 = "" Else Address_Addr5 = dr("Address_Addr5")
            If IsDBNull(dr("Address_City")) Then Address_City = "" Else Address_City = dr("Address_City")
            If IsDBNull(dr("Address_State")) Then Address_State = "" Else Address_State = dr("Address_State")
            If IsDBNull(dr("Address_PostalCode")) Then Address_PostalCode = "" Else Address_PostalCode = dr("Address_PostalCode")
            If IsDBNull(dr("Address_Country")) Then Address_Country = "" Else Address_Country = dr("Address_Country")
            If IsDBNull(dr("Address_Note")) Then Address_Note = "" Else Address_Note = dr("Address_Note")
            If IsDBNull(dr("IsToBePrinted")) Then IsToBePrinted = "" Else IsToBePrinted = dr("IsToBePrinted")
            If IsDBNull(dr("ExternalGUID")) Then ExternalGUID = "" Else ExternalGUID = dr("ExternalGUID")
            If IsDBNull(dr("UserData")) Then UserData = "" Else UserData = dr("UserData")
            ' Lowercased so that "Add" and "add" select the same operation.
            If IsDBNull(dr("Operation")) Then Operation = "" Else Operation = LCase(dr("Operation"))
        Catch ex As Exception
            ' gIDKEYUpdating holds whatever key was last stored, so the log entry and NewError
            ' name the record that was being read.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. BillPaymentCheck: " & gIDKEYUpdating, gMyName, False)
            NewError("BillPaymentCheck", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Returns "" when the record may be sent, else the failed rules run together with no separator.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim ret As String = ""
            ' Every rule is tested, so several messages can come back at once. For example, with
            ' no payee and no bank account, the result is the payee message followed directly by
            ' the bank account message.
            If PayeeEntityRef_ListID = "" And PayeeEntityRef_FullName = "" Then ret &= "To add a BillPaymentCheck, you need to enter a payee ListID or FullName."
            If BankAccountRef_ListID = "" And BankAccountRef_FullName = "" Then ret &= "To add a BillPaymentCheck, you need to enter a bank account ListID or FullName."
            ' The count test runs before the loop because an empty list gives the loop nothing to
            ' check.
            If appliedToTxnRetList.Count = 0 Then ret &= "To add a BillPaymentCheck, you need to apply it to at least one bill."
            For Each txn As AppliedToTxnRet In appliedToTxnRetList
                txn.CheckBeforeSend_AddRq(ret)
            Next
            Return ret
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. BillPaymentCheck: " & gIDKEYUpdating, gMyName, False)
            NewError("BillPaymentCheck", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            ' The exception text is non-empty, so a caller that treats "" as valid will also treat
            ' a failed check as a failure.
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Only the key, the EditSequence and the applied entries are checked. Payee, bank account and
    ''' an empty applied list are not required for an update.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim ret As String = ""
            If TxnID = "" Then ret &= "To update a BillPaymentCheck record, you have to provide a valid TxnID."
            If EditSequence = "" Then ret &= "To update a BillPaymentCheck record, you have to provide a valid EditSequence."
            For Each txn As AppliedToTxnRet In appliedToTxnRetList
                txn.CheckBeforeSend_ModRq(ret)
            Next
            Return ret
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_ModRq. BillPaymentCheck: " & gIDKEYUpdating, gMyName, False)
            NewError("BillPaymentCheck", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Call CheckBeforeSend_AddRq first. Writes the add body into the shared gXmlBuilder in qbXML order
    ''' and returns "" on success or the exception text. Only fields that are set are written.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        ' Amount, the currency reference, the address fields and the times read from the row are
        ' never written by this builder.
        Try
            With gXmlBuilder
                ' The aggregate is opened only when at least one of the two references is set.
                ' ListID is written before FullName.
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
                ' QBFormatDate is called twice, and the element is written only when its result is
                ' non-empty, so a date it formats to "" is left out.
                If TxnDate <> "" Then If .QBFormatDate(TxnDate) <> "" Then .CreateElement("TxnDate", .QBFormatDate(TxnDate))
                If BankAccountRef_ListID <> "" Or BankAccountRef_FullName <> "" Then
                    .OpenAggregateOnly("BankAccountRef")
                    If BankAccountRef_ListID <> "" Then .CreateElement("ListID", BankAccountRef_ListID)
                    If BankAccountRef_FullName <> "" Then .CreateElement("FullName", BankAccountRef_FullName)
                    .EndAggregate("BankAccountRef")
                End If
                ' A check is either to be printed or has a check number, never both, so the number is
                ' sent unless the check is to be printed.
                If IsToBePrinted <> "" AndAlso CBool(IsToBePrinted) Then
                    .CreateElement("IsToBePrinted", .QBFormatBoolean(IsToBePrinted))
                ElseIf RefNumber <> "" Then
                    .CreateElement("RefNumber", RefNumber)
                ElseIf IsToBePrinted <> "" Then
                    .CreateElement("IsToBePrinted", .QBFormatBoolean(IsToBePrinted))
                End If
                If Memo <> "" Then .CreateElement("Memo", Memo)
                ' ExchangeRate is sent only when the company has multi-currency on.
                If Preferences.IsMultiCurrencyOn Then
                    ' Decimal.Parse throws on text that is not a number. Anything already written
                    ' to gXmlBuilder stays there when the Catch returns.
                    If ExchangeRate <> "" Then .CreateElement("ExchangeRate", .QBFormatDecimal(Decimal.Parse(ExchangeRate)))
                End If
                If ExternalGUID <> "" Then .CreateElement("ExternalGUID", ExternalGUID)
                ' OrderBy is stable, so entries with equal SeqNum keep their list order. The
                ' children's return values are not checked, so this method returns "" even if a
                ' child reports an error.
                For Each child As AppliedToTxnRet In appliedToTxnRetList.OrderBy(Function(l) l.SeqNum)
                    child.BuildXml_AddRq()
                Next
            End With
            Return ""
        Catch ex As Exception
            ' Reached when CBool, Decimal.Parse or a builder call throws. Elements written before
            ' the throw remain in gXmlBuilder.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_AddRq. BillPaymentCheck: " & gIDKEYUpdating, gMyName, False)
            NewError("BillPaymentCheck", "BuildXml_AddRq", ex.Message, gIDKEYUpdating)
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
                ' Both guards only skip empty values. It is CheckBeforeSend_ModRq that makes sure
                ' these two are present.
                If TxnID <> "" Then .CreateElement("TxnID", TxnID)
                If EditSequence <> "" Then .CreateElement("EditSequence", EditSequence)
                If TxnDate <> "" Then If .QBFormatDate(TxnDate) <> "" Then .CreateElement("TxnDate", .QBFormatDate(TxnDate))
                ' Payee and APAccount references are not written in an update, so changes to them
                ' in the fields are not sent.
                If BankAccountRef_ListID <> "" Or BankAccountRef_FullName <> "" Then
                    .OpenAggregateOnly("BankAccountRef")
                    If BankAccountRef_ListID <> "" Then .CreateElement("ListID", BankAccountRef_ListID)
                    If BankAccountRef_FullName <> "" Then .CreateElement("FullName", BankAccountRef_FullName)
                    .EndAggregate("BankAccountRef")
                End If
                ' Amount is written here but not in BuildXml_AddRq. QBFormatDecimal receives the
                ' parsed Decimal, so text such as "abc" throws before anything is written for this
                ' field.
                If Amount <> "" Then .CreateElement("Amount", .QBFormatDecimal(Decimal.Parse(Amount)))
                ' ExchangeRate is sent only when the company has multi-currency on.
                If Preferences.IsMultiCurrencyOn Then
                    If ExchangeRate <> "" Then .CreateElement("ExchangeRate", .QBFormatDecimal(Decimal.Parse(ExchangeRate)))
                End If
                ' A check is either to be printed or has a check number, never both, so the number is
                ' sent unless the check is to be printed.
                If IsToBePrinted <> "" AndAlso CBool(IsToBePrinted) Then
                    .CreateElement("IsToBePrinted", .QBFormatBoolean(IsToBePrinted))
                ElseIf RefNumber <> "" Then
                    .CreateElement("RefNumber", RefNumber)
                ElseIf IsToBePrinted <> "" Then
                    .CreateElement("IsToBePrinted", .QBFormatBoolean(IsToBePrinted))
                End If
                If Memo <> "" Then .CreateElement("Memo", Memo)
                ' The children write their update parts in ascending SeqNum after the header
                ' fields, and their return values are ignored as in the add builder.
                For Each child As AppliedToTxnRet In appliedToTxnRetList.OrderBy(Function(l) l.SeqNum)
                    child.BuildXml_ModRq()
                Next
            End With
            Return ""
        Catch ex As Exception
            ' The exception is logged against gIDKEYUpdating, which is the last key stored by
            ' SetDataFromDB, not necessarily this object's TxnID.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. BillPaymentCheck: " & gIDKEYUpdating, gMyName, False)
            NewError("BillPaymentCheck", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

End Class
