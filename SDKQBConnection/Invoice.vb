''' <summary>
''' One invoice: header fields as Strings ("" means not set), its lines, line groups and linked
''' transactions.
''' </summary>
Public Class Invoice

    ''' <summary>
    ''' Each entry's TxnID becomes one LinkToTxnID element, and only in the add request:
    ''' BuildXml_ModRq never reads this list. An entry whose TxnID is "" is skipped rather than
    ''' written as an empty element. When gSortRecordsBySeqNum is set, the add builder replaces this
    ''' field with a new sorted list. Any reference to the old list taken before the build then
    ''' stops seeing changes made through the field.
    ''' </summary>
    Public linkedTxnList As New List(Of LinkedTxn)
    ''' <summary>
    ''' Each entry writes its own XML through its BuildXml_AddRq or BuildXml_ModRq, into the same
    ''' gXmlBuilder and after all header fields. This list and invoiceLineGroupRetList together
    ''' decide whether an add passes CheckBeforeSend_AddRq. If both are empty, the add is refused.
    ''' Like the other lists, the add builder may replace this field with a sorted copy.
    ''' </summary>
    Public invoiceLineRetList As New List(Of InvoiceLineRet)
    ''' <summary>
    ''' Groups are written only after every entry of invoiceLineRetList. In the request, all plain
    ''' lines therefore come before all groups, whatever order they were put into the two lists.
    ''' </summary>
    Public invoiceLineGroupRetList As New List(Of InvoiceLineGroupRet)
    ''' <summary>
    ''' The transaction key. SetDataFromDB copies it into gIDKEYUpdating, so later log entries and
    ''' NewError calls for this record carry it. BuildXml_ModRq writes it as the first element, and
    ''' CheckBeforeSend_ModRq refuses an update without it. The add builder never sends it.
    ''' </summary>
    Public TxnID As String = ""
    ''' <summary>
    ''' TimeCreated and TimeModified are filled from the row, but neither builder in this class
    ''' writes them.
    ''' </summary>
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    ''' <summary>
    ''' Sent right after TxnID in the modify request, and CheckBeforeSend_ModRq rejects an empty
    ''' value. Like every field here, it is passed through as the string read from the row, with no
    ''' check of its form.
    ''' </summary>
    Public EditSequence As String = ""
    ''' <summary>
    ''' TxnNumber is kept as read from the row; neither builder sends it.
    ''' </summary>
    Public TxnNumber As String = ""
    ''' <summary>
    ''' A reference pair. The builders open CustomerRef when either half is non-empty and write only
    ''' the halves that are set. For example, ListID "" with FullName "Walk-in" gives a CustomerRef
    ''' holding one FullName child. For an add, at least one half must be set, or
    ''' CheckBeforeSend_AddRq returns its customer message.
    ''' </summary>
    Public CustomerRef_ListID As String = ""
    Public CustomerRef_FullName As String = ""
    ''' <summary>
    ''' ClassRef, ARAccountRef, TemplateRef, TermsRef, SalesRepRef, ShipMethodRef, ItemSalesTaxRef
    ''' and CustomerMsgRef follow the same pair rule as CustomerRef. Their element names match the
    ''' field prefix.
    ''' </summary>
    Public ClassRef_ListID As String = ""
    Public ClassRef_FullName As String = ""
    Public ARAccountRef_ListID As String = ""
    Public ARAccountRef_FullName As String = ""
    Public TemplateRef_ListID As String = ""
    Public TemplateRef_FullName As String = ""
    ''' <summary>
    ''' Sent only when gXmlBuilder.QBFormatDate turns it into a non-empty string. A value that
    ''' formats to "" is left out without any error, so a bad date silently drops the element
    ''' instead of failing the request. DueDate and ShipDate follow the same rule.
    ''' </summary>
    Public TxnDate As String = ""
    Public RefNumber As String = ""
    ''' <summary>
    ''' The ten BillAddress fields make up one BillAddress aggregate, opened when any one of them is
    ''' non-empty. For example, with only BillAddress_City set, the aggregate holds a single City
    ''' child. The ShipAddress fields below work the same way.
    ''' </summary>
    Public BillAddress_Addr1 As String = ""
    Public BillAddress_Addr2 As String = ""
    Public BillAddress_Addr3 As String = ""
    Public BillAddress_Addr4 As String = ""
    Public BillAddress_Addr5 As String = ""
    Public BillAddress_City As String = ""
    Public BillAddress_State As String = ""
    Public BillAddress_PostalCode As String = ""
    Public BillAddress_Country As String = ""
    Public BillAddress_Note As String = ""
    Public ShipAddress_Addr1 As String = ""
    Public ShipAddress_Addr2 As String = ""
    Public ShipAddress_Addr3 As String = ""
    Public ShipAddress_Addr4 As String = ""
    Public ShipAddress_Addr5 As String = ""
    Public ShipAddress_City As String = ""
    Public ShipAddress_State As String = ""
    Public ShipAddress_PostalCode As String = ""
    Public ShipAddress_Country As String = ""
    Public ShipAddress_Note As String = ""
    ''' <summary>
    ''' IsPending, IsToBePrinted, IsToBeEmailed and IsTaxIncluded are not written as stored. Each is
    ''' passed through gXmlBuilder.QBFormatBoolean first, and "" leaves the element out.
    ''' </summary>
    Public IsPending As String = ""
    ''' <summary>
    ''' IsFinanceCharge is read from the row but written by neither builder.
    ''' </summary>
    Public IsFinanceCharge As String = ""
    Public PONumber As String = ""
    Public TermsRef_ListID As String = ""
    Public TermsRef_FullName As String = ""
    Public DueDate As String = ""
    Public SalesRepRef_ListID As String = ""
    Public SalesRepRef_FullName As String = ""
    Public FOB As String = ""
    Public ShipDate As String = ""
    Public ShipMethodRef_ListID As String = ""
    Public ShipMethodRef_FullName As String = ""
    ''' <summary>
    ''' Of the fields from Subtotal through BalRemainingInHomeCurrency, the builders write only
    ''' ItemSalesTaxRef and ExchangeRate. The totals, balances, percentage and CurrencyRef are only
    ''' kept as read.
    ''' </summary>
    Public Subtotal As String = ""
    Public ItemSalesTaxRef_ListID As String = ""
    Public ItemSalesTaxRef_FullName As String = ""
    Public SalesTaxPercentage As String = ""
    Public SalesTaxTotal As String = ""
    Public AppliedAmount As String = ""
    Public BalanceRemaining As String = ""
    Public CurrencyRef_ListID As String = ""
    Public CurrencyRef_FullName As String = ""
    ''' <summary>
    ''' Written only when Preferences.IsMultiCurrencyOn. Decimal.Parse then reads it with the
    ''' current culture, so "1.25" becomes 1.25 where "." is the decimal separator. A non-numeric
    ''' value throws, and the builder's Catch turns that into its return message.
    ''' </summary>
    Public ExchangeRate As String = ""
    Public BalRemainingInHomeCurrency As String = ""
    Public Memo As String = ""
    ''' <summary>
    ''' IsPaid, SuggestedDiscountAmount and SuggestedDiscountDate are filled from the row but sent
    ''' by neither builder.
    ''' </summary>
    Public IsPaid As String = ""
    Public CustomerMsgRef_ListID As String = ""
    Public CustomerMsgRef_FullName As String = ""
    Public IsToBePrinted As String = ""
    Public IsToBeEmailed As String = ""
    Public IsTaxIncluded As String = ""
    Public CustSalesTaxCodeRef_ListID As String = ""
    Public CustSalesTaxCodeRef_FullName As String = ""
    Public SuggestedDiscountAmount As String = ""
    Public SuggestedDiscountDate As String = ""
    Public Other As String = ""
    ''' <summary>
    ''' Written in the add request only; BuildXml_ModRq leaves it out even when it is set.
    ''' </summary>
    Public ExternalGUID As String = ""
    ''' <summary>
    ''' The fifteen CustomField values and UserData are filled from the row, but neither builder in
    ''' this class writes any of them.
    ''' </summary>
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
    ''' <summary>
    ''' Holds the row's Operation column; this class only stores it and never reads it.
    ''' </summary>
    Public Operation As String = ""

    ''' <summary>
    ''' Copies one row of the table. DBNull becomes "", which the XML builders treat as not set. A
    ''' missing column throws: the error is logged and the fields after it keep their earlier values.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        ' A single Try covers the whole copy, and nothing is returned. A caller therefore cannot
        ' tell from the call itself that the copy stopped partway. This method never touches the
        ' three lists.
        Try
            ' dr is late bound, so dr("TxnID") works on any object whose default member takes a
            ' column name. Assigning the result to a String field applies Visual Basic's string
            ' conversion, so a Boolean True is stored as "True".
            If IsDBNull(dr("TxnID")) Then TxnID = "" Else TxnID = dr("TxnID")
            ' Set right after the key, so an error on a later column is logged against this
            ' record.
            gIDKEYUpdating = TxnID
            ' Each column is read twice, once for the DBNull test and once for the value. Both
            ' reads hit the same row, so the pair stays consistent.
            If IsDBNull(dr("TimeCreated")) Then TimeCreated = "" Else TimeCreated = dr("TimeCreated")
            If IsDBNull(dr("TimeModified")) Then TimeModified = "" Else TimeModified = dr("TimeModified")
            If IsDBNull(dr("EditSequence")) Then EditSequence = "" Else EditSequence = dr("EditSequence")
            If IsDBNull(dr("TxnNumber")) Then TxnNumber = "" Else TxnNumber = dr("TxnNumber")
            If IsDBNull(dr("CustomerRef_ListID")) Then CustomerRef_ListID = "" Else CustomerRef_ListID = dr("CustomerRef_ListID")
            If IsDBNull(dr("CustomerRef_FullName")) Then CustomerRef_FullName = "" Else CustomerRef_FullName = dr("CustomerRef_FullName")
            If IsDBNull(dr("ClassRef_ListID")) Then ClassRef_ListID = "" Else ClassRef_ListID = dr("ClassRef_ListID")
            If IsDBNull(dr("ClassRef_FullName")) Then ClassRef_FullName = "" Else ClassRef_FullName = dr("ClassRef_FullName")
            If IsDBNull(dr("ARAccountRef_ListID")) Then ARAccountRef_ListID = "" Else ARAccountRef_ListID = dr("ARAccountRef_ListID")
            If IsDBNull(dr("ARAccountRef_FullName")) Then ARAccountRef_FullName = "" Else ARAccountRef_FullName = dr("ARAccountRef_FullName")
            If IsDBNull(dr("TemplateRef_ListID")) Then TemplateRef_ListID = "" Else TemplateRef_ListID = dr("TemplateRef_ListID")
            If IsDBNull(dr("TemplateRef_FullName")) Then TemplateRef_FullName = "" Else TemplateRef_FullName = dr("TemplateRef_FullName")
            If IsDBNull(dr("TxnDate")) Then TxnDate = "" Else TxnDate = dr("TxnDate")
            If IsDBNull(dr("RefNumber")) Then RefNumber = "" Else RefNumber = dr("RefNumber")
            If IsDBNull(dr("BillAddress_Addr1")) Then BillAddress_Addr1 = "" Else BillAddress_Addr1 = dr("BillAddress_Addr1")
            If IsDBNull(dr("BillAddress_Addr2")) Then BillAddress_Addr2 = "" Else BillAddress_Addr2 = dr("BillAddress_Addr2")
            If IsDBNull(dr("BillAddress_Addr3")) Then BillAddress_Addr3 = "" Else BillAddress_Addr3 = dr("BillAddress_Addr3")
            If IsDBNull(dr("BillAddress_Addr4")) Then BillAddress_Addr4 = "" Else BillAddress_Addr4 = dr("BillAddress_Addr4")
            If IsDBNull(dr("BillAddress_Addr5")) Then BillAddress_Addr5 = "" Else BillAddress_Addr5 = dr("BillAddress_Addr5")
            If IsDBNull(dr("BillAddress_City")) Then BillAddress_City = "" Else BillAddress_City = dr("BillAddress_City")
            If IsDBNull(dr("BillAddress_State")) Then BillAddress_State = "" Else BillAddress_State = dr("BillAddress_State")
            If IsDBNull(dr("BillAddress_PostalCode")) Then BillAddress_PostalCode = "" Else BillAddress_PostalCode = dr("BillAddress_PostalCode")
            If IsDBNull(dr("BillAddress_Country")) Then BillAddress_Country = "" Else BillAddress_Country = dr("BillAddress_Country")
            If IsDBNull(dr("BillAddress_Note")) Then BillAddress_Note = "" Else BillAddress_Note = dr("BillAddress_Note")
            If IsDBNull(dr("ShipAddress_Addr1")) Then ShipAddress_Addr1 = "" Else ShipAddress_Addr1 = dr("ShipAddress_Addr1")
            If IsDBNull(dr("ShipAddress_Addr2")) Then ShipAddress_Addr2 = "" Else ShipAddress_Addr2 = dr("ShipAddress_Addr2")
            If IsDBNull(dr("ShipAddress_Addr3")) Then ShipAddress_Addr3 = "" Else ShipAddress_Addr3 = dr("ShipAddress_Addr3")
            If IsDBNull(dr("ShipAddress_Addr4")) Then ShipAddress_Addr4 = "" Else ShipAddress_Addr4 = dr("ShipAddress_Addr4")
            If IsDBNull(dr("ShipAddress_Addr5")) Then ShipAddress_Addr5 = "" Else ShipAddress_Addr5 = dr("ShipAddress_Addr5")
            If IsDBNull(dr("ShipAddress_City")) Then ShipAddress_City = "" Else ShipAddress_City = dr("ShipAddress_City")
            If IsDBNull(dr("ShipAddress_State")) Then ShipAddress_State = "" Else ShipAddress_State = dr("ShipAddress_State")
            If IsDBNull(dr("ShipAddress_PostalCode")) Then ShipAddress_PostalCode = "" Else ShipAddress_PostalCode = dr("ShipAddress_PostalCode")
            If IsDBNull(dr("ShipAddress_Country")) Then ShipAddress_Country = "" Else ShipAddress_Country = dr("ShipAddress_Country")
            If IsDBNull(dr("ShipAddress_Note")) Then ShipAddress_Note = "" Else ShipAddress_Note = dr("ShipAddress_Note")
            If IsDBNull(dr("IsPending")) Then IsPending = "" Else IsPending = dr("IsPending")
            If IsDBNull(dr("IsFinanceCharge")) Then IsFinanceCharge = "" Else IsFinanceCharge = dr("IsFinanceCharge")
            If IsDBNull(dr("PONumber")) Then PONumber = "" Else PONumber = dr("PONumber")
            If IsDBNull(dr("TermsRef_ListID")) Then TermsRef_ListID = "" Else TermsRef_ListID = dr("TermsRef_ListID")
            If IsDBNull(dr("TermsRef_FullName")) Then TermsRef_FullName = "" Else TermsRef_FullName = dr("TermsRef_FullName")
            If IsDBNull(dr("DueDate")) Then DueDate = "" Else DueDate = dr("DueDate")
            If IsDBNull(dr("SalesRepRef_ListID")) Then SalesRepRef_ListID = "" Else SalesRepRef_ListID = dr("SalesRepRef_ListID")
            If IsDBNull(dr("SalesRepRef_FullName")) Then SalesRepRef_FullName = "" Else SalesRepRef_FullName = dr("SalesRepRef_FullName")
            If IsDBNull(dr("FOB")) Then FOB = "" Else FOB = dr("FOB")
            If IsDBNull(dr("ShipDate")) Then ShipDate = "" Else ShipDate = dr("ShipDate")
            If IsDBNull(dr("ShipMethodRef_ListID")) Then ShipMethodRef_ListID = "" Else ShipMethodRef_ListID = dr("ShipMethodRef_ListID")
            If IsDBNull(dr("ShipMethodRef_FullName")) Then ShipMethodRef_FullName = "" Else ShipMethodRef_FullName = dr("ShipMethodRef_FullName")
            If IsDBNull(dr("Subtotal")) Then Subtotal = "" Else Subtotal = dr("Subtotal")
            If IsDBNull(dr("ItemSalesTaxRef_ListID")) Then ItemSalesTaxRef_ListID = "" Else ItemSalesTaxRef_ListID = dr("ItemSalesTaxRef_ListID")
            If IsDBNull(dr("ItemSalesTaxRef_FullName")) Then ItemSalesTaxRef_FullName = "" Else ItemSalesTaxRef_FullName = dr("ItemSalesTaxRef_FullName")
            If IsDBNull(dr("SalesTaxPercentage")) Then SalesTaxPercentage = "" Else SalesTaxPercentage = dr("SalesTaxPercentage")
            If IsDBNull(dr("SalesTaxTotal")) Then SalesTaxTotal = "" Else SalesTaxTotal = dr("SalesTaxTotal")
            If IsDBNull(dr("AppliedAmount")) Then AppliedAmount = "" Else AppliedAmount = dr("AppliedAmount")
            If IsDBNull(dr("BalanceRemaining")) Then BalanceRemaining = "" Else BalanceRemaining = dr("BalanceRemaining")
            If IsDBNull(dr("CurrencyRef_ListID")) Then CurrencyRef_ListID = "" Else CurrencyRef_ListID = dr("CurrencyRef_ListID")
            If IsDBNull(dr("CurrencyRef_FullName")) Then CurrencyRef_FullName = "" Else CurrencyRef_FullName = dr("CurrencyRef_FullName")
            If IsDBNull(dr("ExchangeRate")) Then ExchangeRate = "" Else ExchangeRate = dr("ExchangeRate")
            If IsDBNull(dr("BalRemainingInHomeCurrency")) Then BalRemainingInHomeCurrency = "" Else BalRemainingInHomeCurrency = dr("BalRemainingInHomeCurrency")
            If IsDBNull(dr("Memo")) Then Memo = "" Else Memo = dr("Memo")
            If IsDBNull(dr("IsPaid")) Then IsPaid = "" Else IsPaid = dr("IsPaid")
            If IsDBNull(dr("CustomerMsgRef_ListID")) Then CustomerMsgRef_ListID = "" Else CustomerMsgRef_ListID = dr("CustomerMsgRef_ListID")
            If IsDBNull(dr("CustomerMsgRef_FullName")) Then CustomerMsgRef_FullName = "" Else CustomerMsgRef_FullName = dr("CustomerMsgRef_FullName")
            If IsDBNull(dr("IsToBePrinted")) Then IsToBePrinted = "" Else IsToBePrinted = dr("IsToBePrinted")
            If IsDBNull(dr("IsToBeEmailed")) Then IsToBeEmailed = "" Else IsToBeEmailed = dr("IsToBeEmailed")
            If IsDBNull(dr("IsTaxIncluded")) Then IsTaxIncluded = "" Else IsTaxIncluded = dr("IsTaxIncluded")
            If IsDBNull(dr("CustSalesTaxCodeRef_ListID")) Then CustSalesTaxCodeRef_ListID = "" Else CustSalesTaxCodeRef_ListID = dr("CustSalesTaxCodeRef_ListID")
            If IsDBNull(dr("CustSalesTaxCodeRef_FullName")) Then CustSalesTaxCodeRef_FullName = "" Else CustSalesTaxCodeRef_FullName = dr("CustSalesTaxCodeRef_FullName")
            If IsDBNull(dr("SuggestedDiscountAmount")) Then SuggestedDiscountAmount = "" Else SuggestedDiscountAmount = dr("SuggestedDiscountAmount")
            If IsDBNull(dr("SuggestedDiscountDate")) Then SuggestedDiscountDate = "" Else SuggestedDiscountDate = dr("SuggestedDiscountDate")
            If IsDBNull(dr("Other")) Then Other = "" Else Other = dr("Other")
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
            ' Stored in lowercase, so "Add" becomes "add" for the Operation checks.
            If IsDBNull(dr("Operation")) Then Operation = "" Else Operation = LCase(dr("Operation"))
        Catch ex As Exception
            ' If reading TxnID itself throws, gIDKEYUpdating has not been set yet. It then still
            ' holds the key of whatever record set it last, and that key is what the log entry and
            ' NewError name.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Invoice: " & gIDKEYUpdating, gMyName, False)
            ' Every Catch in this class records the failure twice, in glog and through NewError,
            ' tagged with the class name and method name.
            NewError("Invoice", "SetDataFromDB", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Returns "" when the invoice can be added: it needs a customer and at least one line.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        Try
            Dim msg As String = ""
            ' And evaluates both sides here, which is harmless because both are plain string
            ' compares. The messages are appended without a separator, so when both checks fail
            ' the caller gets two sentences run together.
            If CustomerRef_ListID = "" And CustomerRef_FullName = "" Then msg &= "To add an Invoice, you need to enter a customer ListID or FullName."
            ' Only the list counts are checked here. The contents of each line or group are not
            ' examined, and a line can still fail later in BuildXml_AddRq.
            If invoiceLineRetList.Count = 0 And invoiceLineGroupRetList.Count = 0 Then msg &= "To add an Invoice, you need to add at least one InvoiceLine or InvoiceLineGroup."
            ' "" means the invoice may be added; any other text is the reason it may not.
            Return msg
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. Invoice: " & gIDKEYUpdating, gMyName, False)
            NewError("Invoice", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating, Nothing)
            ' Returning the exception text keeps the result non-empty, so a caller that tests for
            ' "" treats a failed check as a refusal.
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' An update needs the TxnID and the current EditSequence; both messages can be returned together.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim msg As String = ""
            ' Unlike the add check, an update needs no lines; an invoice with empty lists passes
            ' if both keys are set.
            If TxnID = "" Then msg &= "To update an Invoice record, you have to provide a valid TxnID."
            If EditSequence = "" Then msg &= "To update an Invoice record, you have to provide a valid EditSequence."
            Return msg
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_ModRq. Invoice: " & gIDKEYUpdating, gMyName, False)
            NewError("Invoice", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating, Nothing)
            ' As in the add check, the exception text is returned so the result is never "" after
            ' a failure.
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Call CheckBeforeSend_AddRq first. Writes the body of the add request into the shared gXmlBuilder,
    ''' inside the aggregate BuildXmlTableHeaderAddRq opened, in qbXML schema order; empty fields are left
    ''' out. Returns "" on success, else the exception message (the request is then not sent).
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        Try
            ' All output goes into the shared gXmlBuilder. If two invoices were built interleaved,
            ' their elements would end up mixed in one stream.
            With gXmlBuilder
                ' Every reference aggregate follows the same pattern. It opens only when one half
                ' is set and is closed by name right after its children, so the request never
                ' holds an empty reference.
                If CustomerRef_ListID <> "" Or CustomerRef_FullName <> "" Then
                    .OpenAggregateOnly("CustomerRef", "", "", "")
                    If CustomerRef_ListID <> "" Then .CreateElement("ListID", CustomerRef_ListID)
                    If CustomerRef_FullName <> "" Then .CreateElement("FullName", CustomerRef_FullName)
                    .EndAggregate("CustomerRef")
                End If
                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    .OpenAggregateOnly("ClassRef", "", "", "")
                    If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                    If ClassRef_FullName <> "" Then .CreateElement("FullName", ClassRef_FullName)
                    .EndAggregate("ClassRef")
                End If
                If ARAccountRef_ListID <> "" Or ARAccountRef_FullName <> "" Then
                    .OpenAggregateOnly("ARAccountRef", "", "", "")
                    If ARAccountRef_ListID <> "" Then .CreateElement("ListID", ARAccountRef_ListID)
                    If ARAccountRef_FullName <> "" Then .CreateElement("FullName", ARAccountRef_FullName)
                    .EndAggregate("ARAccountRef")
                End If
                If TemplateRef_ListID <> "" Or TemplateRef_FullName <> "" Then
                    .OpenAggregateOnly("TemplateRef", "", "", "")
                    If TemplateRef_ListID <> "" Then .CreateElement("ListID", TemplateRef_ListID)
                    If TemplateRef_FullName <> "" Then .CreateElement("FullName", TemplateRef_FullName)
                    .EndAggregate("TemplateRef")
                End If
                ' QBFormatDate is called twice, once to test the result and once to write it.
                If TxnDate <> "" AndAlso .QBFormatDate(TxnDate) <> "" Then .CreateElement("TxnDate", .QBFormatDate(TxnDate))
                If RefNumber <> "" Then .CreateElement("RefNumber", RefNumber)
                ' The Or chain tests all ten address fields. Any non-empty one opens BillAddress,
                ' and each empty field inside the aggregate is then skipped on its own.
                If BillAddress_Addr1 <> "" Or BillAddress_Addr2 <> "" Or BillAddress_Addr3 <> "" _
                        Or BillAddress_Addr4 <> "" Or BillAddress_Addr5 <> "" Or BillAddress_City <> "" _
                        Or BillAddress_State <> "" Or BillAddress_PostalCode <> "" _
                        Or BillAddress_Country <> "" Or BillAddress_Note <> "" Then
                    .OpenAggregateOnly("BillAddress", "", "", "")
                    If BillAddress_Addr1 <> "" Then .CreateElement("Addr1", BillAddress_Addr1)
                    If BillAddress_Addr2 <> "" Then .CreateElement("Addr2", BillAddress_Addr2)
                    If BillAddress_Addr3 <> "" Then .CreateElement("Addr3", BillAddress_Addr3)
                    If BillAddress_Addr4 <> "" Then .CreateElement("Addr4", BillAddress_Addr4)
                    If BillAddress_Addr5 <> "" Then .CreateElement("Addr5", BillAddress_Addr5)
                    If BillAddress_City <> "" Then .CreateElement("City", BillAddress_City)
                    If BillAddress_State <> "" Then .CreateElement("State", BillAddress_State)
                    If BillAddress_PostalCode <> "" Then .CreateElement("PostalCode", BillAddress_PostalCode)
                    If BillAddress_Country <> "" Then .CreateElement("Country", BillAddress_Country)
                    If BillAddress_Note <> "" Then .CreateElement("Note", BillAddress_Note)
                    .EndAggregate("BillAddress")
                End If
                If ShipAddress_Addr1 <> "" Or ShipAddress_Addr2 <> "" Or ShipAddress_Addr3 <> "" _
                        Or ShipAddress_Addr4 <> "" Or ShipAddress_Addr5 <> "" Or ShipAddress_City <> "" _
                        Or ShipAddress_State <> "" Or ShipAddress_PostalCode <> "" _
                        Or ShipAddress_Country <> "" Or ShipAddress_Note <> "" Then
                    .OpenAggregateOnly("ShipAddress", "", "", "")
                    If ShipAddress_Addr1 <> "" Then .CreateElement("Addr1", ShipAddress_Addr1)
                    If ShipAddress_Addr2 <> "" Then .CreateElement("Addr2", ShipAddress_Addr2)
                    If ShipAddress_Addr3 <> "" Then .CreateElement("Addr3", ShipAddress_Addr3)
                    If ShipAddress_Addr4 <> "" Then .CreateElement("Addr4", ShipAddress_Addr4)
                    If ShipAddress_Addr5 <> "" Then .CreateElement("Addr5", ShipAddress_Addr5)
                    If ShipAddress_City <> "" Then .CreateElement("City", ShipAddress_City)
                    If ShipAddress_State <> "" Then .CreateElement("State", ShipAddress_State)
                    If ShipAddress_PostalCode <> "" Then .CreateElement("PostalCode", ShipAddress_PostalCode)
                    If ShipAddress_Country <> "" Then .CreateElement("Country", ShipAddress_Country)
                    If ShipAddress_Note <> "" Then .CreateElement("Note", ShipAddress_Note)
                    .EndAggregate("ShipAddress")
                End If
                ' The boolean string is converted by QBFormatBoolean before it is written.
                If IsPending <> "" Then .CreateElement("IsPending", .QBFormatBoolean(IsPending))
                If PONumber <> "" Then .CreateElement("PONumber", PONumber)
                If TermsRef_ListID <> "" Or TermsRef_FullName <> "" Then
                    .OpenAggregateOnly("TermsRef", "", "", "")
                    If TermsRef_ListID <> "" Then .CreateElement("ListID", TermsRef_ListID)
                    If TermsRef_FullName <> "" Then .CreateElement("FullName", TermsRef_FullName)
                    .EndAggregate("TermsRef")
                End If
                ' Same date rule as TxnDate: a DueDate that formats to "" is silently left out.
                If DueDate <> "" AndAlso .QBFormatDate(DueDate) <> "" Then .CreateElement("DueDate", .QBFormatDate(DueDate))
                If SalesRepRef_ListID <> "" Or SalesRepRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesRepRef", "", "", "")
                    If SalesRepRef_ListID <> "" Then .CreateElement("ListID", SalesRepRef_ListID)
                    If SalesRepRef_FullName <> "" Then .CreateElement("FullName", SalesRepRef_FullName)
                    .EndAggregate("SalesRepRef")
                End If
                If FOB <> "" Then .CreateElement("FOB", FOB)
                ' Same date rule for ShipDate.
                If ShipDate <> "" AndAlso .QBFormatDate(ShipDate) <> "" Then .CreateElement("ShipDate", .QBFormatDate(ShipDate))
                If ShipMethodRef_ListID <> "" Or ShipMethodRef_FullName <> "" Then
                    .OpenAggregateOnly("ShipMethodRef", "", "", "")
                    If ShipMethodRef_ListID <> "" Then .CreateElement("ListID", ShipMethodRef_ListID)
                    If ShipMethodRef_FullName <> "" Then .CreateElement("FullName", ShipMethodRef_FullName)
                    .EndAggregate("ShipMethodRef")
                End If
                If ItemSalesTaxRef_ListID <> "" Or ItemSalesTaxRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemSalesTaxRef", "", "", "")
                    If ItemSalesTaxRef_ListID <> "" Then .CreateElement("ListID", ItemSalesTaxRef_ListID)
                    If ItemSalesTaxRef_FullName <> "" Then .CreateElement("FullName", ItemSalesTaxRef_FullName)
                    .EndAggregate("ItemSalesTaxRef")
                End If
                If Memo <> "" Then .CreateElement("Memo", Memo)
                If CustomerMsgRef_ListID <> "" Or CustomerMsgRef_FullName <> "" Then
                    .OpenAggregateOnly("CustomerMsgRef", "", "", "")
                    If CustomerMsgRef_ListID <> "" Then .CreateElement("ListID", CustomerMsgRef_ListID)
                    If CustomerMsgRef_FullName <> "" Then .CreateElement("FullName", CustomerMsgRef_FullName)
                    .EndAggregate("CustomerMsgRef")
                End If
                If IsToBePrinted <> "" Then .CreateElement("IsToBePrinted", .QBFormatBoolean(IsToBePrinted))
                If IsToBeEmailed <> "" Then .CreateElement("IsToBeEmailed", .QBFormatBoolean(IsToBeEmailed))
                If IsTaxIncluded <> "" Then .CreateElement("IsTaxIncluded", .QBFormatBoolean(IsTaxIncluded))
                If CustSalesTaxCodeRef_ListID <> "" Or CustSalesTaxCodeRef_FullName <> "" Then
                    ' The XML element is named CustomerSalesTaxCodeRef, while the fields are named
                    ' CustSalesTaxCodeRef_*. Renaming the fields must therefore leave this string
                    ' unchanged.
                    .OpenAggregateOnly("CustomerSalesTaxCodeRef", "", "", "")
                    If CustSalesTaxCodeRef_ListID <> "" Then .CreateElement("ListID", CustSalesTaxCodeRef_ListID)
                    If CustSalesTaxCodeRef_FullName <> "" Then .CreateElement("FullName", CustSalesTaxCodeRef_FullName)
                    .EndAggregate("CustomerSalesTaxCodeRef")
                End If
                If Other <> "" Then .CreateElement("Other", Other)
                ' With multi-currency off, a set ExchangeRate is ignored without any message. With
                ' it on, the parsed value is written through QBFormatDecimal.
                If Preferences.IsMultiCurrencyOn AndAlso ExchangeRate <> "" Then .CreateElement("ExchangeRate", .QBFormatDecimal(Decimal.Parse(ExchangeRate)))
                If ExternalGUID <> "" Then .CreateElement("ExternalGUID", ExternalGUID)
                ' Each linked transaction (an estimate or sales order to draw from) becomes one LinkToTxnID.
                If gSortRecordsBySeqNum Then SortLinkedTxnBySeqNum()
                ' Entries are written in list order, which after the optional sort is ascending
                ' SeqNum.
                For Each lt As LinkedTxn In linkedTxnList
                    If lt.TxnID <> "" Then .CreateElement("LinkToTxnID", lt.TxnID)
                Next
                ' The sort must run before the loop. It replaces invoiceLineRetList with a new
                ' list, and For Each reads the field only once, when the loop starts. For example,
                ' lines with SeqNum 2, -1, 0 are written in the order -1, 0, 2.
                If gSortRecordsBySeqNum Then SortInvoiceLineRetBySeqNum()
                For Each line As InvoiceLineRet In invoiceLineRetList
                    ' Each line writes its own elements into the same gXmlBuilder and returns ""
                    ' on success.
                    Dim lineError As String = line.BuildXml_AddRq()
                    ' The first failing line stops the build. Later lines and every group are not
                    ' written, and that line's message becomes this method's result.
                    If lineError <> "" Then Return lineError
                Next
                ' The groups are sorted the same way and at the same point, just before their
                ' loop.
                If gSortRecordsBySeqNum Then SortInvoiceLineGroupRetBySeqNum()
                For Each line As InvoiceLineGroupRet In invoiceLineGroupRetList
                    Dim lineError As String = line.BuildXml_AddRq()
                    ' Same first-error rule for groups.
                    If lineError <> "" Then Return lineError
                Next
            End With
            ' "" is reached only after every header field, linked transaction, line and group has
            ' been written.
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_AddRq. Invoice: " & gIDKEYUpdating, gMyName, False)
            NewError("Invoice", "BuildXml_AddRq", ex.Message, gIDKEYUpdating, Nothing)
            ' Returning the message, not "", is what tells the caller the request is incomplete.
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Same rules as BuildXml_AddRq. The key and EditSequence come first and name the record being
    ''' modified; fields left empty keep their value in QuickBooks.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        Try
            With gXmlBuilder
                ' Written only when set. An empty key or EditSequence is refused only by
                ' CheckBeforeSend_ModRq, so that check must run before this builder.
                If TxnID <> "" Then .CreateElement("TxnID", TxnID)
                If EditSequence <> "" Then .CreateElement("EditSequence", EditSequence)
                ' From here to ExchangeRate, the elements, their order and the skip rules match
                ' BuildXml_AddRq. The differences are that ExternalGUID and LinkToTxnID are never
                ' sent here.
                If CustomerRef_ListID <> "" Or CustomerRef_FullName <> "" Then
                    .OpenAggregateOnly("CustomerRef", "", "", "")
                    If CustomerRef_ListID <> "" Then .CreateElement("ListID", CustomerRef_ListID)
                    If CustomerRef_FullName <> "" Then .CreateElement("FullName", CustomerRef_FullName)
                    .EndAggregate("CustomerRef")
                End If
                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    .OpenAggregateOnly("ClassRef", "", "", "")
                    If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                    If ClassRef_FullName <> "" Then .CreateElement("FullName", ClassRef_FullName)
                    .EndAggregate("ClassRef")
                End If
                If ARAccountRef_ListID <> "" Or ARAccountRef_FullName <> "" Then
                    .OpenAggregateOnly("ARAccountRef", "", "", "")
                    If ARAccountRef_ListID <> "" Then .CreateElement("ListID", ARAccountRef_ListID)
                    If ARAccountRef_FullName <> "" Then .CreateElement("FullName", ARAccountRef_FullName)
                    .EndAggregate("ARAccountRef")
                End If
                If TemplateRef_ListID <> "" Or TemplateRef_FullName <> "" Then
                    .OpenAggregateOnly("TemplateRef", "", "", "")
                    If TemplateRef_ListID <> "" Then .CreateElement("ListID", TemplateRef_ListID)
                    If TemplateRef_FullName <> "" Then .CreateElement("FullName", TemplateRef_FullName)
                    .EndAggregate("TemplateRef")
                End If
                ' Same date rule as in the add builder: a value QBFormatDate turns into "" is
                ' dropped.
                If TxnDate <> "" AndAlso .QBFormatDate(TxnDate) <> "" Then .CreateElement("TxnDate", .QBFormatDate(TxnDate))
                If RefNumber <> "" Then .CreateElement("RefNumber", RefNumber)
                If BillAddress_Addr1 <> "" Or BillAddress_Addr2 <> "" Or BillAddress_Addr3 <> "" _
                        Or BillAddress_Addr4 <> "" Or BillAddress_Addr5 <> "" Or BillAddress_City <> "" _
                        Or BillAddress_State <> "" Or BillAddress_PostalCode <> "" _
                        Or BillAddress_Country <> "" Or BillAddress_Note <> "" Then
                    .OpenAggregateOnly("BillAddress", "", "", "")
                    If BillAddress_Addr1 <> "" Then .CreateElement("Addr1", BillAddress_Addr1)
                    If BillAddress_Addr2 <> "" Then .CreateElement("Addr2", BillAddress_Addr2)
                    If BillAddress_Addr3 <> "" Then .CreateElement("Addr3", BillAddress_Addr3)
                    If BillAddress_Addr4 <> "" Then .CreateElement("Addr4", BillAddress_Addr4)
                    If BillAddress_Addr5 <> "" Then .CreateElement("Addr5", BillAddress_Addr5)
                    If BillAddress_City <> "" Then .CreateElement("City", BillAddress_City)
                    If BillAddress_State <> "" Then .CreateElement("State", BillAddress_State)
                    If BillAddress_PostalCode <> "" Then .CreateElement("PostalCode", BillAddress_PostalCode)
                    If BillAddress_Country <> "" Then .CreateElement("Country", BillAddress_Country)
                    If BillAddress_Note <> "" Then .CreateElement("Note", BillAddress_Note)
                    .EndAggregate("BillAddress")
                End If
                If ShipAddress_Addr1 <> "" Or ShipAddress_Addr2 <> "" Or ShipAddress_Addr3 <> "" _
                        Or ShipAddress_Addr4 <> "" Or ShipAddress_Addr5 <> "" Or ShipAddress_City <> "" _
                        Or ShipAddress_State <> "" Or ShipAddress_PostalCode <> "" _
                        Or ShipAddress_Country <> "" Or ShipAddress_Note <> "" Then
                    .OpenAggregateOnly("ShipAddress", "", "", "")
                    If ShipAddress_Addr1 <> "" Then .CreateElement("Addr1", ShipAddress_Addr1)
                    If ShipAddress_Addr2 <> "" Then .CreateElement("Addr2", ShipAddress_Addr2)
                    If ShipAddress_Addr3 <> "" Then .CreateElement("Addr3", ShipAddress_Addr3)
                    If ShipAddress_Addr4 <> "" Then .CreateElement("Addr4", ShipAddress_Addr4)
                    If ShipAddress_Addr5 <> "" Then .CreateElement("Addr5", ShipAddress_Addr5)
                    If ShipAddress_City <> "" Then .CreateElement("City", ShipAddress_City)
                    If ShipAddress_State <> "" Then .CreateElement("State", ShipAddress_State)
                    If ShipAddress_PostalCode <> "" Then .CreateElement("PostalCode", ShipAddress_PostalCode)
                    If ShipAddress_Country <> "" Then .CreateElement("Country", ShipAddress_Country)
                    If ShipAddress_Note <> "" Then .CreateElement("Note", ShipAddress_Note)
                    .EndAggregate("ShipAddress")
                End If
                If IsPending <> "" Then .CreateElement("IsPending", .QBFormatBoolean(IsPending))
                If PONumber <> "" Then .CreateElement("PONumber", PONumber)
                If TermsRef_ListID <> "" Or TermsRef_FullName <> "" Then
                    .OpenAggregateOnly("TermsRef", "", "", "")
                    If TermsRef_ListID <> "" Then .CreateElement("ListID", TermsRef_ListID)
                    If TermsRef_FullName <> "" Then .CreateElement("FullName", TermsRef_FullName)
                    .EndAggregate("TermsRef")
                End If
                If DueDate <> "" AndAlso .QBFormatDate(DueDate) <> "" Then .CreateElement("DueDate", .QBFormatDate(DueDate))
                If SalesRepRef_ListID <> "" Or SalesRepRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesRepRef", "", "", "")
                    If SalesRepRef_ListID <> "" Then .CreateElement("ListID", SalesRepRef_ListID)
                    If SalesRepRef_FullName <> "" Then .CreateElement("FullName", SalesRepRef_FullName)
                    .EndAggregate("SalesRepRef")
                End If
                If FOB <> "" Then .CreateElement("FOB", FOB)
                If ShipDate <> "" AndAlso .QBFormatDate(ShipDate) <> "" Then .CreateElement("ShipDate", .QBFormatDate(ShipDate))
                If ShipMethodRef_ListID <> "" Or ShipMethodRef_FullName <> "" Then
                    .OpenAggregateOnly("ShipMethodRef", "", "", "")
                    If ShipMethodRef_ListID <> "" Then .CreateElement("ListID", ShipMethodRef_ListID)
                    If ShipMethodRef_FullName <> "" Then .CreateElement("FullName", ShipMethodRef_FullName)
                    .EndAggregate("ShipMethodRef")
                End If
                If ItemSalesTaxRef_ListID <> "" Or ItemSalesTaxRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemSalesTaxRef", "", "", "")
                    If ItemSalesTaxRef_ListID <> "" Then .CreateElement("ListID", ItemSalesTaxRef_ListID)
                    If ItemSalesTaxRef_FullName <> "" Then .CreateElement("FullName", ItemSalesTaxRef_FullName)
                    .EndAggregate("ItemSalesTaxRef")
                End If
                If Memo <> "" Then .CreateElement("Memo", Memo)
                If CustomerMsgRef_ListID <> "" Or CustomerMsgRef_FullName <> "" Then
                    .OpenAggregateOnly("CustomerMsgRef", "", "", "")
                    If CustomerMsgRef_ListID <> "" Then .CreateElement("ListID", CustomerMsgRef_ListID)
                    If CustomerMsgRef_FullName <> "" Then .CreateElement("FullName", CustomerMsgRef_FullName)
                    .EndAggregate("CustomerMsgRef")
                End If
                If IsToBePrinted <> "" Then .CreateElement("IsToBePrinted", .QBFormatBoolean(IsToBePrinted))
                If IsToBeEmailed <> "" Then .CreateElement("IsToBeEmailed", .QBFormatBoolean(IsToBeEmailed))
                If IsTaxIncluded <> "" Then .CreateElement("IsTaxIncluded", .QBFormatBoolean(IsTaxIncluded))
                ' The element name differs from the field prefix here as well.
                If CustSalesTaxCodeRef_ListID <> "" Or CustSalesTaxCodeRef_FullName <> "" Then
                    .OpenAggregateOnly("CustomerSalesTaxCodeRef", "", "", "")
                    If CustSalesTaxCodeRef_ListID <> "" Then .CreateElement("ListID", CustSalesTaxCodeRef_ListID)
                    If CustSalesTaxCodeRef_FullName <> "" Then .CreateElement("FullName", CustSalesTaxCodeRef_FullName)
                    .EndAggregate("CustomerSalesTaxCodeRef")
                End If
                If Other <> "" Then .CreateElement("Other", Other)
                ' Same multi-currency rule as in the add builder. A non-numeric ExchangeRate
                ' throws and ends the build through the Catch.
                If Preferences.IsMultiCurrencyOn AndAlso ExchangeRate <> "" Then .CreateElement("ExchangeRate", .QBFormatDecimal(Decimal.Parse(ExchangeRate)))
                ' List order: lines QuickBooks has come first in its order, new "-1" lines after them.
                For Each line As InvoiceLineRet In invoiceLineRetList
                    ' Unlike the add builder, no SeqNum sort runs here, so lines are written in
                    ' their current list order.
                    Dim lineError As String = line.BuildXml_ModRq()
                    ' The first failing line stops the build before any group is written.
                    If lineError <> "" Then Return lineError
                Next
                ' List order: lines QuickBooks has come first in its order, new "-1" lines after them.
                For Each line As InvoiceLineGroupRet In invoiceLineGroupRetList
                    Dim lineError As String = line.BuildXml_ModRq()
                    ' Same first-error rule for groups.
                    If lineError <> "" Then Return lineError
                Next
            End With
            ' "" only after every line and group has written its modify XML.
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. Invoice: " & gIDKEYUpdating, gMyName, False)
            NewError("Invoice", "BuildXml_ModRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' OrderBy is stable, so entries with equal SeqNum (for example -1 on records built in code)
    ''' keep their list order. A failure is logged and the list stays unsorted.
    ''' </summary>
    Private Sub SortLinkedTxnBySeqNum()
        Try
            ' ToList builds the sorted list in full before the field is assigned. If OrderBy
            ' throws, the field still refers to the old list. The lambda parameter reuses the type
            ' name LinkedTxn as a plain variable name.
            linkedTxnList = linkedTxnList.OrderBy(Function(LinkedTxn) LinkedTxn.SeqNum).ToList()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SortLinkedTxnBySeqNum. Invoice: " & gIDKEYUpdating, gMyName, False)
            NewError("Invoice", "SortLinkedTxnBySeqNum", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Same stable SeqNum sort for invoice lines, used only by BuildXml_AddRq. For example, SeqNums
    ''' 1, -1, 1, 0 become -1, 0, 1, 1, with the two lines at 1 kept in their original order.
    ''' </summary>
    Private Sub SortInvoiceLineRetBySeqNum()
        Try
            ' The field is reassigned only after ToList completes, so a failure leaves the
            ' original list in place.
            invoiceLineRetList = invoiceLineRetList.OrderBy(Function(InvoiceLineRet) InvoiceLineRet.SeqNum).ToList()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SortInvoiceLineRetBySeqNum. Invoice: " & gIDKEYUpdating, gMyName, False)
            NewError("Invoice", "SortInvoiceLineRetBySeqNum", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Same stable SeqNum sort for line groups, called by BuildXml_AddRq just before the group
    ''' loop.
    ''' </summary>
    Private Sub SortInvoiceLineGroupRetBySeqNum()
        Try
            ' As with the other sorts, the field points at a new list only once sorting has fully
            ' succeeded.
            invoiceLineGroupRetList = invoiceLineGroupRetList.OrderBy(Function(InvoiceLineGroupRet) InvoiceLineGroupRet.SeqNum).ToList()
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: SortInvoiceLineGroupRetBySeqNum. Invoice: " & gIDKEYUpdating, gMyName, False)
            NewError("Invoice", "SortInvoiceLineGroupRetBySeqNum", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub

End Class
