''' <summary>
''' One sales receipt line, keyed to its receipt by PARENT_IDKEY and, inside a line group, to the group by
''' GroupPARENT_IDKEY.
''' </summary>
Public Class SalesReceiptLineRet

    ''' <summary>
    ''' Every field starts as "" and both request builders test each one against "", so an empty
    ''' string means the element is left out of the request. SetDataFromDB turns a database null
    ''' into that same empty value. In Visual Basic a Nothing string compares equal to "", so a
    ''' field set to Nothing is skipped in the same way.
    ''' </summary>
    Public TxnLineID As String = ""
    ''' <summary>
    ''' ItemRef_ListID and ItemRef_FullName go out together inside one ItemRef aggregate. The
    ''' aggregate opens if either one is non-empty, and each child element appears only when its own
    ''' field is set, ListID first.
    ''' </summary>
    Public ItemRef_ListID As String = ""
    Public ItemRef_FullName As String = ""
    ''' <summary>
    ''' Both builders send Desc as a Desc element, whichever column it was read from.
    ''' </summary>
    Public Desc As String = ""
    ''' <summary>
    ''' Quantity, Rate, RatePercent and Amount are held as text. They become numbers only inside the
    ''' builders, through Decimal.Parse under the current culture. Text that does not parse
    ''' therefore throws while the request is built, not while the row is read.
    ''' </summary>
    Public Quantity As String = ""
    Public UnitOfMeasure As String = ""
    ''' <summary>
    ''' The OverrideUOMSetRef pair is read from the database but only BuildXml_ModRq writes it.
    ''' BuildXml_AddRq never sends it, even when it is set.
    ''' </summary>
    Public OverrideUOMSetRef_ListID As String = ""
    Public OverrideUOMSetRef_FullName As String = ""
    ''' <summary>
    ''' Rate and RatePercent are independent. When both are non-empty, both elements are written,
    ''' Rate first, and nothing checks one against the other.
    ''' </summary>
    Public Rate As String = ""
    Public RatePercent As String = ""
    Public ClassRef_ListID As String = ""
    Public ClassRef_FullName As String = ""
    Public Amount As String = ""
    ''' <summary>
    ''' TaxAmount is read from the database, but neither builder puts it into a request.
    ''' </summary>
    Public TaxAmount As String = ""
    ''' <summary>
    ''' The inventory site pair and the site location pair are sent only when gQBVersion is above 9
    ''' and Preferences.IsMultiLocationInventoryEnabled is true. Otherwise their values stay on the
    ''' object and are left out of the request.
    ''' </summary>
    Public InvSiteRef_ListID As String = ""
    Public InvSiteRef_FullName As String = ""
    Public InvSiteLocRef_ListID As String = ""
    Public InvSiteLocRef_FullName As String = ""
    ''' <summary>
    ''' SerialNumber and LotNumber are sent as stored text, each only when non-empty, so one line
    ''' can carry both.
    ''' </summary>
    Public SerialNumber As String = ""
    Public LotNumber As String = ""
    ''' <summary>
    ''' ServiceDate keeps the text read from the database. The builders reformat it through
    ''' QBFormatDate and leave the element out when that formatting returns "".
    ''' </summary>
    Public ServiceDate As String = ""
    Public SalesTaxCodeRef_ListID As String = ""
    Public SalesTaxCodeRef_FullName As String = ""
    ''' <summary>
    ''' Other1 and Other2 are sent as plain text elements in both the add request and the modify
    ''' request.
    ''' </summary>
    Public Other1 As String = ""
    Public Other2 As String = ""
    ''' <summary>
    ''' The nine CCTII fields feed the CreditCardTxnInputInfo aggregate of an add request. They are
    ''' sent as stored text, so the month and year are not parsed as numbers here. BuildXml_ModRq
    ''' sends none of them.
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
    ''' The fourteen CCTRI fields feed CreditCardTxnResultInfo, again only in the add request. Each
    ''' is written as stored text when non-empty.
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
    ''' The fifteen custom fields are read from the database, but neither builder writes any of them
    ''' into a request. Only AccessPopulate stores them.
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
    ''' <summary>
    ''' Neither builder writes PARENT_IDKEY or GroupPARENT_IDKEY. AccessPopulate copies them into
    ''' the key columns of the line table when they are non-empty.
    ''' </summary>
    Public PARENT_IDKEY As String = ""
    Public GroupPARENT_IDKEY As String = ""
    ''' <summary>
    ''' -1 means no sequence number.
    ''' </summary>
    Public SeqNum As Integer = -1

    ''' <summary>
    ''' Copies one child row. DBNull becomes "" (SeqNum -1). On a missing column or a bad SeqNum the error
    ''' is logged and the fields already read keep their new values.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        ' dr is typed Object, so every dr("...") lookup and every assignment to a String field is
        ' late bound. The column value is converted to text by Visual Basic's conversion rules.
        ' Fields are read in declaration order, so an exception stops the sequence. The fields
        ' after the failing one keep whatever they held before the call, which on a fresh instance
        ' is "" and -1.
        Try
            ' Each read tests IsDBNull first because converting DBNull to String throws
            ' InvalidCastException. The test keeps a null column from ending the whole read.
            If IsDBNull(dr("TxnLineID")) Then TxnLineID = "" Else TxnLineID = dr("TxnLineID")
            If IsDBNull(dr("ItemRef_ListID")) Then ItemRef_ListID = "" Else ItemRef_ListID = dr("ItemRef_ListID")
            If IsDBNull(dr("ItemRef_FullName")) Then ItemRef_FullName = "" Else ItemRef_FullName = dr("ItemRef_FullName")
            ' MySQL and Oracle tables name the column Description (Desc is a reserved word there);
            ' Access, SQL Server and Azure tables name it Desc.
            Select Case gDatabaseSchema.DbType
                ' The branch depends on the global gDatabaseSchema.DbType, so that setting must
                ' match the connected database. Asking for Description on a table that has only
                ' Desc throws, and every field from Quantity onward stays unread.
                Case Enumerations.DatabaseType.MySQL, Enumerations.DatabaseType.Oracle
                    If IsDBNull(dr("Description")) Then Desc = "" Else Desc = dr("Description")
                Case Else
                    If IsDBNull(dr("Desc")) Then Desc = "" Else Desc = dr("Desc")
            End Select
            If IsDBNull(dr("Quantity")) Then Quantity = "" Else Quantity = dr("Quantity")
            If IsDBNull(dr("UnitOfMeasure")) Then UnitOfMeasure = "" Else UnitOfMeasure = dr("UnitOfMeasure")
            If IsDBNull(dr("OverrideUOMSetRef_ListID")) Then OverrideUOMSetRef_ListID = "" Else OverrideUOMSetRef_ListID = dr("OverrideUOMSetRef_ListID")
            If IsDBNull(dr("OverrideUOMSetRef_FullName")) Then OverrideUOMSetRef_FullName = "" Else OverrideUOMSetRef_FullName = dr("OverrideUOMSetRef_FullName")
            If IsDBNull(dr("Rate")) Then Rate = "" Else Rate = dr("Rate")
            If IsDBNull(dr("RatePercent")) Then RatePercent = "" Else RatePercent = dr("RatePercent")
            If IsDBNull(dr("ClassRef_ListID")) Then ClassRef_ListID = "" Else ClassRef_ListID = dr("ClassRef_ListID")
            If IsDBNull(dr("ClassRef_FullName")) Then ClassRef_FullName = "" Else ClassRef_FullName = dr("ClassRef_FullName")
            If IsDBNull(dr("Amount")) Then Amount = "" Else Amount = dr("Amount")
            If IsDBNull(dr("TaxAmount")) Then TaxAmount = "" Else TaxAmount = dr("TaxAmount")
            If IsDBNull(dr("InvSiteRef_ListID")) Then InvSiteRef_ListID = "" Else InvSiteRef_ListID = dr("InvSiteRef_ListID")
            If IsDBNull(dr("InvSiteRef_FullName")) Then InvSiteRef_FullName = "" Else InvSiteRef_FullName = dr("InvSiteRef_FullName")
            If IsDBNull(dr("InvSiteLocRef_ListID")) Then InvSiteLocRef_ListID = "" Else InvSiteLocRef_ListID = dr("InvSiteLocRef_ListID")
            If IsDBNull(dr("InvSiteLocRef_FullName")) Then InvSiteLocRef_FullName = "" Else InvSiteLocRef_FullName = dr("InvSiteLocRef_FullName")
            If IsDBNull(dr("SerialNumber")) Then SerialNumber = "" Else SerialNumber = dr("SerialNumber")
            If IsDBNull(dr("LotNumber")) Then LotNumber = "" Else LotNumber = dr("LotNumber")
            If IsDBNull(dr("ServiceDate")) Then ServiceDate = "" Else ServiceDate = dr("ServiceDate")
            If IsDBNull(dr("SalesTaxCodeRef_ListID")) Then SalesTaxCodeRef_ListID = "" Else SalesTaxCodeRef_ListID = dr("SalesTaxCodeRef_ListID")
            If IsDBNull(dr("SalesTaxCodeRef_FullName")) Then SalesTaxCodeRef_FullName = "" Else SalesTaxCodeRef_FullName = dr("SalesTaxCodeRef_FullName")
            If IsDBNull(dr("Other1")) Then Other1 = "" Else Other1 = dr("Other1")
            If IsDBNull(dr("Other2")) Then Other2 = "" Else Other2 = dr("Other2")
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
            If IsDBNull(dr("PARENT_IDKEY")) Then PARENT_IDKEY = "" Else PARENT_IDKEY = dr("PARENT_IDKEY")
            If IsDBNull(dr("GroupPARENT_IDKEY")) Then GroupPARENT_IDKEY = "" Else GroupPARENT_IDKEY = dr("GroupPARENT_IDKEY")
            ' SeqNum is read last, so a parse failure here leaves every other field already
            ' filled. The column value is turned into text and passed to Integer.Parse: a stored 3
            ' becomes "3" and then 3. Text that is not a whole number, or that lies outside the
            ' Integer range, throws, and SeqNum keeps its previous value.
            If IsDBNull(dr("SeqNum")) Then SeqNum = -1 Else SeqNum = Integer.Parse(dr("SeqNum"))
        Catch ex As Exception
            ' This log line names the method and class but carries no record key. The two builders
            ' below append gIDKEYUpdating to theirs.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. SalesReceiptLineRet", gMyName, False)
            ' The Sub returns nothing, so a caller learns of a failed read only through this log
            ' entry and the NewError report. Execution goes on with a partly filled object.
            NewError("SalesReceiptLineRet", "SetDataFromDB", ex.Message, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one SalesReceiptLineAdd aggregate into gXmlBuilder while the parent add request is open. Returns ""
    ''' on success, else the exception message, which the parent returns so nothing is sent.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        ' Everything is written into gXmlBuilder, which is shared global state. The line aggregate
        ' nests wherever the builder currently stands, so this must be called while the parent add
        ' aggregate is open and before it is closed.
        Try
            With gXmlBuilder
                ' Each CreateElement appends to the builder, so the order of the blocks below is
                ' the order of the child elements in the request. A new element has to go where
                ' the request schema expects it, not at the end.
                .OpenAggregateOnly("SalesReceiptLineAdd", "", "", "")
                ' Example: with ItemRef_ListID empty and ItemRef_FullName set, the result is an
                ' ItemRef holding only FullName. With both empty there is no ItemRef at all.
                If ItemRef_ListID <> "" Or ItemRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemRef", "", "", "")
                    If ItemRef_ListID <> "" Then .CreateElement("ListID", ItemRef_ListID)
                    If ItemRef_FullName <> "" Then .CreateElement("FullName", ItemRef_FullName)
                    .EndAggregate("ItemRef")
                End If
                If Desc <> "" Then .CreateElement("Desc", Desc)
                ' Decimal.Parse reads the text under the current culture, then QBFormatDecimal
                ' produces the text that is sent. An unparsable quantity throws here, no later
                ' element of this line is written, and the exception message is returned.
                If Quantity <> "" Then .CreateElement("Quantity", .QBFormatDecimal(Decimal.Parse(Quantity)))
                If UnitOfMeasure <> "" Then .CreateElement("UnitOfMeasure", UnitOfMeasure)
                ' Rate goes through QBFormatPrice, unlike Quantity and RatePercent, which use
                ' QBFormatDecimal. The same number can therefore be rendered by two different
                ' formatters depending on the field.
                If Rate <> "" Then .CreateElement("Rate", .QBFormatPrice(Decimal.Parse(Rate)))
                If RatePercent <> "" Then .CreateElement("RatePercent", .QBFormatDecimal(Decimal.Parse(RatePercent)))
                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    .OpenAggregateOnly("ClassRef", "", "", "")
                    If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                    If ClassRef_FullName <> "" Then .CreateElement("FullName", ClassRef_FullName)
                    .EndAggregate("ClassRef")
                End If
                ' Amount is the only field that goes through QBFormatDecimalTotal. It is parsed
                ' under the current culture like the other numbers.
                If Amount <> "" Then .CreateElement("Amount", .QBFormatDecimalTotal(Decimal.Parse(Amount)))
                ' AndAlso short-circuits from left to right, so the preference is not read at all
                ' when gQBVersion is 9 or lower. For example, with gQBVersion 9 a line that has
                ' InvSiteRef_FullName set sends no InventorySiteRef.
                If gQBVersion > 9 AndAlso Preferences.IsMultiLocationInventoryEnabled AndAlso (InvSiteRef_ListID <> "" _
                        Or InvSiteRef_FullName <> "") Then
                    .OpenAggregateOnly("InventorySiteRef", "", "", "")
                    If InvSiteRef_ListID <> "" Then .CreateElement("ListID", InvSiteRef_ListID)
                    If InvSiteRef_FullName <> "" Then .CreateElement("FullName", InvSiteRef_FullName)
                    .EndAggregate("InventorySiteRef")
                End If
                ' The site location has its own test, independent of the site block. A location
                ' can therefore be sent without a site when only the location fields are filled.
                If gQBVersion > 9 AndAlso Preferences.IsMultiLocationInventoryEnabled AndAlso (InvSiteLocRef_ListID <> "" _
                        Or InvSiteLocRef_FullName <> "") Then
                    .OpenAggregateOnly("InventorySiteLocationRef", "", "", "")
                    If InvSiteLocRef_ListID <> "" Then .CreateElement("ListID", InvSiteLocRef_ListID)
                    If InvSiteLocRef_FullName <> "" Then .CreateElement("FullName", InvSiteLocRef_FullName)
                    .EndAggregate("InventorySiteLocationRef")
                End If
                If SerialNumber <> "" Then .CreateElement("SerialNumber", SerialNumber)
                If LotNumber <> "" Then .CreateElement("LotNumber", LotNumber)
                ' QBFormatDate is called twice, once for the test and once for the value. The
                ' ServiceDate element appears only when the formatter returns non-empty text, so
                ' an empty element is never sent.
                If ServiceDate <> "" AndAlso .QBFormatDate(ServiceDate) <> "" Then .CreateElement("ServiceDate", .QBFormatDate(ServiceDate))
                ' SalesTaxCodeRef follows the same rule as ItemRef and ClassRef: the aggregate
                ' opens when either half is set, and each half is written only if present.
                If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesTaxCodeRef", "", "", "")
                    If SalesTaxCodeRef_ListID <> "" Then .CreateElement("ListID", SalesTaxCodeRef_ListID)
                    If SalesTaxCodeRef_FullName <> "" Then .CreateElement("FullName", SalesTaxCodeRef_FullName)
                    .EndAggregate("SalesTaxCodeRef")
                End If
                ' Other1 and Other2 come after the tax code and before the card aggregate, in that
                ' fixed position.
                If Other1 <> "" Then .CreateElement("Other1", Other1)
                If Other2 <> "" Then .CreateElement("Other2", Other2)
                ' The outer test is the OR of all 23 card fields, which is exactly the union of
                ' the two inner tests below. CreditCardTxnInfo is therefore opened only when at
                ' least one inner aggregate will be written, and it is never sent empty. Example:
                ' with only CCTRI_AuthorizationCode set, it holds a result aggregate with one
                ' AuthorizationCode element and no input aggregate.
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
                    ' This test covers only the nine input fields. A line carrying result data
                    ' alone skips the input aggregate entirely.
                    If CCTII_CreditCardNumber <> "" Or CCTII_ExpirationMonth <> "" _
                            Or CCTII_ExpirationYear <> "" Or CCTII_NameOnCard <> "" _
                            Or CCTII_CreditCardAddress <> "" Or CCTII_CreditCardPostalCode <> "" _
                            Or CCTII_CommercialCardCode <> "" Or CCTII_TransactionMode <> "" _
                            Or CCTII_CreditCardTxnType <> "" Then
                        .OpenAggregateOnly("CreditCardTxnInputInfo", "", "", "")
                        ' The card number and the other input values are sent exactly as stored.
                        ' No format, length or range check is made here.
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
                    ' This test covers only the fourteen result fields, mirroring the outer
                    ' condition's second half.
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
                        ' TxnAuthorizationTime is sent as the stored text and does not pass
                        ' through QBFormatDate, unlike ServiceDate.
                        If CCTRI_TxnAuthorizationTime <> "" Then .CreateElement("TxnAuthorizationTime", CCTRI_TxnAuthorizationTime)
                        If CCTRI_TxnAuthorizationStamp <> "" Then .CreateElement("TxnAuthorizationStamp", CCTRI_TxnAuthorizationStamp)
                        If CCTRI_ClientTransID <> "" Then .CreateElement("ClientTransID", CCTRI_ClientTransID)
                        .EndAggregate("CreditCardTxnResultInfo")
                    End If
                    ' The inner aggregates are closed before this outer one, keeping the nesting
                    ' in reverse order of the opens.
                    .EndAggregate("CreditCardTxnInfo")
                End If
                ' Each EndAggregate names the aggregate it closes. This last one closes
                ' SalesReceiptLineAdd, returning the builder to the parent's level.
                .EndAggregate("SalesReceiptLineAdd")
            End With
            ' "" tells the caller the line was written; any other returned text is an error
            ' message.
            Return ""
        Catch ex As Exception
            ' gIDKEYUpdating names the record being built. It is appended to the log text and
            ' passed to NewError so the failure can be traced to one transaction.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_AddRq. SalesReceiptLineRet: " & gIDKEYUpdating, gMyName, False)
            NewError("SalesReceiptLineRet", "BuildXml_AddRq", ex.Message, gIDKEYUpdating, Nothing)
            ' The exception is not rethrown, so the caller must check the returned string to
            ' notice the failure.
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Writes one SalesReceiptLineMod aggregate. TxnLineID "-1" adds the line; a line of the transaction left out of
    ''' the modify is deleted by QuickBooks.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        ' The layout is the same as BuildXml_AddRq, with three differences. TxnLineID is written
        ' first, the OverrideUOMSetRef aggregate sits after UnitOfMeasure, and no credit card
        ' aggregate is written at all.
        Try
            With gXmlBuilder
                .OpenAggregateOnly("SalesReceiptLineMod", "", "", "")
                ' An empty TxnLineID leaves the element out entirely, so the line carries no
                ' identifier in the modify request.
                If TxnLineID <> "" Then .CreateElement("TxnLineID", TxnLineID)
                If ItemRef_ListID <> "" Or ItemRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemRef", "", "", "")
                    If ItemRef_ListID <> "" Then .CreateElement("ListID", ItemRef_ListID)
                    If ItemRef_FullName <> "" Then .CreateElement("FullName", ItemRef_FullName)
                    .EndAggregate("ItemRef")
                End If
                If Desc <> "" Then .CreateElement("Desc", Desc)
                If Quantity <> "" Then .CreateElement("Quantity", .QBFormatDecimal(Decimal.Parse(Quantity)))
                If UnitOfMeasure <> "" Then .CreateElement("UnitOfMeasure", UnitOfMeasure)
                ' OverrideUOMSetRef sits between UnitOfMeasure and Rate and follows the usual
                ' ListID and FullName pair rule. Only this modify builder sends it.
                If OverrideUOMSetRef_ListID <> "" Or OverrideUOMSetRef_FullName <> "" Then
                    .OpenAggregateOnly("OverrideUOMSetRef", "", "", "")
                    If OverrideUOMSetRef_ListID <> "" Then .CreateElement("ListID", OverrideUOMSetRef_ListID)
                    If OverrideUOMSetRef_FullName <> "" Then .CreateElement("FullName", OverrideUOMSetRef_FullName)
                    .EndAggregate("OverrideUOMSetRef")
                End If
                ' Rate, RatePercent and Quantity are parsed and formatted exactly as in the add
                ' request, and fail in the same way on unreadable text.
                If Rate <> "" Then .CreateElement("Rate", .QBFormatPrice(Decimal.Parse(Rate)))
                If RatePercent <> "" Then .CreateElement("RatePercent", .QBFormatDecimal(Decimal.Parse(RatePercent)))
                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    .OpenAggregateOnly("ClassRef", "", "", "")
                    If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                    If ClassRef_FullName <> "" Then .CreateElement("FullName", ClassRef_FullName)
                    .EndAggregate("ClassRef")
                End If
                If Amount <> "" Then .CreateElement("Amount", .QBFormatDecimalTotal(Decimal.Parse(Amount)))
                ' The inventory site gate is the same as in the add request: version above 9, the
                ' preference on, and at least one half of the reference set.
                If gQBVersion > 9 AndAlso Preferences.IsMultiLocationInventoryEnabled AndAlso (InvSiteRef_ListID <> "" _
                        Or InvSiteRef_FullName <> "") Then
                    .OpenAggregateOnly("InventorySiteRef", "", "", "")
                    If InvSiteRef_ListID <> "" Then .CreateElement("ListID", InvSiteRef_ListID)
                    If InvSiteRef_FullName <> "" Then .CreateElement("FullName", InvSiteRef_FullName)
                    .EndAggregate("InventorySiteRef")
                End If
                If gQBVersion > 9 AndAlso Preferences.IsMultiLocationInventoryEnabled AndAlso (InvSiteLocRef_ListID <> "" _
                        Or InvSiteLocRef_FullName <> "") Then
                    .OpenAggregateOnly("InventorySiteLocationRef", "", "", "")
                    If InvSiteLocRef_ListID <> "" Then .CreateElement("ListID", InvSiteLocRef_ListID)
                    If InvSiteLocRef_FullName <> "" Then .CreateElement("FullName", InvSiteLocRef_FullName)
                    .EndAggregate("InventorySiteLocationRef")
                End If
                If SerialNumber <> "" Then .CreateElement("SerialNumber", SerialNumber)
                If LotNumber <> "" Then .CreateElement("LotNumber", LotNumber)
                ' ServiceDate is handled as in the add request, omitted whenever QBFormatDate
                ' returns "".
                If ServiceDate <> "" AndAlso .QBFormatDate(ServiceDate) <> "" Then .CreateElement("ServiceDate", .QBFormatDate(ServiceDate))
                If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesTaxCodeRef", "", "", "")
                    If SalesTaxCodeRef_ListID <> "" Then .CreateElement("ListID", SalesTaxCodeRef_ListID)
                    If SalesTaxCodeRef_FullName <> "" Then .CreateElement("FullName", SalesTaxCodeRef_FullName)
                    .EndAggregate("SalesTaxCodeRef")
                End If
                If Other1 <> "" Then .CreateElement("Other1", Other1)
                ' Other2 is the last element written. Any card fields set on the object are
                ' ignored by this request.
                If Other2 <> "" Then .CreateElement("Other2", Other2)
                ' Closing here returns the builder to the parent modify aggregate, which the
                ' caller must still close.
                .EndAggregate("SalesReceiptLineMod")
            End With
            ' As in the add builder, "" means success and the caller reads any other value as an
            ' error message.
            Return ""
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. SalesReceiptLineRet: " & gIDKEYUpdating, gMyName, False)
            NewError("SalesReceiptLineRet", "BuildXml_ModRq", ex.Message, gIDKEYUpdating, Nothing)
            ' The message is returned instead of rethrown, and the log entry carries
            ' gIDKEYUpdating to name the record.
            Return ex.Message
        End Try
    End Function

End Class
