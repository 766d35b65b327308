''' <summary>
''' One item receipt with its expense, item and item group lines and linked transactions. Every
''' field is text and "" means not set, so the builders leave empty fields out.
''' </summary>
Public Class ItemReceipt

    ''' <summary>
    ''' Starts empty. BuildXml_AddRq writes one LinkToTxnID element per entry, using only the
    ''' entry's TxnID, in SeqNum order. BuildXml_ModRq writes none. The Access populate pass chooses
    ''' between re-inserting and delete-only by whether this list is empty.
    ''' </summary>
    Public linkedTxnList As New List(Of LinkedTxn)
    ''' <summary>
    ''' Both builders write expense lines before item lines. For CheckBeforeSend_AddRq, a non-empty
    ''' list here is enough on its own to meet the rule that a receipt carries at least one line.
    ''' </summary>
    Public expenseLineRetList As New List(Of ExpenseLineRet)
    Public itemLineRetList As New List(Of ItemLineRet)
    ''' <summary>
    ''' Neither check nor either builder in this class reads group lines, and they do not count
    ''' toward the at-least-one-line rule on add. The Access populate pass stores each group and
    ''' then the item lines nested in it.
    ''' </summary>
    Public itemGroupLineRetList As New List(Of ItemGroupLineRet)
    ''' <summary>
    ''' The record's key. CheckBeforeSend_ModRq rejects an empty value and BuildXml_ModRq writes it
    ''' first. The Access populate pass uses it for the existence lookup, for the update's WHERE
    ''' clause and as the key when child rows are deleted.
    ''' </summary>
    Public TxnID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    ''' <summary>
    ''' Required together with TxnID for a modify request, and written straight after it by
    ''' BuildXml_ModRq.
    ''' </summary>
    Public EditSequence As String = ""
    Public TxnNumber As String = ""
    Public VendorRef_ListID As String = ""
    Public VendorRef_FullName As String = ""
    Public APAccountRef_ListID As String = ""
    Public APAccountRef_FullName As String = ""
    Public TxnDate As String = ""
    ''' <summary>
    ''' Read from the row and stored by the Access populate pass, which parses it with the invariant
    ''' culture. Neither builder writes it.
    ''' </summary>
    Public TotalAmount As String = ""
    Public CurrencyRef_ListID As String = ""
    Public CurrencyRef_FullName As String = ""
    Public LiabilityAccountRef_ListID As String = ""
    Public LiabilityAccountRef_FullName As String = ""
    ''' <summary>
    ''' Parsed in two places with different cultures. The builders use Decimal.Parse, which follows
    ''' the current culture, and the Access populate pass uses the invariant culture. Text that
    ''' either parse rejects sends that method to its catch.
    ''' </summary>
    Public ExchangeRate As String = ""
    Public TotalAmountInHomeCurrency As String = ""
    Public RefNumber As String = ""
    Public Memo As String = ""
    ''' <summary>
    ''' Kept as text. The builders pass it through QBFormatBoolean, and the Access populate pass
    ''' converts it with Convert.ToBoolean.
    ''' </summary>
    Public IsTaxIncluded As String = ""
    Public SalesTaxCodeRef_ListID As String = ""
    Public SalesTaxCodeRef_FullName As String = ""
    Public ExternalGUID As String = ""
    Public CustomField1 As String = ""
    Public CustomField2 As String = ""
    Public CustomField3 As String = ""
    Public CustomField4 As String = ""
    Public CustomField5 As String = ""
    Public CustomField6 As String = ""
    Public CustomField7 As String = ""
    Public CustomField8 As String = ""
    Public CustomField9 As String = ""
    Public CustomField10 As String = ""
    Public CustomField11 As String = ""
    Public CustomField12 As String = ""
    Public CustomField13 As String = ""
    Public CustomField14 As String = ""
    Public CustomField15 As String = ""
    Public UserData As String = ""
    Public Operation As String = ""

    ''' <summary>
    ''' Fills every header field from one row. Because dr is typed Object, columns are read by name
    ''' through late binding. A DBNull becomes "", and any other value is turned into text by the
    ''' implicit conversion on assignment. A missing column or a failed conversion throws into the
    ''' catch, which leaves the fields read so far updated and the rest unchanged. Nothing is
    ''' rethrown, so the caller sees no failure. The line lists are not touched.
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
            ' Each reference is read into separate ListID and FullName fields. The builders later
            ' write whichever parts of the pair are non-empty.
            If IsDBNull(dr("VendorRef_ListID")) Then VendorRef_ListID = "" Else VendorRef_ListID = dr("VendorRef_ListID")
            If IsDBNull(dr("VendorRef_FullName")) Then VendorRef_FullName = "" Else VendorRef_FullName = dr("VendorRef_FullName")
            If IsDBNull(dr("APAccountRef_ListID")) Then APAccountRef_ListID = "" Else APAccountRef_ListID = dr("APAccountRef_ListID")
            If IsDBNull(dr("APAccountRef_FullName")) Then APAccountRef_FullName = "" Else APAccountRef_FullName = dr("APAccountRef_FullName")
            If IsDBNull(dr("TxnDate")) Then TxnDate = "" Else TxnDate = dr("TxnDate")
            If IsDBNull(dr("TotalAmount")) Then TotalAmount = "" Else TotalAmount = dr("TotalAmount")
            If IsDBNull(dr("CurrencyRef_ListID")) Then CurrencyRef_ListID = "" Else CurrencyRef_ListID = dr("CurrencyRef_ListID")
            If IsDBNull(dr("CurrencyRef_FullName")) Then CurrencyRef_FullName = "" Else CurrencyRef_FullName = dr("CurrencyRef_FullName")
            If IsDBNull(dr("LiabilityAccountRef_ListID")) Then LiabilityAccountRef_ListID = "" Else LiabilityAccountRef_ListID = dr("LiabilityAccountRef_ListID")
            If IsDBNull(dr("LiabilityAccountRef_FullName")) Then LiabilityAccountRef_FullName = "" Else LiabilityAccountRef_FullName = dr("LiabilityAccountRef_FullName")
            If IsDBNull(dr("ExchangeRate")) Then ExchangeRate = "" Else ExchangeRate = dr("ExchangeRate")
            If IsDBNull(dr("TotalAmountInHomeCurrency")) Then TotalAmountInHomeCurrency = "" Else TotalAmountInHomeCurrency = dr("TotalAmountInHomeCurrency")
            If IsDBNull(dr("RefNumber")) Then RefNumber = "" Else RefNumber = dr("RefNumber")
            If IsDBNull(dr("Memo")) Then Memo = "" Else Memo = dr("Memo")
            If IsDBNull(dr("IsTaxIncluded")) Then IsTaxIncluded = "" Else IsTaxIncluded = dr("IsTaxIncluded")
            If IsDBNull(dr("SalesTaxCodeRef_ListID")) Then SalesTaxCodeRef_ListID = "" Else SalesTaxCodeRef_ListID = dr("SalesTaxCodeRef_ListID")
            If IsDBNull(dr("SalesTaxCodeRef_FullName")) Then SalesTaxCodeRef_FullName = "" Else SalesTaxCodeRef_FullName = dr("SalesTaxCodeRef_FullName")
            If IsDBNull(dr("ExternalGUID")) Then ExternalGUID = "" Else ExternalGUID = dr("ExternalGUID")
            If IsDBNull(dr("CustomField1")) Then CustomField1 = "" Else CustomField1 = dr("CustomField1")
            If IsDBNull(dr("CustomField2")) Then CustomField2 = "" Else CustomField2 = dr("CustomField2")
            If IsDBNull(dr("CustomField3")) Then CustomField3 = "" Else CustomField3 = dr("CustomField3")
            If IsDBNull(dr("CustomField4")) Then CustomField4 = "" Else CustomField4 = dr("CustomField4")
            If IsDBNull(dr("CustomField5")) Then CustomField5 = "" Else CustomField5 = dr("CustomField5")
            If IsDBNull(dr("CustomField6")) Then CustomField6 = "" Else CustomField6 = dr("CustomField6")
            If IsDBNull(dr("CustomField7")) Then CustomField7 = "" Else CustomField7 = dr("CustomField7")
            If IsDBNull(dr("CustomField8")) Then CustomField8 = "" Else CustomField8 = dr("CustomField8")
            If IsDBNull(dr("CustomField9")) Then CustomField9 = "" Else CustomField9 = dr("CustomField9")
            If IsDBNull(dr("CustomField10")) Then CustomField10 = "" Else CustomField10 = dr("CustomField10")
            If IsDBNull(dr("CustomField11")) Then CustomField11 = "" Else CustomField11 = dr("CustomField11")
            If IsDBNull(dr("CustomField12")) Then CustomField12 = "" Else CustomField12 = dr("CustomField12")
            If IsDBNull(dr("CustomField13")) Then CustomField13 = "" Else CustomField13 = dr("CustomField13")
            If IsDBNull(dr("CustomField14")) Then CustomField14 = "" Else CustomField14 = dr("CustomField14")
            If IsDBNull(dr("CustomField15")) Then CustomField15 = "" Else CustomField15 = dr("CustomField15")
            If IsDBNull(dr("UserData")) Then UserData = "" Else UserData = dr("UserData")
            ' Lowercased so that "Add" and "add" select the same operation.
            If IsDBNull(dr("Operation")) Then Operation = "" Else Operation = LCase(dr("Operation"))
        Catch ex As Exception
            ' Both the log entry and the error record carry gIDKEYUpdating. It holds this TxnID if
            ' that column was read before the failure, and otherwise whatever value it last held.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. ItemReceipt: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemReceipt", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Returns "" when the record may be sent, else the failed rules run together with no separator.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim ret As String = ""
            ' Both rules are tested on every call and their messages are appended in turn.
            ' Example: no vendor reference and no lines gives the two messages joined with nothing
            ' between them. A vendor FullName with one expense line gives "".
            If VendorRef_ListID = "" And VendorRef_FullName = "" Then ret &= "To add an ItemReceipt, you need to enter a vendor ListID or FullName."
            ' And, not AndAlso, so both counts are read. Both lists are created with the object,
            ' so Count is available unless a list has been replaced with Nothing.
            If itemLineRetList.Count = 0 And expenseLineRetList.Count = 0 Then ret &= "To add an ItemReceipt, you need to add at least one ItemLine or ExpenseLine."
            Return ret
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. ItemReceipt: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemReceipt", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            ' The exception text is non-empty, so a caller testing for "" treats an unexpected
            ' failure the same way as a broken rule.
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Returns "" when a modify request may be sent, and otherwise the broken rules run together.
    ''' The header needs TxnID and EditSequence. Then ret is handed to each expense line's check and
    ''' after that to each item line's check, in list order rather than SeqNum order. Item group
    ''' lines are not checked here.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim ret As String = ""
            If TxnID = "" Then ret &= "To update an ItemReceipt record, you have to provide a valid TxnID."
            If EditSequence = "" Then ret &= "To update an ItemReceipt record, you have to provide a valid EditSequence."
            For Each line As ExpenseLineRet In expenseLineRetList
                line.CheckBeforeSend_ModRq(ret)
            Next
            For Each line As ItemLineRet In itemLineRetList
                line.CheckBeforeSend_ModRq(ret)
            Next
            Return ret
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_ModRq. ItemReceipt: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemReceipt", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Call CheckBeforeSend_AddRq first. Writes the add body into the shared gXmlBuilder in qbXML order
    ''' and returns "" on success or the exception text. Only fields that are set are written.
    ''' Expense lines come before item lines, each in SeqNum order.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            ' Appends to the shared gXmlBuilder without opening or closing any enclosing element,
            ' so the request wrapper is the caller's concern. The elements follow the fixed order
            ' below.
            With gXmlBuilder
                ' A reference aggregate is opened only when at least one of its parts is set, and
                ' then ListID comes before FullName. Example: with only VendorRef_FullName set,
                ' VendorRef contains just FullName.
                If VendorRef_ListID <> "" Or VendorRef_FullName <> "" Then
                    .OpenAggregateOnly("VendorRef")
                    If VendorRef_ListID <> "" Then .CreateElement("ListID", VendorRef_ListID)
                    If VendorRef_FullName <> "" Then .CreateElement("FullName", VendorRef_FullName)
                    .EndAggregate("VendorRef")
                End If
                If APAccountRef_ListID <> "" Or APAccountRef_FullName <> "" Then
                    .OpenAggregateOnly("APAccountRef")
                    If APAccountRef_ListID <> "" Then .CreateElement("ListID", APAccountRef_ListID)
                    If APAccountRef_FullName <> "" Then .CreateElement("FullName", APAccountRef_FullName)
                    .EndAggregate("APAccountRef")
                End If
                ' The date is dropped when QBFormatDate returns "", so text it cannot format is
                ' skipped rather than sent.
                If TxnDate <> "" Then If .QBFormatDate(TxnDate) <> "" Then .CreateElement("TxnDate", .QBFormatDate(TxnDate))
                If RefNumber <> "" Then .CreateElement("RefNumber", RefNumber)
                If Memo <> "" Then .CreateElement("Memo", Memo)
                If IsTaxIncluded <> "" Then .CreateElement("IsTaxIncluded", .QBFormatBoolean(IsTaxIncluded))
                If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesTaxCodeRef")
                    If SalesTaxCodeRef_ListID <> "" Then .CreateElement("ListID", SalesTaxCodeRef_ListID)
                    If SalesTaxCodeRef_FullName <> "" Then .CreateElement("FullName", SalesTaxCodeRef_FullName)
                    .EndAggregate("SalesTaxCodeRef")
                End If
                ' ExchangeRate is sent only when the company has multi-currency on.
                If Preferences.IsMultiCurrencyOn Then
                    ' Decimal.Parse throws on text it cannot read. The catch then returns the
                    ' message, and the elements already appended to gXmlBuilder stay there.
                    If ExchangeRate <> "" Then .CreateElement("ExchangeRate", .QBFormatDecimal(Decimal.Parse(ExchangeRate)))
                End If
                If ExternalGUID <> "" Then .CreateElement("ExternalGUID", ExternalGUID)
                ' Each linked transaction is a purchase order received in full.
                For Each lt As LinkedTxn In linkedTxnList.OrderBy(Function(l) l.SeqNum)
                    .CreateElement("LinkToTxnID", lt.TxnID)
                Next
                For Each child As ExpenseLineRet In expenseLineRetList.OrderBy(Function(l) l.SeqNum)
                    child.BuildXml_AddRq()
                Next
                For Each child As ItemLineRet In itemLineRetList.OrderBy(Function(l) l.SeqNum)
                    child.BuildXml_AddRq()
                Next
            End With
            ' An empty return means success, which matches the convention of the check methods.
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_AddRq. ItemReceipt: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemReceipt", "BuildXml_AddRq", ex.Message, gIDKEYUpdating)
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
                ' Guarded like every other field, so an empty TxnID just leaves the element out.
                ' CheckBeforeSend_ModRq is the method that rejects it.
                If TxnID <> "" Then .CreateElement("TxnID", TxnID)
                If EditSequence <> "" Then .CreateElement("EditSequence", EditSequence)
                If VendorRef_ListID <> "" Or VendorRef_FullName <> "" Then
                    .OpenAggregateOnly("VendorRef")
                    If VendorRef_ListID <> "" Then .CreateElement("ListID", VendorRef_ListID)
                    If VendorRef_FullName <> "" Then .CreateElement("FullName", VendorRef_FullName)
                    .EndAggregate("VendorRef")
                End If
                If APAccountRef_ListID <> "" Or APAccountRef_FullName <> "" Then
                    .OpenAggregateOnly("APAccountRef")
                    If APAccountRef_ListID <> "" Then .CreateElement("ListID", APAccountRef_ListID)
                    If APAccountRef_FullName <> "" Then .CreateElement("FullName", APAccountRef_FullName)
                    .EndAggregate("APAccountRef")
                End If
                If TxnDate <> "" Then If .QBFormatDate(TxnDate) <> "" Then .CreateElement("TxnDate", .QBFormatDate(TxnDate))
                If RefNumber <> "" Then .CreateElement("RefNumber", RefNumber)
                If Memo <> "" Then .CreateElement("Memo", Memo)
                If IsTaxIncluded <> "" Then .CreateElement("IsTaxIncluded", .QBFormatBoolean(IsTaxIncluded))
                If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesTaxCodeRef")
                    If SalesTaxCodeRef_ListID <> "" Then .CreateElement("ListID", SalesTaxCodeRef_ListID)
                    If SalesTaxCodeRef_FullName <> "" Then .CreateElement("FullName", SalesTaxCodeRef_FullName)
                    .EndAggregate("SalesTaxCodeRef")
                End If
                ' ExchangeRate is sent only when the company has multi-currency on.
                If Preferences.IsMultiCurrencyOn Then
                    If ExchangeRate <> "" Then .CreateElement("ExchangeRate", .QBFormatDecimal(Decimal.Parse(ExchangeRate)))
                End If
                ' Linked transactions are not written on modify. Only expense lines and then item
                ' lines follow the header, each sorted by SeqNum.
                For Each child As ExpenseLineRet In expenseLineRetList.OrderBy(Function(l) l.SeqNum)
                    child.BuildXml_ModRq()
                Next
                For Each child As ItemLineRet In itemLineRetList.OrderBy(Function(l) l.SeqNum)
                    child.BuildXml_ModRq()
                Next
            End With
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. ItemReceipt: " & gIDKEYUpdating, gMyName, False)
            NewError("ItemReceipt", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

End Class
