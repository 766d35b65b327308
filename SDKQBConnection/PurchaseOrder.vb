''' <summary>
''' One purchase order with its lines and linked transactions. Every field is text and "" means
''' not set, so the builders leave empty fields out.
''' </summary>
Public Class PurchaseOrder

    ''' <summary>
    ''' Neither builder in this class writes this list.
    ''' </summary>
    Public linkedTxnList As New List(Of LinkedTxn)
    ''' <summary>
    ''' The order's lines. CheckBeforeSend_AddRq requires at least one, and both builders write them
    ''' after every header element, sorted by SeqNum.
    ''' </summary>
    Public purchaseOrderLineRetList As New List(Of PurchaseOrderLineRet)
    ''' <summary>
    ''' Neither builder writes group lines, and they do not count toward the one-line rule in
    ''' CheckBeforeSend_AddRq.
    ''' </summary>
    Public purchaseOrderLineGroupRetList As New List(Of PurchaseOrderLineGroupRet)
    ''' <summary>
    ''' Key of the transaction. It is required for an update and written first by BuildXml_ModRq,
    ''' and SetDataFromDB copies it into gIDKEYUpdating.
    ''' </summary>
    Public TxnID As String = ""
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    ''' <summary>
    ''' Paired with TxnID: CheckBeforeSend_ModRq requires it, and BuildXml_ModRq writes it straight
    ''' after TxnID.
    ''' </summary>
    Public EditSequence As String = ""
    Public TxnNumber As String = ""
    ''' <summary>
    ''' Each _ListID/_FullName pair is one reference. The builders open the reference aggregate when
    ''' either half is set and write whichever halves are non-empty, so both halves may be sent
    ''' together.
    ''' </summary>
    Public VendorRef_ListID As String = ""
    Public VendorRef_FullName As String = ""
    Public ClassRef_ListID As String = ""
    Public ClassRef_FullName As String = ""
    ''' <summary>
    ''' Written under the element name InventorySiteRef.
    ''' </summary>
    Public InvSiteRef_ListID As String = ""
    Public InvSiteRef_FullName As String = ""
    ''' <summary>
    ''' InvSiteLocRef is read from the row, but neither builder writes it.
    ''' </summary>
    Public InvSiteLocRef_ListID As String = ""
    Public InvSiteLocRef_FullName As String = ""
    Public ShipToEntityRef_ListID As String = ""
    Public ShipToEntityRef_FullName As String = ""
    Public TemplateRef_ListID As String = ""
    Public TemplateRef_FullName As String = ""
    ''' <summary>
    ''' Dates are kept as text. The builders pass them through QBFormatDate and skip the element
    ''' when that returns "".
    ''' </summary>
    Public TxnDate As String = ""
    ''' <summary>
    ''' RefNumber is written as given, with no formatting.
    ''' </summary>
    Public RefNumber As String = ""
    ''' <summary>
    ''' VendorAddress and ShipAddress each follow the ten-part rule: any non-empty part opens the
    ''' aggregate, and only the non-empty parts go inside it.
    ''' </summary>
    Public VendorAddress_Addr1 As String = ""
    Public VendorAddress_Addr2 As String = ""
    Public VendorAddress_Addr3 As String = ""
    Public VendorAddress_Addr4 As String = ""
    Public VendorAddress_Addr5 As String = ""
    Public VendorAddress_City As String = ""
    Public VendorAddress_State As String = ""
    Public VendorAddress_PostalCode As String = ""
    Public VendorAddress_Country As String = ""
    Public VendorAddress_Note As String = ""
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
    Public TermsRef_ListID As String = ""
    Public TermsRef_FullName As String = ""
    Public DueDate As String = ""
    Public ExpectedDate As String = ""
    Public ShipMethodRef_ListID As String = ""
    Public ShipMethodRef_FullName As String = ""
    Public FOB As String = ""
    ''' <summary>
    ''' TotalAmount and TotalAmountInHomeCurrency come from the row, but neither builder writes
    ''' them.
    ''' </summary>
    Public TotalAmount As String = ""
    Public CurrencyRef_ListID As String = ""
    Public CurrencyRef_FullName As String = ""
    ''' <summary>
    ''' Written only when Preferences.IsMultiCurrencyOn is True, and then read with Decimal.Parse,
    ''' so it must be numeric text in the current culture.
    ''' </summary>
    Public ExchangeRate As String = ""
    Public TotalAmountInHomeCurrency As String = ""
    Public Memo As String = ""
    Public VendorMsg As String = ""
    ''' <summary>
    ''' The Is* flags are text, converted with QBFormatBoolean when written.
    ''' </summary>
    Public IsToBePrinted As String = ""
    Public IsToBeEmailed As String = ""
    Public IsTaxIncluded As String = ""
    Public SalesTaxCodeRef_ListID As String = ""
    Public SalesTaxCodeRef_FullName As String = ""
    Public Other1 As String = ""
    Public Other2 As String = ""
    ''' <summary>
    ''' Written by BuildXml_ModRq only, between FOB and Memo. The add body has no IsManuallyClosed
    ''' element.
    ''' </summary>
    Public IsManuallyClosed As String = ""
    ''' <summary>
    ''' IsFullyReceived is read from the row but not written.
    ''' </summary>
    Public IsFullyReceived As String = ""
    ''' <summary>
    ''' Written in the add body only; BuildXml_ModRq has no ExternalGUID line.
    ''' </summary>
    Public ExternalGUID As String = ""
    ''' <summary>
    ''' CustomField1 to CustomField15 are copied from the row, but neither builder writes them.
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
    ''' Lowercased on read. Nothing in this class reads it.
    ''' </summary>
    Public Operation As String = ""

    Public Sub SetDataFromDB(ByRef dr As Object)
        ' dr is Object, so each dr("...") is a late-bound lookup by column name, and each value is
        ' converted to String on assignment. Every listed column must exist; the first missing one
        ' throws and ends the copy, leaving the later fields unchanged.
        Try
            ' TxnID is read before gIDKEYUpdating changes, so a failure on this column is logged
            ' under the key of the record handled before.
            If IsDBNull(dr("TxnID")) Then TxnID = "" Else TxnID = dr("TxnID")
            ' Set straight after the key so that a failure below is logged against this record.
            gIDKEYUpdating = TxnID
            If IsDBNull(dr("TimeCreated")) Then TimeCreated = "" Else TimeCreated = dr("TimeCreated")
            If IsDBNull(dr("TimeModified")) Then TimeModified = "" Else TimeModified = dr("TimeModified")
            If IsDBNull(dr("EditSequence")) Then EditSequence = "" Else EditSequence = dr("EditSequence")
            If IsDBNull(dr("TxnNumber")) Then TxnNumber = "" Else TxnNumber = dr("TxnNumber")
            ' The two halves of each reference are read separately. A row with only
            ' VendorRef_FullName set still satisfies CheckBeforeSend_AddRq.
            If IsDBNull(dr("VendorRef_ListID")) Then VendorRef_ListID = "" Else VendorRef_ListID = dr("VendorRef_ListID")
            If IsDBNull(dr("VendorRef_FullName")) Then VendorRef_FullName = "" Else VendorRef_FullName = dr("VendorRef_FullName")
            If IsDBNull(dr("ClassRef_ListID")) Then ClassRef_ListID = "" Else ClassRef_ListID = dr("ClassRef_ListID")
            If IsDBNull(dr("ClassRef_FullName")) Then ClassRef_FullName = "" Else ClassRef_FullName = dr("ClassRef_FullName")
            If IsDBNull(dr("InvSiteRef_ListID")) Then InvSiteRef_ListID = "" Else InvSiteRef_ListID = dr("InvSiteRef_ListID")
            If IsDBNull(dr("InvSiteRef_FullName")) Then InvSiteRef_FullName = "" Else InvSiteRef_FullName = dr("InvSiteRef_FullName")
            If IsDBNull(dr("InvSiteLocRef_ListID")) Then InvSiteLocRef_ListID = "" Else InvSiteLocRef_ListID = dr("InvSiteLocRef_ListID")
            If IsDBNull(dr("InvSiteLocRef_FullName")) Then InvSiteLocRef_FullName = "" Else InvSiteLocRef_FullName = dr("InvSiteLocRef_FullName")
            If IsDBNull(dr("ShipToEntityRef_ListID")) Then ShipToEntityRef_ListID = "" Else ShipToEntityRef_ListID = dr("ShipToEntityRef_ListID")
            If IsDBNull(dr("ShipToEntityRef_FullName")) Then ShipToEntityRef_FullName = "" Else ShipToEntityRef_FullName = dr("ShipToEntityRef_FullName")
            If IsDBNull(dr("TemplateRef_ListID")) Then TemplateRef_ListID = "" Else TemplateRef_ListID = dr("TemplateRef_ListID")
            If IsDBNull(dr("TemplateRef_FullName")) Then TemplateRef_FullName = "" Else TemplateRef_FullName = dr("TemplateRef_FullName")
            ' Dates keep the row's text here. Formatting waits until QBFormatDate runs in the
            ' builders.
            If IsDBNull(dr("TxnDate")) Then TxnDate = "" Else TxnDate = dr("TxnDate")
            If IsDBNull(dr("RefNumber")) Then RefNumber = "" Else RefNumber = dr("RefNumber")
            If IsDBNull(dr("VendorAddress_Addr1")) Then VendorAddress_Addr1 = "" Else VendorAddress_Addr1 = dr("VendorAddress_Addr1")
            If IsDBNull(dr("VendorAddress_Addr2")) Then VendorAddress_Addr2 = "" Else VendorAddress_Addr2 = dr("VendorAddress_Addr2")
            If IsDBNull(dr("VendorAddress_Addr3")) Then VendorAddress_Addr3 = "" Else VendorAddress_Addr3 = dr("VendorAddress_Addr3")
            If IsDBNull(dr("VendorAddress_Addr4")) Then VendorAddress_Addr4 = "" Else VendorAddress_Addr4 = dr("VendorAddress_Addr4")
            If IsDBNull(dr("VendorAddress_Addr5")) Then VendorAddress_Addr5 = "" Else VendorAddress_Addr5 = dr("VendorAddress_Addr5")
            If IsDBNull(dr("VendorAddress_City")) Then VendorAddress_City = "" Else VendorAddress_City = dr("VendorAddress_City")
            If IsDBNull(dr("VendorAddress_State")) Then VendorAddress_State = "" Else VendorAddress_State = dr("VendorAddress_State")
            If IsDBNull(dr("VendorAddress_PostalCode")) Then VendorAddress_PostalCode = "" Else VendorAddress_PostalCode = dr("VendorAddress_PostalCode")
            If IsDBNull(dr("VendorAddress_Country")) Then VendorAddress_Country = "" Else VendorAddress_Country = dr("VendorAddress_Country")
            If IsDBNull(dr("VendorAddress_Note")) Then VendorAddress_Note = "" Else VendorAddress_Note = dr("VendorAddress_Note")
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
            If IsDBNull(dr("TermsRef_ListID")) Then TermsRef_ListID = "" Else TermsRef_ListID = dr("TermsRef_ListID")
            If IsDBNull(dr("TermsRef_FullName")) Then TermsRef_FullName = "" Else TermsRef_FullName = dr("TermsRef_FullName")
            If IsDBNull(dr("DueDate")) Then DueDate = "" Else DueDate = dr("DueDate")
            If IsDBNull(dr("ExpectedDate")) Then ExpectedDate = "" Else ExpectedDate = dr("ExpectedDate")
            If IsDBNull(dr("ShipMethodRef_ListID")) Then ShipMethodRef_ListID = "" Else ShipMethodRef_ListID = dr("ShipMethodRef_ListID")
            If IsDBNull(dr("ShipMethodRef_FullName")) Then ShipMethodRef_FullName = "" Else ShipMethodRef_FullName = dr("ShipMethodRef_FullName")
            If IsDBNull(dr("FOB")) Then FOB = "" Else FOB = dr("FOB")
            If IsDBNull(dr("TotalAmount")) Then TotalAmount = "" Else TotalAmount = dr("TotalAmount")
            If IsDBNull(dr("CurrencyRef_ListID")) Then CurrencyRef_ListID = "" Else CurrencyRef_ListID = dr("CurrencyRef_ListID")
            If IsDBNull(dr("CurrencyRef_FullName")) Then CurrencyRef_FullName = "" Else CurrencyRef_FullName = dr("CurrencyRef_FullName")
            ' ExchangeRate is stored as text. A numeric column is converted to a string here and
            ' parsed back with Decimal.Parse in the builders.
            If IsDBNull(dr("ExchangeRate")) Then ExchangeRate = "" Else ExchangeRate = dr("ExchangeRate")
            If IsDBNull(dr("TotalAmountInHomeCurrency")) Then TotalAmountInHomeCurrency = "" Else TotalAmountInHomeCurrency = dr("TotalAmountInHomeCurrency")
            If IsDBNull(dr("Memo")) Then Memo = "" Else Memo = dr("Memo")
            If IsDBNull(dr("VendorMsg")) Then VendorMsg = "" Else VendorMsg = dr("VendorMsg")
            If IsDBNull(dr("IsToBePrinted")) Then IsToBePrinted = "" Else IsToBePrinted = dr("IsToBePrinted")
            If IsDBNull(dr("IsToBeEmailed")) Then IsToBeEmailed = "" Else IsToBeEmailed = dr("IsToBeEmailed")
            If IsDBNull(dr("IsTaxIncluded")) Then IsTaxIncluded = "" Else IsTaxIncluded = dr("IsTaxIncluded")
            If IsDBNull(dr("SalesTaxCodeRef_ListID")) Then SalesTaxCodeRef_ListID = "" Else SalesTaxCodeRef_ListID = dr("SalesTaxCodeRef_ListID")
            If IsDBNull(dr("SalesTaxCodeRef_FullName")) Then SalesTaxCodeRef_FullName = "" Else SalesTaxCodeRef_FullName = dr("SalesTaxCodeRef_FullName")
            If IsDBNull(dr("Other1")) Then Other1 = "" Else Other1 = dr("Other1")
            If IsDBNull(dr("Other2")) Then Other2 = "" Else Other2 = dr("Other2")
            If IsDBNull(dr("IsManuallyClosed")) Then IsManuallyClosed = "" Else IsManuallyClosed = dr("IsManuallyClosed")
            If IsDBNull(dr("IsFullyReceived")) Then IsFullyReceived = "" Else IsFullyReceived = dr("IsFullyReceived")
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
            ' Logs with the key in gIDKEYUpdating. The Sub then returns normally, so the caller is
            ' not told that the copy stopped.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. PurchaseOrder: " & gIDKEYUpdating, gMyName, False)
            NewError("PurchaseOrder", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Returns "" when the record may be sent, else the failed rules run together with no separator.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        ' Each failed rule appends its message, and "" means the record may be added. Worked case:
        ' a vendor FullName and two lines give ""; no vendor and no lines give both messages
        ' joined with no separator.
        Try
            Dim ret As String = ""
            ' Uses And, so the vendor rule fails only when both halves are empty; either half
            ' alone is enough.
            If VendorRef_ListID = "" And VendorRef_FullName = "" Then ret &= "To add a PurchaseOrder, you need to enter a vendor ListID or FullName."
            ' Counts only purchaseOrderLineRetList. An order whose lines are all in
            ' purchaseOrderLineGroupRetList still fails this rule.
            If purchaseOrderLineRetList.Count = 0 Then ret &= "To add a PurchaseOrder, you need to add at least one line."
            Return ret
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. PurchaseOrder: " & gIDKEYUpdating, gMyName, False)
            NewError("PurchaseOrder", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            ' Returning the exception text makes the check fail instead of pass.
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Returns "" when both TxnID and EditSequence are present. Otherwise it returns one message
    ''' per missing field, run together with no separator.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim ret As String = ""
            If TxnID = "" Then ret &= "To update a PurchaseOrder record, you have to provide a valid TxnID."
            If EditSequence = "" Then ret &= "To update a PurchaseOrder record, you have to provide a valid EditSequence."
            Return ret
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_ModRq. PurchaseOrder: " & gIDKEYUpdating, gMyName, False)
            NewError("PurchaseOrder", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Call CheckBeforeSend_AddRq first. Writes the add body into the shared gXmlBuilder in qbXML order
    ''' and returns "" on success or the exception text. Only fields that are set are written.
    ''' Lines are written in SeqNum order.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        ' Appends to the shared gXmlBuilder in call order, so the order of these blocks is the
        ' element order of the request. Header elements come first and the lines last.
        Try
            With gXmlBuilder
                ' A reference aggregate is opened only when one of its halves is set, so no empty
                ' VendorRef is written. With VendorRef_ListID "" and VendorRef_FullName set, only
                ' FullName goes inside.
                If VendorRef_ListID <> "" Or VendorRef_FullName <> "" Then
                    .OpenAggregateOnly("VendorRef")
                    If VendorRef_ListID <> "" Then .CreateElement("ListID", VendorRef_ListID)
                    If VendorRef_FullName <> "" Then .CreateElement("FullName", VendorRef_FullName)
                    .EndAggregate("VendorRef")
                End If
                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    .OpenAggregateOnly("ClassRef")
                    If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                    If ClassRef_FullName <> "" Then .CreateElement("FullName", ClassRef_FullName)
                    .EndAggregate("ClassRef")
                End If
                If InvSiteRef_ListID <> "" Or InvSiteRef_FullName <> "" Then
                    ' The field prefix is InvSite but the element name is InventorySiteRef.
                    ' InvSiteLocRef has no block here.
                    .OpenAggregateOnly("InventorySiteRef")
                    If InvSiteRef_ListID <> "" Then .CreateElement("ListID", InvSiteRef_ListID)
                    If InvSiteRef_FullName <> "" Then .CreateElement("FullName", InvSiteRef_FullName)
                    .EndAggregate("InventorySiteRef")
                End If
                If ShipToEntityRef_ListID <> "" Or ShipToEntityRef_FullName <> "" Then
                    .OpenAggregateOnly("ShipToEntityRef")
                    If ShipToEntityRef_ListID <> "" Then .CreateElement("ListID", ShipToEntityRef_ListID)
                    If ShipToEntityRef_FullName <> "" Then .CreateElement("FullName", ShipToEntityRef_FullName)
                    .EndAggregate("ShipToEntityRef")
                End If
                If TemplateRef_ListID <> "" Or TemplateRef_FullName <> "" Then
                    .OpenAggregateOnly("TemplateRef")
                    If TemplateRef_ListID <> "" Then .CreateElement("ListID", TemplateRef_ListID)
                    If TemplateRef_FullName <> "" Then .CreateElement("FullName", TemplateRef_FullName)
                    .EndAggregate("TemplateRef")
                End If
                ' The outer test skips empty text, and the inner one skips text that QBFormatDate
                ' turns into "". QBFormatDate runs twice for a date that is written. Worked case:
                ' TxnDate "" writes nothing, and a non-empty TxnDate that formats to "" writes
                ' nothing either.
                If TxnDate <> "" Then If .QBFormatDate(TxnDate) <> "" Then .CreateElement("TxnDate", .QBFormatDate(TxnDate))
                If RefNumber <> "" Then .CreateElement("RefNumber", RefNumber)
                ' Any one of the ten parts being non-empty opens VendorAddress. With only
                ' VendorAddress_PostalCode set, the aggregate holds just PostalCode.
                If VendorAddress_Addr1 <> "" Or VendorAddress_Addr2 <> "" Or VendorAddress_Addr3 <> "" Or VendorAddress_Addr4 <> "" Or VendorAddress_Addr5 <> "" _
                        Or VendorAddress_City <> "" Or VendorAddress_State <> "" Or VendorAddress_PostalCode <> "" Or VendorAddress_Country <> "" Or VendorAddress_Note <> "" Then
                    .OpenAggregateOnly("VendorAddress")
                    If VendorAddress_Addr1 <> "" Then .CreateElement("Addr1", VendorAddress_Addr1)
                    If VendorAddress_Addr2 <> "" Then .CreateElement("Addr2", VendorAddress_Addr2)
                    If VendorAddress_Addr3 <> "" Then .CreateElement("Addr3", VendorAddress_Addr3)
                    If VendorAddress_Addr4 <> "" Then .CreateElement("Addr4", VendorAddress_Addr4)
                    If VendorAddress_Addr5 <> "" Then .CreateElement("Addr5", VendorAddress_Addr5)
                    If VendorAddress_City <> "" Then .CreateElement("City", VendorAddress_City)
                    If VendorAddress_State <> "" Then .CreateElement("State", VendorAddress_State)
                    If VendorAddress_PostalCode <> "" Then .CreateElement("PostalCode", VendorAddress_PostalCode)
                    If VendorAddress_Country <> "" Then .CreateElement("Country", VendorAddress_Country)
                    If VendorAddress_Note <> "" Then .CreateElement("Note", VendorAddress_Note)
                    .EndAggregate("VendorAddress")
                End If
                ' Same rule as VendorAddress. The two address blocks are independent, so either
                ' may appear without the other.
                If ShipAddress_Addr1 <> "" Or ShipAddress_Addr2 <> "" Or ShipAddress_Addr3 <> "" Or ShipAddress_Addr4 <> "" Or ShipAddress_Addr5 <> "" _
                        Or ShipAddress_City <> "" Or ShipAddress_State <> "" Or ShipAddress_PostalCode <> "" Or ShipAddress_Country <> "" Or ShipAddress_Note <> "" Then
                    .OpenAggregateOnly("ShipAddress")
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
                If TermsRef_ListID <> "" Or TermsRef_FullName <> "" Then
                    .OpenAggregateOnly("TermsRef")
                    If TermsRef_ListID <> "" Then .CreateElement("ListID", TermsRef_ListID)
                    If TermsRef_FullName <> "" Then .CreateElement("FullName", TermsRef_FullName)
                    .EndAggregate("TermsRef")
                End If
                ' DueDate and ExpectedDate follow the TxnDate rule: empty text, or text that
                ' QBFormatDate turns into "", is left out.
                If DueDate <> "" Then If .QBFormatDate(DueDate) <> "" Then .CreateElement("DueDate", .QBFormatDate(DueDate))
                If ExpectedDate <> "" Then If .QBFormatDate(ExpectedDate) <> "" Then .CreateElement("ExpectedDate", .QBFormatDate(ExpectedDate))
                If ShipMethodRef_ListID <> "" Or ShipMethodRef_FullName <> "" Then
                    .OpenAggregateOnly("ShipMethodRef")
                    If ShipMethodRef_ListID <> "" Then .CreateElement("ListID", ShipMethodRef_ListID)
                    If ShipMethodRef_FullName <> "" Then .CreateElement("FullName", ShipMethodRef_FullName)
                    .EndAggregate("ShipMethodRef")
                End If
                ' FOB, Memo and VendorMsg are written as plain text elements with no formatting.
                If FOB <> "" Then .CreateElement("FOB", FOB)
                If Memo <> "" Then .CreateElement("Memo", Memo)
                If VendorMsg <> "" Then .CreateElement("VendorMsg", VendorMsg)
                ' The flags pass through QBFormatBoolean. A value of "" skips the element, so an
                ' unset flag is not sent at all.
                If IsToBePrinted <> "" Then .CreateElement("IsToBePrinted", .QBFormatBoolean(IsToBePrinted))
                If IsToBeEmailed <> "" Then .CreateElement("IsToBeEmailed", .QBFormatBoolean(IsToBeEmailed))
                If IsTaxIncluded <> "" Then .CreateElement("IsTaxIncluded", .QBFormatBoolean(IsTaxIncluded))
                If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesTaxCodeRef")
                    If SalesTaxCodeRef_ListID <> "" Then .CreateElement("ListID", SalesTaxCodeRef_ListID)
                    If SalesTaxCodeRef_FullName <> "" Then .CreateElement("FullName", SalesTaxCodeRef_FullName)
                    .EndAggregate("SalesTaxCodeRef")
                End If
                ' Other1 and Other2 are plain text and follow SalesTaxCodeRef in the body.
                If Other1 <> "" Then .CreateElement("Other1", Other1)
                If Other2 <> "" Then .CreateElement("Other2", Other2)
                ' ExchangeRate is sent only when the company has multi-currency on.
                If Preferences.IsMultiCurrencyOn Then
                    ' Decimal.Parse throws on text that is not a number in the current culture,
                    ' which sends control to the Catch and returns its message. With
                    ' IsMultiCurrencyOn False, ExchangeRate is skipped whatever it holds.
                    If ExchangeRate <> "" Then .CreateElement("ExchangeRate", .QBFormatDecimal(Decimal.Parse(ExchangeRate)))
                End If
                ' ExternalGUID is the last header element of the add body and comes ahead of the
                ' lines.
                If ExternalGUID <> "" Then .CreateElement("ExternalGUID", ExternalGUID)
                ' OrderBy is a stable sort, so lines with equal SeqNum keep their list order, and
                ' the list itself is not reordered. Each line's BuildXml_AddRq runs after every
                ' header element has been written.
                For Each child As PurchaseOrderLineRet In purchaseOrderLineRetList.OrderBy(Function(l) l.SeqNum)
                    child.BuildXml_AddRq()
                Next
            End With
            ' "" means no exception occurred while writing. Nothing has been sent yet.
            Return ""
        Catch ex As Exception
            ' Elements written before the failure stay in gXmlBuilder. The error is logged and
            ' recorded under gIDKEYUpdating.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_AddRq. PurchaseOrder: " & gIDKEYUpdating, gMyName, False)
            NewError("PurchaseOrder", "BuildXml_AddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Call CheckBeforeSend_ModRq first. The key and EditSequence come first; an empty field leaves
    ''' that part of the stored record unchanged. Returns "" on success or the exception text.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        ' Follows the same pattern and order as BuildXml_AddRq, with three differences: the key
        ' comes first, IsManuallyClosed is added and ExternalGUID is left out.
        Try
            With gXmlBuilder
                ' Guarded like the other fields, so an empty TxnID would simply be dropped.
                ' CheckBeforeSend_ModRq has to run first to reject such a record.
                If TxnID <> "" Then .CreateElement("TxnID", TxnID)
                If EditSequence <> "" Then .CreateElement("EditSequence", EditSequence)
                ' References use the same either-half rule as the add body.
                If VendorRef_ListID <> "" Or VendorRef_FullName <> "" Then
                    .OpenAggregateOnly("VendorRef")
                    If VendorRef_ListID <> "" Then .CreateElement("ListID", VendorRef_ListID)
                    If VendorRef_FullName <> "" Then .CreateElement("FullName", VendorRef_FullName)
                    .EndAggregate("VendorRef")
                End If
                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    .OpenAggregateOnly("ClassRef")
                    If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                    If ClassRef_FullName <> "" Then .CreateElement("FullName", ClassRef_FullName)
                    .EndAggregate("ClassRef")
                End If
                If InvSiteRef_ListID <> "" Or InvSiteRef_FullName <> "" Then
                    .OpenAggregateOnly("InventorySiteRef")
                    If InvSiteRef_ListID <> "" Then .CreateElement("ListID", InvSiteRef_ListID)
                    If InvSiteRef_FullName <> "" Then .CreateElement("FullName", InvSiteRef_FullName)
                    .EndAggregate("InventorySiteRef")
                End If
                If ShipToEntityRef_ListID <> "" Or ShipToEntityRef_FullName <> "" Then
                    .OpenAggregateOnly("ShipToEntityRef")
                    If ShipToEntityRef_ListID <> "" Then .CreateElement("ListID", ShipToEntityRef_ListID)
                    If ShipToEntityRef_FullName <> "" Then .CreateElement("FullName", ShipToEntityRef_FullName)
                    .EndAggregate("ShipToEntityRef")
                End If
                If TemplateRef_ListID <> "" Or TemplateRef_FullName <> "" Then
                    .OpenAggregateOnly("TemplateRef")
                    If TemplateRef_ListID <> "" Then .CreateElement("ListID", TemplateRef_ListID)
                    If TemplateRef_FullName <> "" Then .CreateElement("FullName", TemplateRef_FullName)
                    .EndAggregate("TemplateRef")
                End If
                ' Same two-step date test as in the add body. An unformattable date is left out,
                ' and per the summary above the stored date then stays as it is.
                If TxnDate <> "" Then If .QBFormatDate(TxnDate) <> "" Then .CreateElement("TxnDate", .QBFormatDate(TxnDate))
                If RefNumber <> "" Then .CreateElement("RefNumber", RefNumber)
                If VendorAddress_Addr1 <> "" Or VendorAddress_Addr2 <> "" Or VendorAddress_Addr3 <> "" Or VendorAddress_Addr4 <> "" Or VendorAddress_Addr5 <> "" _
                        Or VendorAddress_City <> "" Or VendorAddress_State <> "" Or VendorAddress_PostalCode <> "" Or VendorAddress_Country <> "" Or VendorAddress_Note <> "" Then
                    .OpenAggregateOnly("VendorAddress")
                    If VendorAddress_Addr1 <> "" Then .CreateElement("Addr1", VendorAddress_Addr1)
                    If VendorAddress_Addr2 <> "" Then .CreateElement("Addr2", VendorAddress_Addr2)
                    If VendorAddress_Addr3 <> "" Then .CreateElement("Addr3", VendorAddress_Addr3)
                    If VendorAddress_Addr4 <> "" Then .CreateElement("Addr4", VendorAddress_Addr4)
                    If VendorAddress_Addr5 <> "" Then .CreateElement("Addr5", VendorAddress_Addr5)
                    If VendorAddress_City <> "" Then .CreateElement("City", VendorAddress_City)
                    If VendorAddress_State <> "" Then .CreateElement("State", VendorAddress_State)
                    If VendorAddress_PostalCode <> "" Then .CreateElement("PostalCode", VendorAddress_PostalCode)
                    If VendorAddress_Country <> "" Then .CreateElement("Country", VendorAddress_Country)
                    If VendorAddress_Note <> "" Then .CreateElement("Note", VendorAddress_Note)
                    .EndAggregate("VendorAddress")
                End If
                If ShipAddress_Addr1 <> "" Or ShipAddress_Addr2 <> "" Or ShipAddress_Addr3 <> "" Or ShipAddress_Addr4 <> "" Or ShipAddress_Addr5 <> "" _
                        Or ShipAddress_City <> "" Or ShipAddress_State <> "" Or ShipAddress_PostalCode <> "" Or ShipAddress_Country <> "" Or ShipAddress_Note <> "" Then
                    .OpenAggregateOnly("ShipAddress")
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
                If TermsRef_ListID <> "" Or TermsRef_FullName <> "" Then
                    .OpenAggregateOnly("TermsRef")
                    If TermsRef_ListID <> "" Then .CreateElement("ListID", TermsRef_ListID)
                    If TermsRef_FullName <> "" Then .CreateElement("FullName", TermsRef_FullName)
                    .EndAggregate("TermsRef")
                End If
                If DueDate <> "" Then If .QBFormatDate(DueDate) <> "" Then .CreateElement("DueDate", .QBFormatDate(DueDate))
                If ExpectedDate <> "" Then If .QBFormatDate(ExpectedDate) <> "" Then .CreateElement("ExpectedDate", .QBFormatDate(ExpectedDate))
                If ShipMethodRef_ListID <> "" Or ShipMethodRef_FullName <> "" Then
                    .OpenAggregateOnly("ShipMethodRef")
                    If ShipMethodRef_ListID <> "" Then .CreateElement("ListID", ShipMethodRef_ListID)
                    If ShipMethodRef_FullName <> "" Then .CreateElement("FullName", ShipMethodRef_FullName)
                    .EndAggregate("ShipMethodRef")
                End If
                If FOB <> "" Then .CreateElement("FOB", FOB)
                ' Only the update body writes IsManuallyClosed, formatted by QBFormatBoolean. A
                ' value of "" leaves the closed state out of the request.
                If IsManuallyClosed <> "" Then .CreateElement("IsManuallyClosed", .QBFormatBoolean(IsManuallyClosed))
                If Memo <> "" Then .CreateElement("Memo", Memo)
                If VendorMsg <> "" Then .CreateElement("VendorMsg", VendorMsg)
                If IsToBePrinted <> "" Then .CreateElement("IsToBePrinted", .QBFormatBoolean(IsToBePrinted))
                If IsToBeEmailed <> "" Then .CreateElement("IsToBeEmailed", .QBFormatBoolean(IsToBeEmailed))
                If IsTaxIncluded <> "" Then .CreateElement("IsTaxIncluded", .QBFormatBoolean(IsTaxIncluded))
                If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesTaxCodeRef")
                    If SalesTaxCodeRef_ListID <> "" Then .CreateElement("ListID", SalesTaxCodeRef_ListID)
                    If SalesTaxCodeRef_FullName <> "" Then .CreateElement("FullName", SalesTaxCodeRef_FullName)
                    .EndAggregate("SalesTaxCodeRef")
                End If
                If Other1 <> "" Then .CreateElement("Other1", Other1)
                If Other2 <> "" Then .CreateElement("Other2", Other2)
                ' ExchangeRate is sent only when the company has multi-currency on.
                If Preferences.IsMultiCurrencyOn Then
                    ' Same multi-currency rule and Decimal.Parse as in the add body, so
                    ' non-numeric text here also ends the build in the Catch.
                    If ExchangeRate <> "" Then .CreateElement("ExchangeRate", .QBFormatDecimal(Decimal.Parse(ExchangeRate)))
                End If
                ' Lines are written with their own BuildXml_ModRq, again in SeqNum order and after
                ' all header elements. The group list is not written.
                For Each child As PurchaseOrderLineRet In purchaseOrderLineRetList.OrderBy(Function(l) l.SeqNum)
                    child.BuildXml_ModRq()
                Next
            End With
            Return ""
        Catch ex As Exception
            ' Logs and records the error under gIDKEYUpdating and returns its text. Elements
            ' already appended stay in gXmlBuilder.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. PurchaseOrder: " & gIDKEYUpdating, gMyName, False)
            NewError("PurchaseOrder", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

End Class
