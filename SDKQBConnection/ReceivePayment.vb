''' <summary>
''' One customer payment with the invoices and charges it is applied to (appliedToTxnRetList).
''' </summary>
Public Class ReceivePayment

    ''' <summary>
    ''' Starts empty for each new instance and is filled outside this class. BuildXml_AddRq reads
    ''' its count to choose between IsAutoApply and per-entry output. Both builders may replace it
    ''' with a sorted copy, so after a build the field can point to a different List object.
    ''' </summary>
    Public appliedToTxnRetList As New List(Of AppliedToTxnRet)
    ''' <summary>
    ''' Empty for a payment not yet in QuickBooks. BuildXml_ModRq writes it first. SetDataFromDB
    ''' copies it into gIDKEYUpdating, the key that every log and NewError call in this class
    ''' reports.
    ''' </summary>
    Public TxnID As String = ""
    ''' <summary>
    ''' TimeCreated, TimeModified and TxnNumber are filled by SetDataFromDB, but neither request
    ''' builder in this class writes them into the XML.
    ''' </summary>
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    ''' <summary>
    ''' Written straight after TxnID in a modify request. CheckBeforeSend_ModRq reports an empty
    ''' value.
    ''' </summary>
    Public EditSequence As String = ""
    Public TxnNumber As String = ""
    ''' <summary>
    ''' This ListID/FullName pair and the similar pairs below each become one reference aggregate in
    ''' the request. The aggregate is written when either half is non-empty, holds only the
    ''' non-empty halves, and always puts ListID before FullName.
    ''' </summary>
    Public CustomerRef_ListID As String = ""
    Public CustomerRef_FullName As String = ""
    Public ARAccountRef_ListID As String = ""
    Public ARAccountRef_FullName As String = ""
    ''' <summary>
    ''' Text that the builder's QBFormatDate converts. When that conversion returns "", no TxnDate
    ''' element is written at all, so an unreadable date is dropped rather than failing the build.
    ''' </summary>
    Public TxnDate As String = ""
    Public RefNumber As String = ""
    ''' <summary>
    ''' Kept as text but must parse as a Decimal when non-empty. Both builders call Decimal.Parse,
    ''' which uses the current culture, so a value like "abc" throws and the build returns the parse
    ''' error message.
    ''' </summary>
    Public TotalAmount As String = ""
    ''' <summary>
    ''' CurrencyRef_ListID, CurrencyRef_FullName and TotalAmountInHomeCurrency are loaded from the
    ''' row but are not written by either builder here.
    ''' </summary>
    Public CurrencyRef_ListID As String = ""
    Public CurrencyRef_FullName As String = ""
    ''' <summary>
    ''' Written only while Preferences.IsMultiCurrencyOn is true; otherwise a filled value is
    ''' ignored. Like TotalAmount it goes through Decimal.Parse first, but it is then formatted with
    ''' QBFormatDecimal rather than QBFormatDecimalTotal.
    ''' </summary>
    Public ExchangeRate As String = ""
    Public TotalAmountInHomeCurrency As String = ""
    Public PaymentMethodRef_ListID As String = ""
    Public PaymentMethodRef_FullName As String = ""
    Public Memo As String = ""
    Public DepositToAccountRef_ListID As String = ""
    Public DepositToAccountRef_FullName As String = ""
    ''' <summary>
    ''' UnusedPayment and UnusedCredits are loaded from the row but are not written into either
    ''' request.
    ''' </summary>
    Public UnusedPayment As String = ""
    Public UnusedCredits As String = ""
    ''' <summary>
    ''' The nine CCTII_ fields go into CreditCardTxnInputInfo in this declared order. That aggregate
    ''' is opened when any one of them is non-empty. Values are written exactly as stored, with no
    ''' formatting.
    ''' </summary>
    Public CCTII_CreditCardNumber As String = ""
    Public CCTII_ExpirationMonth As String = ""
    Public CCTII_ExpirationYear As String = ""
    Public CCTII_NameOnCard As String = ""
    Public CCTII_CreditCardAddress As String = ""
    Public CCTII_CreditCardPostalCode As String = ""
    Public CCTII_CommercialCardCode As String = ""
    Public CCTII_TransactionMode As String = ""
    Public CCTII_CreditCardTxnType As String = ""
    ''' <summary>
    ''' The fourteen CCTRI_ fields go into CreditCardTxnResultInfo in this declared order, and that
    ''' aggregate is opened when any one of them is non-empty. Both card aggregates sit inside a
    ''' single CreditCardTxnInfo.
    ''' </summary>
    Public CCTRI_ResultCode As String = ""
    Public CCTRI_ResultMessage As String = ""
    Public CCTRI_CreditCardTransID As String = ""
    Public CCTRI_MerchantAccountNumber As String = ""
    Public CCTRI_AuthorizationCode As String = ""
    Public CCTRI_AVSStreet As String = ""
    Public CCTRI_AVSZip As String = ""
    Public CCTRI_CardSecurityCodeMatch As String = ""
    Public CCTRI_ReconBatchID As String = ""
    Public CCTRI_PaymentGroupingCode As String = ""
    Public CCTRI_PaymentStatus As String = ""
    Public CCTRI_TxnAuthorizationTime As String = ""
    Public CCTRI_TxnAuthorizationStamp As String = ""
    Public CCTRI_ClientTransID As String = ""
    ''' <summary>
    ''' Written only by BuildXml_AddRq; the modify builder does not emit this element.
    ''' </summary>
    Public ExternalGUID As String = ""
    ''' <summary>
    ''' The fifteen CustomField values and UserData are loaded by SetDataFromDB, but neither builder
    ''' in this class writes them.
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
    Public Operation As String = ""

    ''' <summary>
    ''' Copies one row of the table. DBNull becomes "", which the XML builders treat as not set. A
    ''' missing column throws: the error is logged and the fields after it keep their earlier values.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        Try
            ' Read first. If the row lacks a TxnID column, the exception fires here, before
            ' gIDKEYUpdating is updated, so the error is logged under the previous record's key.
            If IsDBNull(dr("TxnID")) Then TxnID = "" Else TxnID = dr("TxnID")
            ' Set right after the key, so an error on a later column is logged against this
            ' record.
            gIDKEYUpdating = TxnID
            ' Assigning a non-null column value to a String field converts it implicitly. Date,
            ' number and boolean columns therefore arrive as the text that conversion produces,
            ' and the builders later parse or format that text.
            If IsDBNull(dr("TimeCreated")) Then TimeCreated = "" Else TimeCreated = dr("TimeCreated")
            If IsDBNull(dr("TimeModified")) Then TimeModified = "" Else TimeModified = dr("TimeModified")
            If IsDBNull(dr("EditSequence")) Then EditSequence = "" Else EditSequence = dr("EditSequence")
            If IsDBNull(dr("TxnNumber")) Then TxnNumber = "" Else TxnNumber = dr("TxnNumber")
            If IsDBNull(dr("CustomerRef_ListID")) Then CustomerRef_ListID = "" Else CustomerRef_ListID = dr("CustomerRef_ListID")
            If IsDBNull(dr("CustomerRef_FullName")) Then CustomerRef_FullName = "" Else CustomerRef_FullName = dr("CustomerRef_FullName")
            If IsDBNull(dr("ARAccountRef_ListID")) Then ARAccountRef_ListID = "" Else ARAccountRef_ListID = dr("ARAccountRef_ListID")
            If IsDBNull(dr("ARAccountRef_FullName")) Then ARAccountRef_FullName = "" Else ARAccountRef_FullName = dr("ARAccountRef_FullName")
            If IsDBNull(dr("TxnDate")) Then TxnDate = "" Else TxnDate = dr("TxnDate")
            If IsDBNull(dr("RefNumber")) Then RefNumber = "" Else RefNumber = dr("RefNumber")
            ' A DBNull amount becomes "". Both builders then skip TotalAmount instead of calling
            ' Decimal.Parse on an empty string.
            If IsDBNull(dr("TotalAmount")) Then TotalAmount = "" Else TotalAmount = dr("TotalAmount")
            If IsDBNull(dr("CurrencyRef_ListID")) Then CurrencyRef_ListID = "" Else CurrencyRef_ListID = dr("CurrencyRef_ListID")
            If IsDBNull(dr("CurrencyRef_FullName")) Then CurrencyRef_FullName = "" Else CurrencyRef_FullName = dr("CurrencyRef_FullName")
            If IsDBNull(dr("ExchangeRate")) Then ExchangeRate = "" Else ExchangeRate = dr("ExchangeRate")
            If IsDBNull(dr("TotalAmountInHomeCurrency")) Then TotalAmountInHomeCurrency = "" Else TotalAmountInHomeCurrency = dr("TotalAmountInHomeCurrency")
            If IsDBNull(dr("PaymentMethodRef_ListID")) Then PaymentMethodRef_ListID = "" Else PaymentMethodRef_ListID = dr("PaymentMethodRef_ListID")
            If IsDBNull(dr("PaymentMethodRef_FullName")) Then PaymentMethodRef_FullName = "" Else PaymentMethodRef_FullName = dr("PaymentMethodRef_FullName")
            If IsDBNull(dr("Memo")) Then Memo = "" Else Memo = dr("Memo")
            If IsDBNull(dr("DepositToAccountRef_ListID")) Then DepositToAccountRef_ListID = "" Else DepositToAccountRef_ListID = dr("DepositToAccountRef_ListID")
            If IsDBNull(dr("DepositToAccountRef_FullName")) Then DepositToAccountRef_FullName = "" Else DepositToAccountRef_FullName = dr("DepositToAccountRef_FullName")
            If IsDBNull(dr("UnusedPayment")) Then UnusedPayment = "" Else UnusedPayment = dr("UnusedPayment")
            If IsDBNull(dr("UnusedCredits")) Then UnusedCredits = "" Else UnusedCredits = dr("UnusedCredits")
            ' Card values are copied as text without change. For example, an expiration month
            ' stored as the number 7 becomes "7", which is written as is.
            If IsDBNull(dr("CCTII_CreditCardNumber")) Then CCTII_CreditCardNumber = "" Else CCTII_CreditCardNumber = dr("CCTII_CreditCardNumber")
            If IsDBNull(dr("CCTII_ExpirationMonth")) Then CCTII_ExpirationMonth = "" Else CCTII_ExpirationMonth = dr("CCTII_ExpirationMonth")
            If IsDBNull(dr("CCTII_ExpirationYear")) Then CCTII_ExpirationYear = "" Else CCTII_ExpirationYear = dr("CCTII_ExpirationYear")
            If IsDBNull(dr("CCTII_NameOnCard")) Then CCTII_NameOnCard = "" Else CCTII_NameOnCard = dr("CCTII_NameOnCard")
            If IsDBNull(dr("CCTII_CreditCardAddress")) Then CCTII_CreditCardAddress = "" Else CCTII_CreditCardAddress = dr("CCTII_CreditCardAddress")
            If IsDBNull(dr("CCTII_CreditCardPostalCode")) Then CCTII_CreditCardPostalCode = "" Else CCTII_CreditCardPostalCode = dr("CCTII_CreditCardPostalCode")
            If IsDBNull(dr("CCTII_CommercialCardCode")) Then CCTII_CommercialCardCode = "" Else CCTII_CommercialCardCode = dr("CCTII_CommercialCardCode")
            If IsDBNull(dr("CCTII_TransactionMode")) Then CCTII_TransactionMode = "" Else CCTII_TransactionMode = dr("CCTII_TransactionMode")
            If IsDBNull(dr("CCTII_CreditCardTxnType")) Then CCTII_CreditCardTxnType = "" Else CCTII_CreditCardTxnType = dr("CCTII_CreditCardTxnType")
            If IsDBNull(dr("CCTRI_ResultCode")) Then CCTRI_ResultCode = "" Else CCTRI_ResultCode = dr("CCTRI_ResultCode")
            If IsDBNull(dr("CCTRI_ResultMessage")) Then CCTRI_ResultMessage = "" Else CCTRI_ResultMessage = dr("CCTRI_ResultMessage")
            If IsDBNull(dr("CCTRI_CreditCardTransID")) Then CCTRI_CreditCardTransID = "" Else CCTRI_CreditCardTransID = dr("CCTRI_CreditCardTransID")
            If IsDBNull(dr("CCTRI_MerchantAccountNumber")) Then CCTRI_MerchantAccountNumber = "" Else CCTRI_MerchantAccountNumber = dr("CCTRI_MerchantAccountNumber")
            If IsDBNull(dr("CCTRI_AuthorizationCode")) Then CCTRI_AuthorizationCode = "" Else CCTRI_AuthorizationCode = dr("CCTRI_AuthorizationCode")
            If IsDBNull(dr("CCTRI_AVSStreet")) Then CCTRI_AVSStreet = "" Else CCTRI_AVSStreet = dr("CCTRI_AVSStreet")
            If IsDBNull(dr("CCTRI_AVSZip")) Then CCTRI_AVSZip = "" Else CCTRI_AVSZip = dr("CCTRI_AVSZip")
            If IsDBNull(dr("CCTRI_CardSecurityCodeMatch")) Then CCTRI_CardSecurityCodeMatch = "" Else CCTRI_CardSecurityCodeMatch = dr("CCTRI_CardSecurityCodeMatch")
            If IsDBNull(dr("CCTRI_ReconBatchID")) Then CCTRI_ReconBatchID = "" Else CCTRI_ReconBatchID = dr("CCTRI_ReconBatchID")
            If IsDBNull(dr("CCTRI_PaymentGroupingCode")) Then CCTRI_PaymentGroupingCode = "" Else CCTRI_PaymentGroupingCode = dr("CCTRI_PaymentGroupingCode")
            If IsDBNull(dr("CCTRI_PaymentStatus")) Then CCTRI_PaymentStatus = "" Else CCTRI_PaymentStatus = dr("CCTRI_PaymentStatus")
            If IsDBNull(dr("CCTRI_TxnAuthorizationTime")) Then CCTRI_TxnAuthorizationTime = "" Else CCTRI_TxnAuthorizationTime = dr("CCTRI_TxnAuthorizationTime")
            If IsDBNull(dr("CCTRI_TxnAuthorizationStamp")) Then CCTRI_TxnAuthorizationStamp = "" Else CCTRI_TxnAuthorizationStamp = dr("CCTRI_TxnAuthorizationStamp")
            If IsDBNull(dr("CCTRI_ClientTransID")) Then CCTRI_ClientTransID = "" Else CCTRI_ClientTransID = dr("CCTRI_ClientTransID")
            If IsDBNull(dr("ExternalGUID")) Then ExternalGUID = "" Else ExternalGUID = dr("ExternalGUID")
            ' CustomField1 to CustomField15 are read by name one by one. The table must provide
            ' all fifteen columns, or the first missing one ends the copy.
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
            ' The failure is not rethrown and the Sub returns normally. A caller learns of it only
            ' through this log entry and the NewError record, both tagged with gIDKEYUpdating.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. ReceivePayment: " & gIDKEYUpdating, gMyName, False)
            NewError("ReceivePayment", "SetDataFromDB", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Returns "" when the payment can be added: it needs a customer.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        ' Only a customer reference is checked. Other fields, including a non-numeric TotalAmount,
        ' pass here and can still fail later in BuildXml_AddRq.
        Try
            Dim msg As String = ""
            ' Both halves must be empty to fail. For example, ListID "" with FullName "Acme"
            ' passes and the method returns "".
            If CustomerRef_ListID = "" And CustomerRef_FullName = "" Then msg &= "To add a ReceivePayment, you need to enter a customer ListID or FullName."
            Return msg
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. ReceivePayment: " & gIDKEYUpdating, gMyName, False)
            NewError("ReceivePayment", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating, Nothing)
            ' On an unexpected exception the message itself is returned. It is non-empty, so the
            ' caller reads it as a failed check.
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' An update needs the TxnID and the current EditSequence; both messages can be returned together.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        ' Only the two keys a modify request needs are checked. Applied transactions and
        ' TotalAmount are not examined.
        Try
            Dim msg As String = ""
            If TxnID = "" Then msg &= "To update a ReceivePayment record, you have to provide a valid TxnID."
            ' The messages are appended without a separator. When both keys are missing, the
            ' result is the TxnID sentence followed directly by the EditSequence sentence.
            If EditSequence = "" Then msg &= "To update a ReceivePayment record, you have to provide a valid EditSequence."
            Return msg
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_ModRq. ReceivePayment: " & gIDKEYUpdating, gMyName, False)
            NewError("ReceivePayment", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Call CheckBeforeSend_AddRq first. Writes the body of the add request into the shared gXmlBuilder,
    ''' inside the aggregate BuildXmlTableHeaderAddRq opened, in qbXML schema order; empty fields are left
    ''' out. Returns "" on success, else the exception message (the request is then not sent).
    ''' With no applied transactions QuickBooks is asked to apply the payment itself (IsAutoApply).
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        ' Each OpenAggregateOnly below is paired with an EndAggregate in the same branch. The
        ' builder's open aggregate is therefore the same on exit as on entry, unless an exception
        ' cuts a branch short.
        Try
            With gXmlBuilder
                ' CustomerRef is written first. For example, ListID "" and FullName "Acme" produce
                ' a CustomerRef holding only the FullName element "Acme".
                If CustomerRef_ListID <> "" Or CustomerRef_FullName <> "" Then
                    .OpenAggregateOnly("CustomerRef", "", "", "")
                    If CustomerRef_ListID <> "" Then .CreateElement("ListID", CustomerRef_ListID)
                    If CustomerRef_FullName <> "" Then .CreateElement("FullName", CustomerRef_FullName)
                    .EndAggregate("CustomerRef")
                End If
                If ARAccountRef_ListID <> "" Or ARAccountRef_FullName <> "" Then
                    .OpenAggregateOnly("ARAccountRef", "", "", "")
                    If ARAccountRef_ListID <> "" Then .CreateElement("ListID", ARAccountRef_ListID)
                    If ARAccountRef_FullName <> "" Then .CreateElement("FullName", ARAccountRef_FullName)
                    .EndAggregate("ARAccountRef")
                End If
                ' QBFormatDate runs twice, once to test and once to write. With an empty field,
                ' AndAlso skips both calls.
                If TxnDate <> "" AndAlso .QBFormatDate(TxnDate) <> "" Then .CreateElement("TxnDate", .QBFormatDate(TxnDate))
                If RefNumber <> "" Then .CreateElement("RefNumber", RefNumber)
                ' If Decimal.Parse throws here, the elements already appended stay in gXmlBuilder.
                ' Nothing in the Catch removes them.
                If TotalAmount <> "" Then .CreateElement("TotalAmount", .QBFormatDecimalTotal(Decimal.Parse(TotalAmount)))
                ' The preference is read at build time, so the same record can produce different
                ' requests depending on the connected company's setting.
                If Preferences.IsMultiCurrencyOn AndAlso ExchangeRate <> "" Then .CreateElement("ExchangeRate", .QBFormatDecimal(Decimal.Parse(ExchangeRate)))
                If PaymentMethodRef_ListID <> "" Or PaymentMethodRef_FullName <> "" Then
                    .OpenAggregateOnly("PaymentMethodRef", "", "", "")
                    If PaymentMethodRef_ListID <> "" Then .CreateElement("ListID", PaymentMethodRef_ListID)
                    If PaymentMethodRef_FullName <> "" Then .CreateElement("FullName", PaymentMethodRef_FullName)
                    .EndAggregate("PaymentMethodRef")
                End If
                If Memo <> "" Then .CreateElement("Memo", Memo)
                If DepositToAccountRef_ListID <> "" Or DepositToAccountRef_FullName <> "" Then
                    .OpenAggregateOnly("DepositToAccountRef", "", "", "")
                    If DepositToAccountRef_ListID <> "" Then .CreateElement("ListID", DepositToAccountRef_ListID)
                    If DepositToAccountRef_FullName <> "" Then .CreateElement("FullName", DepositToAccountRef_FullName)
                    .EndAggregate("DepositToAccountRef")
                End If
                ' The outer test is the union of the two inner tests (9 input and 14 result
                ' fields), so CreditCardTxnInfo is never opened empty. A new card field must be
                ' added both here and to its inner test. Otherwise it is dropped, or
                ' CreditCardTxnInfo is opened with nothing inside.
                If CCTII_CreditCardNumber <> "" Or CCTII_ExpirationMonth <> "" _
                        Or CCTII_ExpirationYear <> "" Or CCTII_NameOnCard <> "" _
                        Or CCTII_CreditCardAddress <> "" Or CCTII_CreditCardPostalCode <> "" _
                        Or CCTII_CommercialCardCode <> "" Or CCTII_TransactionMode <> "" _
                        Or CCTII_CreditCardTxnType <> "" Or CCTRI_ResultCode <> "" _
                        Or CCTRI_ResultMessage <> "" Or CCTRI_CreditCardTransID <> "" _
                        Or CCTRI_MerchantAccountNumber <> "" Or CCTRI_AuthorizationCode <> "" _
                        Or CCTRI_AVSStreet <> "" Or CCTRI_AVSZip <> "" _
                        Or CCTRI_CardSecurityCodeMatch <> "" Or CCTRI_ReconBatchID <> "" _
                        Or CCTRI_PaymentGroupingCode <> "" Or CCTRI_PaymentStatus <> "" _
                        Or CCTRI_TxnAuthorizationTime <> "" Or CCTRI_TxnAuthorizationStamp <> "" _
                        Or CCTRI_ClientTransID <> "" Then
                    .OpenAggregateOnly("CreditCardTxnInfo", "", "", "")
                    If CCTII_CreditCardNumber <> "" Or CCTII_ExpirationMonth <> "" _
                            Or CCTII_ExpirationYear <> "" Or CCTII_NameOnCard <> "" _
                            Or CCTII_CreditCardAddress <> "" Or CCTII_CreditCardPostalCode <> "" _
                            Or CCTII_CommercialCardCode <> "" Or CCTII_TransactionMode <> "" _
                            Or CCTII_CreditCardTxnType <> "" Then
                        ' For example, with only CCTRI_AuthorizationCode set this block is
                        ' skipped, and CreditCardTxnInfo holds just CreditCardTxnResultInfo with
                        ' AuthorizationCode.
                        .OpenAggregateOnly("CreditCardTxnInputInfo", "", "", "")
                        If CCTII_CreditCardNumber <> "" Then .CreateElement("CreditCardNumber", CCTII_CreditCardNumber)
                        If CCTII_ExpirationMonth <> "" Then .CreateElement("ExpirationMonth", CCTII_ExpirationMonth)
                        If CCTII_ExpirationYear <> "" Then .CreateElement("ExpirationYear", CCTII_ExpirationYear)
                        If CCTII_NameOnCard <> "" Then .CreateElement("NameOnCard", CCTII_NameOnCard)
                        If CCTII_CreditCardAddress <> "" Then .CreateElement("CreditCardAddress", CCTII_CreditCardAddress)
                        If CCTII_CreditCardPostalCode <> "" Then .CreateElement("CreditCardPostalCode", CCTII_CreditCardPostalCode)
                        If CCTII_CommercialCardCode <> "" Then .CreateElement("CommercialCardCode", CCTII_CommercialCardCode)
                        If CCTII_TransactionMode <> "" Then .CreateElement("TransactionMode", CCTII_TransactionMode)
                        If CCTII_CreditCardTxnType <> "" Then .CreateElement("CreditCardTxnType", CCTII_CreditCardTxnType)
                        .EndAggregate("CreditCardTxnInputInfo")
                    End If
                    If CCTRI_ResultCode <> "" Or CCTRI_ResultMessage <> "" _
                            Or CCTRI_CreditCardTransID <> "" Or CCTRI_MerchantAccountNumber <> "" _
                            Or CCTRI_AuthorizationCode <> "" Or CCTRI_AVSStreet <> "" _
                            Or CCTRI_AVSZip <> "" Or CCTRI_CardSecurityCodeMatch <> "" _
                            Or CCTRI_ReconBatchID <> "" Or CCTRI_PaymentGroupingCode <> "" _
                            Or CCTRI_PaymentStatus <> "" Or CCTRI_TxnAuthorizationTime <> "" _
                            Or CCTRI_TxnAuthorizationStamp <> "" Or CCTRI_ClientTransID <> "" Then
                        ' Result info always follows input info inside CreditCardTxnInfo, in the
                        ' same order the two blocks are tested.
                        .OpenAggregateOnly("CreditCardTxnResultInfo", "", "", "")
                        If CCTRI_ResultCode <> "" Then .CreateElement("ResultCode", CCTRI_ResultCode)
                        If CCTRI_ResultMessage <> "" Then .CreateElement("ResultMessage", CCTRI_ResultMessage)
                        If CCTRI_CreditCardTransID <> "" Then .CreateElement("CreditCardTransID", CCTRI_CreditCardTransID)
                        If CCTRI_MerchantAccountNumber <> "" Then .CreateElement("MerchantAccountNumber", CCTRI_MerchantAccountNumber)
                        If CCTRI_AuthorizationCode <> "" Then .CreateElement("AuthorizationCode", CCTRI_AuthorizationCode)
                        If CCTRI_AVSStreet <> "" Then .CreateElement("AVSStreet", CCTRI_AVSStreet)
                        If CCTRI_AVSZip <> "" Then .CreateElement("AVSZip", CCTRI_AVSZip)
                        If CCTRI_CardSecurityCodeMatch <> "" Then .CreateElement("CardSecurityCodeMatch", CCTRI_CardSecurityCodeMatch)
                        If CCTRI_ReconBatchID <> "" Then .CreateElement("ReconBatchID", CCTRI_ReconBatchID)
                        If CCTRI_PaymentGroupingCode <> "" Then .CreateElement("PaymentGroupingCode", CCTRI_PaymentGroupingCode)
                        If CCTRI_PaymentStatus <> "" Then .CreateElement("PaymentStatus", CCTRI_PaymentStatus)
                        If CCTRI_TxnAuthorizationTime <> "" Then .CreateElement("TxnAuthorizationTime", CCTRI_TxnAuthorizationTime)
                        If CCTRI_TxnAuthorizationStamp <> "" Then .CreateElement("TxnAuthorizationStamp", CCTRI_TxnAuthorizationStamp)
                        If CCTRI_ClientTransID <> "" Then .CreateElement("ClientTransID", CCTRI_ClientTransID)
                        .EndAggregate("CreditCardTxnResultInfo")
                    End If
                    .EndAggregate("CreditCardTxnInfo")
                End If
                ' ExternalGUID comes after the card block and before the applied transactions.
                If ExternalGUID <> "" Then .CreateElement("ExternalGUID", ExternalGUID)
                ' Only the count is tested. Any entry in the list suppresses IsAutoApply, whatever
                ' the entries contain.
                If appliedToTxnRetList.Count = 0 Then
                    .CreateElement("IsAutoApply", .QBFormatBoolean(True))
                Else
                    ' Sorting depends on the global gSortRecordsBySeqNum. When it is off, entries
                    ' go out in the order they were added to the list.
                    If gSortRecordsBySeqNum Then SortAppliedToTxnRetBySeqNum()
                    For Each at As AppliedToTxnRet In appliedToTxnRetList
                        ' No value from this call is inspected. Only an exception escaping it
                        ' stops the loop and reaches the Catch below, and entries written before
                        ' that stay in the builder.
                        at.BuildXml_AddRq()
                    Next
                End If
            End With
            Return ""
        Catch ex As Exception
            ' Logged and recorded under gIDKEYUpdating. That holds the key set by the latest
            ' SetDataFromDB call on any instance, not necessarily this payment's TxnID.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_AddRq. ReceivePayment: " & gIDKEYUpdating, gMyName, False)
            NewError("ReceivePayment", "BuildXml_AddRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Same rules as BuildXml_AddRq. The key and EditSequence come first and name the record being
    ''' modified; fields left empty keep their value in QuickBooks.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        ' TxnID and EditSequence are written only when non-empty. CheckBeforeSend_ModRq must pass
        ' first for the request to name a record.
        Try
            With gXmlBuilder
                ' If both keys are empty, nothing identifies the record, because these lines write
                ' no placeholder.
                If TxnID <> "" Then .CreateElement("TxnID", TxnID)
                If EditSequence <> "" Then .CreateElement("EditSequence", EditSequence)
                If CustomerRef_ListID <> "" Or CustomerRef_FullName <> "" Then
                    .OpenAggregateOnly("CustomerRef", "", "", "")
                    If CustomerRef_ListID <> "" Then .CreateElement("ListID", CustomerRef_ListID)
                    If CustomerRef_FullName <> "" Then .CreateElement("FullName", CustomerRef_FullName)
                    .EndAggregate("CustomerRef")
                End If
                If ARAccountRef_ListID <> "" Or ARAccountRef_FullName <> "" Then
                    .OpenAggregateOnly("ARAccountRef", "", "", "")
                    If ARAccountRef_ListID <> "" Then .CreateElement("ListID", ARAccountRef_ListID)
                    If ARAccountRef_FullName <> "" Then .CreateElement("FullName", ARAccountRef_FullName)
                    .EndAggregate("ARAccountRef")
                End If
                ' Date handling matches the add request. A date that cannot be converted is left
                ' out, so under the modify rules the stored date is kept.
                If TxnDate <> "" AndAlso .QBFormatDate(TxnDate) <> "" Then .CreateElement("TxnDate", .QBFormatDate(TxnDate))
                If RefNumber <> "" Then .CreateElement("RefNumber", RefNumber)
                If TotalAmount <> "" Then .CreateElement("TotalAmount", .QBFormatDecimalTotal(Decimal.Parse(TotalAmount)))
                If Preferences.IsMultiCurrencyOn AndAlso ExchangeRate <> "" Then .CreateElement("ExchangeRate", .QBFormatDecimal(Decimal.Parse(ExchangeRate)))
                If PaymentMethodRef_ListID <> "" Or PaymentMethodRef_FullName <> "" Then
                    .OpenAggregateOnly("PaymentMethodRef", "", "", "")
                    If PaymentMethodRef_ListID <> "" Then .CreateElement("ListID", PaymentMethodRef_ListID)
                    If PaymentMethodRef_FullName <> "" Then .CreateElement("FullName", PaymentMethodRef_FullName)
                    .EndAggregate("PaymentMethodRef")
                End If
                If Memo <> "" Then .CreateElement("Memo", Memo)
                If DepositToAccountRef_ListID <> "" Or DepositToAccountRef_FullName <> "" Then
                    .OpenAggregateOnly("DepositToAccountRef", "", "", "")
                    If DepositToAccountRef_ListID <> "" Then .CreateElement("ListID", DepositToAccountRef_ListID)
                    If DepositToAccountRef_FullName <> "" Then .CreateElement("FullName", DepositToAccountRef_FullName)
                    .EndAggregate("DepositToAccountRef")
                End If
                ' Same union rule as in the add builder. The two card-field lists appear in both
                ' builders and must be edited together in all copies.
                If CCTII_CreditCardNumber <> "" Or CCTII_ExpirationMonth <> "" _
                        Or CCTII_ExpirationYear <> "" Or CCTII_NameOnCard <> "" _
                        Or CCTII_CreditCardAddress <> "" Or CCTII_CreditCardPostalCode <> "" _
                        Or CCTII_CommercialCardCode <> "" Or CCTII_TransactionMode <> "" _
                        Or CCTII_CreditCardTxnType <> "" Or CCTRI_ResultCode <> "" _
                        Or CCTRI_ResultMessage <> "" Or CCTRI_CreditCardTransID <> "" _
                        Or CCTRI_MerchantAccountNumber <> "" Or CCTRI_AuthorizationCode <> "" _
                        Or CCTRI_AVSStreet <> "" Or CCTRI_AVSZip <> "" _
                        Or CCTRI_CardSecurityCodeMatch <> "" Or CCTRI_ReconBatchID <> "" _
                        Or CCTRI_PaymentGroupingCode <> "" Or CCTRI_PaymentStatus <> "" _
                        Or CCTRI_TxnAuthorizationTime <> "" Or CCTRI_TxnAuthorizationStamp <> "" _
                        Or CCTRI_ClientTransID <> "" Then
                    .OpenAggregateOnly("CreditCardTxnInfo", "", "", "")
                    If CCTII_CreditCardNumber <> "" Or CCTII_ExpirationMonth <> "" _
                            Or CCTII_ExpirationYear <> "" Or CCTII_NameOnCard <> "" _
                            Or CCTII_CreditCardAddress <> "" Or CCTII_CreditCardPostalCode <> "" _
                            Or CCTII_CommercialCardCode <> "" Or CCTII_TransactionMode <> "" _
                            Or CCTII_CreditCardTxnType <> "" Then
                        .OpenAggregateOnly("CreditCardTxnInputInfo", "", "", "")
                        If CCTII_CreditCardNumber <> "" Then .CreateElement("CreditCardNumber", CCTII_CreditCardNumber)
                        If CCTII_ExpirationMonth <> "" Then .CreateElement("ExpirationMonth", CCTII_ExpirationMonth)
                        If CCTII_ExpirationYear <> "" Then .CreateElement("ExpirationYear", CCTII_ExpirationYear)
                        If CCTII_NameOnCard <> "" Then .CreateElement("NameOnCard", CCTII_NameOnCard)
                        If CCTII_CreditCardAddress <> "" Then .CreateElement("CreditCardAddress", CCTII_CreditCardAddress)
                        If CCTII_CreditCardPostalCode <> "" Then .CreateElement("CreditCardPostalCode", CCTII_CreditCardPostalCode)
                        If CCTII_CommercialCardCode <> "" Then .CreateElement("CommercialCardCode", CCTII_CommercialCardCode)
                        If CCTII_TransactionMode <> "" Then .CreateElement("TransactionMode", CCTII_TransactionMode)
                        If CCTII_CreditCardTxnType <> "" Then .CreateElement("CreditCardTxnType", CCTII_CreditCardTxnType)
                        .EndAggregate("CreditCardTxnInputInfo")
                    End If
                    If CCTRI_ResultCode <> "" Or CCTRI_ResultMessage <> "" _
                            Or CCTRI_CreditCardTransID <> "" Or CCTRI_MerchantAccountNumber <> "" _
                            Or CCTRI_AuthorizationCode <> "" Or CCTRI_AVSStreet <> "" _
                            Or CCTRI_AVSZip <> "" Or CCTRI_CardSecurityCodeMatch <> "" _
                            Or CCTRI_ReconBatchID <> "" Or CCTRI_PaymentGroupingCode <> "" _
                            Or CCTRI_PaymentStatus <> "" Or CCTRI_TxnAuthorizationTime <> "" _
                            Or CCTRI_TxnAuthorizationStamp <> "" Or CCTRI_ClientTransID <> "" Then
                        .OpenAggregateOnly("CreditCardTxnResultInfo", "", "", "")
                        If CCTRI_ResultCode <> "" Then .CreateElement("ResultCode", CCTRI_ResultCode)
                        If CCTRI_ResultMessage <> "" Then .CreateElement("ResultMessage", CCTRI_ResultMessage)
                        If CCTRI_CreditCardTransID <> "" Then .CreateElement("CreditCardTransID", CCTRI_CreditCardTransID)
                        If CCTRI_MerchantAccountNumber <> "" Then .CreateElement("MerchantAccountNumber", CCTRI_MerchantAccountNumber)
                        If CCTRI_AuthorizationCode <> "" Then .CreateElement("AuthorizationCode", CCTRI_AuthorizationCode)
                        If CCTRI_AVSStreet <> "" Then .CreateElement("AVSStreet", CCTRI_AVSStreet)
                        If CCTRI_AVSZip <> "" Then .CreateElement("AVSZip", CCTRI_AVSZip)
                        If CCTRI_CardSecurityCodeMatch <> "" Then .CreateElement("CardSecurityCodeMatch", CCTRI_CardSecurityCodeMatch)
                        If CCTRI_ReconBatchID <> "" Then .CreateElement("ReconBatchID", CCTRI_ReconBatchID)
                        If CCTRI_PaymentGroupingCode <> "" Then .CreateElement("PaymentGroupingCode", CCTRI_PaymentGroupingCode)
                        If CCTRI_PaymentStatus <> "" Then .CreateElement("PaymentStatus", CCTRI_PaymentStatus)
                        If CCTRI_TxnAuthorizationTime <> "" Then .CreateElement("TxnAuthorizationTime", CCTRI_TxnAuthorizationTime)
                        If CCTRI_TxnAuthorizationStamp <> "" Then .CreateElement("TxnAuthorizationStamp", CCTRI_TxnAuthorizationStamp)
                        If CCTRI_ClientTransID <> "" Then .CreateElement("ClientTransID", CCTRI_ClientTransID)
                        .EndAggregate("CreditCardTxnResultInfo")
                    End If
                    .EndAggregate("CreditCardTxnInfo")
                End If
                ' Unlike BuildXml_AddRq there is no IsAutoApply branch. An empty list adds nothing
                ' for applied transactions.
                If gSortRecordsBySeqNum Then SortAppliedToTxnRetBySeqNum()
                For Each at As AppliedToTxnRet In appliedToTxnRetList
                    ' As in the add builder, no value from the child call is inspected; only a
                    ' thrown exception ends the loop.
                    at.BuildXml_ModRq()
                Next
            End With
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. ReceivePayment: " & gIDKEYUpdating, gMyName, False)
            NewError("ReceivePayment", "BuildXml_ModRq", ex.Message, gIDKEYUpdating, Nothing)
            ' The non-empty message marks the build as failed, as in BuildXml_AddRq. Elements
            ' already appended are left in gXmlBuilder.
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' OrderBy is stable, so entries with equal SeqNum (for example -1 on records built in code)
    ''' keep their list order. A failure is logged and the list stays unsorted.
    ''' </summary>
    Private Sub SortAppliedToTxnRetBySeqNum()
        Try
            ' ToList builds a new List and the field is pointed at it. A reference to the old list
            ' held elsewhere keeps the old order and does not see entries added later. For
            ' example, SeqNum values 3, 1, 2 come out as 1, 2, 3.
            appliedToTxnRetList = appliedToTxnRetList.OrderBy(Function(AppliedToTxnRet) AppliedToTxnRet.SeqNum).ToList()
        Catch ex As Exception
            ' A failure here does not reach the calling builder. It is logged, and the build goes
            ' on with the list in its earlier order.
            glog.LogEntry(gError, ex.Message & ". Method: SortAppliedToTxnRetBySeqNum. ReceivePayment: " & gIDKEYUpdating, gMyName, False)
            NewError("ReceivePayment", "SortAppliedToTxnRetBySeqNum", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub

End Class
