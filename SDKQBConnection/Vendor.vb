''' <summary>
''' One vendor record with its contacts, notes and prefill accounts. Every field is text and ""
''' means not set, so the builders leave empty fields out.
''' </summary>
Public Class Vendor

    ''' <summary>
    ''' Child contact records written inside the vendor body. The builders walk this list in its
    ''' stored order, after AltContact. An empty list writes nothing, and nothing in this class adds
    ''' to it.
    ''' </summary>
    Public additionalContactList As New List(Of AdditionalContact)
    ''' <summary>
    ''' Written right after the additional contacts, in list order. Each entry runs the same add or
    ''' modify builder that is running for the vendor.
    ''' </summary>
    Public contactsRetList As New List(Of ContactsRet)
    ''' <summary>
    ''' Note entries are written straight after the Notes element and before VendorTypeRef, in list
    ''' order.
    ''' </summary>
    Public AdditionalNotesRetList As New List(Of AdditionalNotesRet)
    ''' <summary>
    ''' Unlike the other lists, this one is not written in insertion order. Both builders sort it
    ''' ascending by SeqNum when they write it. OrderBy returns a new sequence, so the stored list
    ''' keeps its own order.
    ''' </summary>
    Public prefillAccountRetList As New List(Of PrefillAccountRet)
    ''' <summary>
    ''' Key of the stored record. A modify request cannot pass CheckBeforeSend_ModRq without it and
    ''' writes it first. SetDataFromDB also copies it into gIDKEYUpdating, which names the record in
    ''' every error log here.
    ''' </summary>
    Public ListID As String = ""
    ''' <summary>
    ''' Loaded from the row by SetDataFromDB like every other column.
    ''' </summary>
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    ''' <summary>
    ''' Change marker that must travel with ListID on a modify. When it is empty,
    ''' CheckBeforeSend_ModRq fails and no EditSequence element is written.
    ''' </summary>
    Public EditSequence As String = ""
    ''' <summary>
    ''' The only field an add request requires. In a modify it is optional, and leaving it empty
    ''' keeps the stored name.
    ''' </summary>
    Public Name As String = ""
    ''' <summary>
    ''' Flag fields such as this one hold text. QBFormatBoolean turns them into the wire boolean
    ''' when they are written. An empty value leaves the element out entirely; it is not sent as
    ''' false.
    ''' </summary>
    Public IsActive As String = ""
    ''' <summary>
    ''' Each ListID/FullName pair becomes one Ref aggregate. Either half alone is enough for the
    ''' aggregate to be written, holding only that half.
    ''' </summary>
    Public ClassRef_ListID As String = ""
    Public ClassRef_FullName As String = ""
    ''' <summary>
    ''' Flag passed through QBFormatBoolean when written, like IsActive.
    ''' </summary>
    Public IsTaxAgency As String = ""
    ''' <summary>
    ''' Plain text fields like this one are written exactly as held, with no formatting call.
    ''' </summary>
    Public CompanyName As String = ""
    Public Salutation As String = ""
    Public FirstName As String = ""
    Public MiddleName As String = ""
    Public LastName As String = ""
    Public JobTitle As String = ""
    ''' <summary>
    ''' The five address lines, city, state, postal code, country and note form one VendorAddress
    ''' aggregate. It is written when any one of the ten parts is set.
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
    ''' <summary>
    ''' Same ten parts as VendorAddress, written as the ShipAddress aggregate right after it.
    ''' </summary>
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
    ''' The phone, mail and contact fields that follow are written in this order, between
    ''' ShipAddress and the child contact lists.
    ''' </summary>
    Public Phone As String = ""
    Public Mobile As String = ""
    Public Pager As String = ""
    Public AltPhone As String = ""
    Public Fax As String = ""
    Public Email As String = ""
    Public Cc As String = ""
    Public Contact As String = ""
    Public AltContact As String = ""
    ''' <summary>
    ''' Written after the child contact lists, together with AccountNumber and Notes.
    ''' </summary>
    Public NameOnCheck As String = ""
    Public AccountNumber As String = ""
    Public Notes As String = ""
    ''' <summary>
    ''' Type reference pair, written as VendorTypeRef right after the note entries.
    ''' </summary>
    Public VendorTypeRef_ListID As String = ""
    Public VendorTypeRef_FullName As String = ""
    ''' <summary>
    ''' Terms reference pair, written as TermsRef right before CreditLimit.
    ''' </summary>
    Public TermsRef_ListID As String = ""
    Public TermsRef_FullName As String = ""
    ''' <summary>
    ''' Text that must parse with Decimal.Parse under the current culture when it is written. For
    ''' example, "1500.50" becomes a decimal and is formatted by QBFormatDecimal. Text such as
    ''' "none" throws, and the builder then returns the exception message.
    ''' </summary>
    Public CreditLimit As String = ""
    ''' <summary>
    ''' Written as given in both bodies, directly after CreditLimit.
    ''' </summary>
    Public VendorTaxIdent As String = ""
    ''' <summary>
    ''' Flag written through QBFormatBoolean, after VendorTaxIdent in both bodies.
    ''' </summary>
    Public IsVendorEligibleFor1099 As String = ""
    Public Balance As String = ""
    Public BillingRateRef_ListID As String = ""
    Public BillingRateRef_FullName As String = ""
    ''' <summary>
    ''' Written only by BuildXml_AddRq, between BillingRateRef and SalesTaxCodeRef.
    ''' </summary>
    Public ExternalGUID As String = ""
    ''' <summary>
    ''' Sales tax code reference pair, written as SalesTaxCodeRef in both bodies.
    ''' </summary>
    Public SalesTaxCodeRef_ListID As String = ""
    Public SalesTaxCodeRef_FullName As String = ""
    ''' <summary>
    ''' Only the add builder writes this field, and only when QBFormatDate gives a non-empty string
    ''' for it.
    ''' </summary>
    Public OpenBalanceDate As String = ""
    ''' <summary>
    ''' Currency reference pair, written last in both bodies, after the prefill accounts.
    ''' </summary>
    Public CurrencyRef_ListID As String = ""
    Public CurrencyRef_FullName As String = ""
    ''' <summary>
    ''' The sales tax country and the sales tax agency fields that follow are written in this order
    ''' after SalesTaxCodeRef.
    ''' </summary>
    Public SalesTaxCountry As String = ""
    Public IsSalesTaxAgency As String = ""
    Public SalesTaxReturnRef_ListID As String = ""
    Public SalesTaxReturnRef_FullName As String = ""
    ''' <summary>
    ''' Written as given, before ReportingPeriod and the two tax-tracking groups.
    ''' </summary>
    Public TaxRegistrationNumber As String = ""
    Public ReportingPeriod As String = ""
    Public IsTaxTrackedOnPurchases As String = ""
    ''' <summary>
    ''' Account reference written as TaxOnPurchasesAccountRef, directly after the
    ''' IsTaxTrackedOnPurchases flag.
    ''' </summary>
    Public TaxOnPurchasesAccountRef_ListID As String = ""
    Public TaxOnPurchasesAccountRef_FullName As String = ""
    Public IsTaxTrackedOnSales As String = ""
    ''' <summary>
    ''' Account reference written as TaxOnSalesAccountRef, directly after the IsTaxTrackedOnSales
    ''' flag.
    ''' </summary>
    Public TaxOnSalesAccountRef_ListID As String = ""
    Public TaxOnSalesAccountRef_FullName As String = ""
    Public IsTaxOnTax As String = ""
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
    ''' Copies one database row into the fields by column name. The row is late-bound, so any object
    ''' indexable by a column name works, but every column read below must exist or the lookup
    ''' throws. DBNull becomes "". Any other value goes through Visual Basic's implicit conversion
    ''' to String, so a numeric 1500 becomes "1500" and a date becomes text in the current culture's
    ''' format.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        ' One Try covers all columns, so a failure stops at the failing column. Fields before it
        ' already hold the new row's values; fields after it keep whatever they held before the
        ' call.
        Try
            ' Read first because gIDKEYUpdating, set right after it, identifies this record in the
            ' logs of every later failure.
            If IsDBNull(dr("ListID")) Then ListID = "" Else ListID = dr("ListID")
            ' Set straight after the key so that a failure below is logged against this record.
            gIDKEYUpdating = ListID
            If IsDBNull(dr("TimeCreated")) Then TimeCreated = "" Else TimeCreated = dr("TimeCreated")
            If IsDBNull(dr("TimeModified")) Then TimeModified = "" Else TimeModified = dr("TimeModified")
            ' Copied as is, and later written as is by BuildXml_ModRq, so the text must not be
            ' trimmed or reformatted in between.
            If IsDBNull(dr("EditSequence")) Then EditSequence = "" Else EditSequence = dr("EditSequence")
            If IsDBNull(dr("Name")) Then Name = "" Else Name = dr("Name")
            If IsDBNull(dr("IsActive")) Then IsActive = "" Else IsActive = dr("IsActive")
            If IsDBNull(dr("ClassRef_ListID")) Then ClassRef_ListID = "" Else ClassRef_ListID = dr("ClassRef_ListID")
            If IsDBNull(dr("ClassRef_FullName")) Then ClassRef_FullName = "" Else ClassRef_FullName = dr("ClassRef_FullName")
            If IsDBNull(dr("IsTaxAgency")) Then IsTaxAgency = "" Else IsTaxAgency = dr("IsTaxAgency")
            If IsDBNull(dr("CompanyName")) Then CompanyName = "" Else CompanyName = dr("CompanyName")
            If IsDBNull(dr("Salutation")) Then Salutation = "" Else Salutation = dr("Salutation")
            If IsDBNull(dr("FirstName")) Then FirstName = "" Else FirstName = dr("FirstName")
            If IsDBNull(dr("MiddleName")) Then MiddleName = "" Else MiddleName = dr("MiddleName")
            If IsDBNull(dr("LastName")) Then LastName = "" Else LastName = dr("LastName")
            If IsDBNull(dr("JobTitle")) Then JobTitle = "" Else JobTitle = dr("JobTitle")
            ' Each address part is read on its own. For example, a row with only a city yields a
            ' VendorAddress aggregate holding just City.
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
            ' Contact columns are copied with the same DBNull-to-empty rule; an empty value later
            ' means the element is not written.
            If IsDBNull(dr("Phone")) Then Phone = "" Else Phone = dr("Phone")
            If IsDBNull(dr("Mobile")) Then Mobile = "" Else Mobile = dr("Mobile")
            If IsDBNull(dr("Pager")) Then Pager = "" Else Pager = dr("Pager")
            If IsDBNull(dr("AltPhone")) Then AltPhone = "" Else AltPhone = dr("AltPhone")
            If IsDBNull(dr("Fax")) Then Fax = "" Else Fax = dr("Fax")
            If IsDBNull(dr("Email")) Then Email = "" Else Email = dr("Email")
            If IsDBNull(dr("Cc")) Then Cc = "" Else Cc = dr("Cc")
            If IsDBNull(dr("Contact")) Then Contact = "" Else Contact = dr("Contact")
            If IsDBNull(dr("AltContact")) Then AltContact = "" Else AltContact = dr("AltContact")
            If IsDBNull(dr("NameOnCheck")) Then NameOnCheck = "" Else NameOnCheck = dr("NameOnCheck")
            If IsDBNull(dr("AccountNumber")) Then AccountNumber = "" Else AccountNumber = dr("AccountNumber")
            If IsDBNull(dr("Notes")) Then Notes = "" Else Notes = dr("Notes")
            ' Reference columns are read as separate ListID and FullName halves, so either half
            ' alone can form the reference.
            If IsDBNull(dr("VendorTypeRef_ListID")) Then VendorTypeRef_ListID = "" Else VendorTypeRef_ListID = dr("VendorTypeRef_ListID")
            If IsDBNull(dr("VendorTypeRef_FullName")) Then VendorTypeRef_FullName = "" Else VendorTypeRef_FullName = dr("VendorTypeRef_FullName")
            If IsDBNull(dr("TermsRef_ListID")) Then TermsRef_ListID = "" Else TermsRef_ListID = dr("TermsRef_ListID")
            If IsDBNull(dr("TermsRef_FullName")) Then TermsRef_FullName = "" Else TermsRef_FullName = dr("TermsRef_FullName")
            ' A numeric column arrives here as text. Both builders parse it back with
            ' Decimal.Parse, so the text must survive that round trip under the same culture.
            If IsDBNull(dr("CreditLimit")) Then CreditLimit = "" Else CreditLimit = dr("CreditLimit")
            If IsDBNull(dr("VendorTaxIdent")) Then VendorTaxIdent = "" Else VendorTaxIdent = dr("VendorTaxIdent")
            ' A bit column converts to text such as "True". QBFormatBoolean interprets that text
            ' when a body is built.
            If IsDBNull(dr("IsVendorEligibleFor1099")) Then IsVendorEligibleFor1099 = "" Else IsVendorEligibleFor1099 = dr("IsVendorEligibleFor1099")
            If IsDBNull(dr("Balance")) Then Balance = "" Else Balance = dr("Balance")
            If IsDBNull(dr("BillingRateRef_ListID")) Then BillingRateRef_ListID = "" Else BillingRateRef_ListID = dr("BillingRateRef_ListID")
            If IsDBNull(dr("BillingRateRef_FullName")) Then BillingRateRef_FullName = "" Else BillingRateRef_FullName = dr("BillingRateRef_FullName")
            If IsDBNull(dr("ExternalGUID")) Then ExternalGUID = "" Else ExternalGUID = dr("ExternalGUID")
            If IsDBNull(dr("SalesTaxCodeRef_ListID")) Then SalesTaxCodeRef_ListID = "" Else SalesTaxCodeRef_ListID = dr("SalesTaxCodeRef_ListID")
            If IsDBNull(dr("SalesTaxCodeRef_FullName")) Then SalesTaxCodeRef_FullName = "" Else SalesTaxCodeRef_FullName = dr("SalesTaxCodeRef_FullName")
            ' A date column is turned into text here. It is reformatted by QBFormatDate only when
            ' an add body is built.
            If IsDBNull(dr("OpenBalanceDate")) Then OpenBalanceDate = "" Else OpenBalanceDate = dr("OpenBalanceDate")
            If IsDBNull(dr("CurrencyRef_ListID")) Then CurrencyRef_ListID = "" Else CurrencyRef_ListID = dr("CurrencyRef_ListID")
            If IsDBNull(dr("CurrencyRef_FullName")) Then CurrencyRef_FullName = "" Else CurrencyRef_FullName = dr("CurrencyRef_FullName")
            ' Plain text copied unchanged and written as given in both bodies.
            If IsDBNull(dr("SalesTaxCountry")) Then SalesTaxCountry = "" Else SalesTaxCountry = dr("SalesTaxCountry")
            If IsDBNull(dr("IsSalesTaxAgency")) Then IsSalesTaxAgency = "" Else IsSalesTaxAgency = dr("IsSalesTaxAgency")
            If IsDBNull(dr("SalesTaxReturnRef_ListID")) Then SalesTaxReturnRef_ListID = "" Else SalesTaxReturnRef_ListID = dr("SalesTaxReturnRef_ListID")
            If IsDBNull(dr("SalesTaxReturnRef_FullName")) Then SalesTaxReturnRef_FullName = "" Else SalesTaxReturnRef_FullName = dr("SalesTaxReturnRef_FullName")
            If IsDBNull(dr("TaxRegistrationNumber")) Then TaxRegistrationNumber = "" Else TaxRegistrationNumber = dr("TaxRegistrationNumber")
            If IsDBNull(dr("ReportingPeriod")) Then ReportingPeriod = "" Else ReportingPeriod = dr("ReportingPeriod")
            If IsDBNull(dr("IsTaxTrackedOnPurchases")) Then IsTaxTrackedOnPurchases = "" Else IsTaxTrackedOnPurchases = dr("IsTaxTrackedOnPurchases")
            If IsDBNull(dr("TaxOnPurchasesAccountRef_ListID")) Then TaxOnPurchasesAccountRef_ListID = "" Else TaxOnPurchasesAccountRef_ListID = dr("TaxOnPurchasesAccountRef_ListID")
            If IsDBNull(dr("TaxOnPurchasesAccountRef_FullName")) Then TaxOnPurchasesAccountRef_FullName = "" Else TaxOnPurchasesAccountRef_FullName = dr("TaxOnPurchasesAccountRef_FullName")
            If IsDBNull(dr("IsTaxTrackedOnSales")) Then IsTaxTrackedOnSales = "" Else IsTaxTrackedOnSales = dr("IsTaxTrackedOnSales")
            If IsDBNull(dr("TaxOnSalesAccountRef_ListID")) Then TaxOnSalesAccountRef_ListID = "" Else TaxOnSalesAccountRef_ListID = dr("TaxOnSalesAccountRef_ListID")
            If IsDBNull(dr("TaxOnSalesAccountRef_FullName")) Then TaxOnSalesAccountRef_FullName = "" Else TaxOnSalesAccountRef_FullName = dr("TaxOnSalesAccountRef_FullName")
            If IsDBNull(dr("IsTaxOnTax")) Then IsTaxOnTax = "" Else IsTaxOnTax = dr("IsTaxOnTax")
            ' Custom field columns must exist in the row like all others, or the read stops here.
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
            ' The exception is logged and recorded through NewError but not rethrown. The Sub
            ' returns normally, and the caller gets no signal beyond those records.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Vendor: " & gIDKEYUpdating, gMyName, False)
            NewError("Vendor", "SetDataFromDB", ex.Message, gIDKEYUpdating)
        End Try
    End Sub

    ''' <summary>
    ''' Returns "" when the record may be sent, else the failed rules run together with no separator.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        ' Checks only whether Name is set. Formats such as CreditLimit or OpenBalanceDate are not
        ' checked here; bad values fail later, inside the builder.
        Try
            Dim ret As String = ""
            ' Name is the only rule, so a record with every other field empty still passes and
            ' returns "".
            If Name = "" Then ret &= "To add a Vendor record, you need to enter a name."
            Return ret
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. Vendor: " & gIDKEYUpdating, gMyName, False)
            NewError("Vendor", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating)
            ' Returning the message makes the result non-empty, so a caller that tests for ""
            ' treats an exception the same as a failed rule.
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Returns "" when a modify may be sent, else the failed rules run together with no separator.
    ''' With both ListID and EditSequence empty, the result is the two sentences joined end to end.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim ret As String = ""
            ' Only emptiness is tested here; whether the key matches a stored record is not
            ' checked.
            If ListID = "" Then ret &= "To update a Vendor record, you have to provide a valid ListID."
            ' Checked independently of ListID, so both messages can appear in one result.
            If EditSequence = "" Then ret &= "To update a Vendor record, you have to provide a valid EditSequence."
            Return ret
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_ModRq. Vendor: " & gIDKEYUpdating, gMyName, False)
            NewError("Vendor", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating)
            ' As in the add check, the exception text stands for a failed check.
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Call CheckBeforeSend_AddRq first. Writes the add body into the shared gXmlBuilder in qbXML order
    ''' and returns "" on success or the exception text. Only fields that are set are written.
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        ' Appends the add body's elements to the shared gXmlBuilder and opens or closes no element
        ' around them. The caller must have the enclosing request element open before the call and
        ' close it afterwards. The element order follows qbXML, so a new field belongs at its
        ' schema position, not at the end.
        Try
            With gXmlBuilder
                ' Every scalar field follows the same rule: an empty field writes no element,
                ' never an empty one.
                If Name <> "" Then .CreateElement("Name", Name)
                ' QBFormatBoolean receives the stored text, such as "True", and its result becomes
                ' the element value.
                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                ' The aggregate is opened only when at least one half is set, so no empty ClassRef
                ' is sent. With only FullName set, for example, ClassRef holds a FullName and no
                ' ListID.
                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    .OpenAggregateOnly("ClassRef")
                    If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                    If ClassRef_FullName <> "" Then .CreateElement("FullName", ClassRef_FullName)
                    .EndAggregate("ClassRef")
                End If
                If IsTaxAgency <> "" Then .CreateElement("IsTaxAgency", .QBFormatBoolean(IsTaxAgency))
                If CompanyName <> "" Then .CreateElement("CompanyName", CompanyName)
                If Salutation <> "" Then .CreateElement("Salutation", Salutation)
                If FirstName <> "" Then .CreateElement("FirstName", FirstName)
                If MiddleName <> "" Then .CreateElement("MiddleName", MiddleName)
                If LastName <> "" Then .CreateElement("LastName", LastName)
                If JobTitle <> "" Then .CreateElement("JobTitle", JobTitle)
                ' The condition lists all ten parts so that any single one opens the aggregate. A
                ' part added inside the aggregate must also be added to this condition, or it is
                ' dropped whenever it is the only part set.
                If VendorAddress_Addr1 <> "" Or VendorAddress_Addr2 <> "" Or VendorAddress_Addr3 <> "" Or VendorAddress_Addr4 <> "" Or VendorAddress_Addr5 <> "" _
                        Or VendorAddress_City <> "" Or VendorAddress_State <> "" Or VendorAddress_PostalCode <> "" Or VendorAddress_Country <> "" Or VendorAddress_Note <> "" Then
                    ' Opened and closed by name, so each OpenAggregateOnly here pairs with the
                    ' EndAggregate below it.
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
                ' Same ten-part test as VendorAddress, for the ShipAddress aggregate.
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
                ' Contact fields in fixed order; each is written only when set.
                If Phone <> "" Then .CreateElement("Phone", Phone)
                If Mobile <> "" Then .CreateElement("Mobile", Mobile)
                If Pager <> "" Then .CreateElement("Pager", Pager)
                If AltPhone <> "" Then .CreateElement("AltPhone", AltPhone)
                If Fax <> "" Then .CreateElement("Fax", Fax)
                If Email <> "" Then .CreateElement("Email", Email)
                If Cc <> "" Then .CreateElement("Cc", Cc)
                If Contact <> "" Then .CreateElement("Contact", Contact)
                If AltContact <> "" Then .CreateElement("AltContact", AltContact)
                ' Child contacts are written here, after AltContact and before NameOnCheck. Each
                ' child appends to the same gXmlBuilder, so its place in the body is fixed by
                ' where this loop sits.
                For Each child As AdditionalContact In additionalContactList
                    child.BuildXml_AddRq()
                Next
                ' ContactsRet children follow the additional contacts, in list order.
                For Each child As ContactsRet In contactsRetList
                    child.BuildXml_AddRq()
                Next
                If NameOnCheck <> "" Then .CreateElement("NameOnCheck", NameOnCheck)
                If AccountNumber <> "" Then .CreateElement("AccountNumber", AccountNumber)
                If Notes <> "" Then .CreateElement("Notes", Notes)
                ' Note children go directly after Notes and before VendorTypeRef.
                For Each child As AdditionalNotesRet In AdditionalNotesRetList
                    child.BuildXml_AddRq()
                Next
                ' Same one-or-both rule as ClassRef.
                If VendorTypeRef_ListID <> "" Or VendorTypeRef_FullName <> "" Then
                    .OpenAggregateOnly("VendorTypeRef")
                    If VendorTypeRef_ListID <> "" Then .CreateElement("ListID", VendorTypeRef_ListID)
                    If VendorTypeRef_FullName <> "" Then .CreateElement("FullName", VendorTypeRef_FullName)
                    .EndAggregate("VendorTypeRef")
                End If
                If TermsRef_ListID <> "" Or TermsRef_FullName <> "" Then
                    .OpenAggregateOnly("TermsRef")
                    If TermsRef_ListID <> "" Then .CreateElement("ListID", TermsRef_ListID)
                    If TermsRef_FullName <> "" Then .CreateElement("FullName", TermsRef_FullName)
                    .EndAggregate("TermsRef")
                End If
                ' Decimal.Parse throws on text that is not a number in the current culture. That
                ' ends the build through the Catch, with part of the body already written.
                If CreditLimit <> "" Then .CreateElement("CreditLimit", .QBFormatDecimal(Decimal.Parse(CreditLimit)))
                If VendorTaxIdent <> "" Then .CreateElement("VendorTaxIdent", VendorTaxIdent)
                If IsVendorEligibleFor1099 <> "" Then .CreateElement("IsVendorEligibleFor1099", .QBFormatBoolean(IsVendorEligibleFor1099))
                ' QBFormatDate is called twice, once to test and once to write. A value for which
                ' it returns "" is skipped without any error.
                If OpenBalanceDate <> "" Then If .QBFormatDate(OpenBalanceDate) <> "" Then .CreateElement("OpenBalanceDate", .QBFormatDate(OpenBalanceDate))
                ' BillingRateRef sits after OpenBalanceDate and before ExternalGUID.
                If BillingRateRef_ListID <> "" Or BillingRateRef_FullName <> "" Then
                    .OpenAggregateOnly("BillingRateRef")
                    If BillingRateRef_ListID <> "" Then .CreateElement("ListID", BillingRateRef_ListID)
                    If BillingRateRef_FullName <> "" Then .CreateElement("FullName", BillingRateRef_FullName)
                    .EndAggregate("BillingRateRef")
                End If
                If ExternalGUID <> "" Then .CreateElement("ExternalGUID", ExternalGUID)
                ' Sales tax code reference, written when either half is set.
                If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesTaxCodeRef")
                    If SalesTaxCodeRef_ListID <> "" Then .CreateElement("ListID", SalesTaxCodeRef_ListID)
                    If SalesTaxCodeRef_FullName <> "" Then .CreateElement("FullName", SalesTaxCodeRef_FullName)
                    .EndAggregate("SalesTaxCodeRef")
                End If
                If SalesTaxCountry <> "" Then .CreateElement("SalesTaxCountry", SalesTaxCountry)
                ' Flag written through QBFormatBoolean, before the SalesTaxReturnRef aggregate.
                If IsSalesTaxAgency <> "" Then .CreateElement("IsSalesTaxAgency", .QBFormatBoolean(IsSalesTaxAgency))
                If SalesTaxReturnRef_ListID <> "" Or SalesTaxReturnRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesTaxReturnRef")
                    If SalesTaxReturnRef_ListID <> "" Then .CreateElement("ListID", SalesTaxReturnRef_ListID)
                    If SalesTaxReturnRef_FullName <> "" Then .CreateElement("FullName", SalesTaxReturnRef_FullName)
                    .EndAggregate("SalesTaxReturnRef")
                End If
                If TaxRegistrationNumber <> "" Then .CreateElement("TaxRegistrationNumber", TaxRegistrationNumber)
                If ReportingPeriod <> "" Then .CreateElement("ReportingPeriod", ReportingPeriod)
                ' Tax-tracking flag followed by its account reference, the same pairing as used
                ' for sales below.
                If IsTaxTrackedOnPurchases <> "" Then .CreateElement("IsTaxTrackedOnPurchases", .QBFormatBoolean(IsTaxTrackedOnPurchases))
                If TaxOnPurchasesAccountRef_ListID <> "" Or TaxOnPurchasesAccountRef_FullName <> "" Then
                    .OpenAggregateOnly("TaxOnPurchasesAccountRef")
                    If TaxOnPurchasesAccountRef_ListID <> "" Then .CreateElement("ListID", TaxOnPurchasesAccountRef_ListID)
                    If TaxOnPurchasesAccountRef_FullName <> "" Then .CreateElement("FullName", TaxOnPurchasesAccountRef_FullName)
                    .EndAggregate("TaxOnPurchasesAccountRef")
                End If
                ' Flag for sales tax tracking; its account reference follows directly.
                If IsTaxTrackedOnSales <> "" Then .CreateElement("IsTaxTrackedOnSales", .QBFormatBoolean(IsTaxTrackedOnSales))
                If TaxOnSalesAccountRef_ListID <> "" Or TaxOnSalesAccountRef_FullName <> "" Then
                    .OpenAggregateOnly("TaxOnSalesAccountRef")
                    If TaxOnSalesAccountRef_ListID <> "" Then .CreateElement("ListID", TaxOnSalesAccountRef_ListID)
                    If TaxOnSalesAccountRef_FullName <> "" Then .CreateElement("FullName", TaxOnSalesAccountRef_FullName)
                    .EndAggregate("TaxOnSalesAccountRef")
                End If
                ' Last flag before the prefill accounts.
                If IsTaxOnTax <> "" Then .CreateElement("IsTaxOnTax", .QBFormatBoolean(IsTaxOnTax))
                ' Sorted ascending by SeqNum at write time. OrderBy is stable, so entries with
                ' equal SeqNum keep their list order, and entries with SeqNum 2 and then 1 are
                ' written as 1 then 2.
                For Each child As PrefillAccountRet In prefillAccountRetList.OrderBy(Function(l) l.SeqNum)
                    child.BuildXml_AddRq()
                Next
                ' CurrencyRef closes the body, after the prefill accounts.
                If CurrencyRef_ListID <> "" Or CurrencyRef_FullName <> "" Then
                    .OpenAggregateOnly("CurrencyRef")
                    If CurrencyRef_ListID <> "" Then .CreateElement("ListID", CurrencyRef_ListID)
                    If CurrencyRef_FullName <> "" Then .CreateElement("FullName", CurrencyRef_FullName)
                    .EndAggregate("CurrencyRef")
                End If
            End With
            ' "" is the success signal, the same convention the check methods use.
            Return ""
        Catch ex As Exception
            ' Elements written before the failure stay in gXmlBuilder, so after a non-empty return
            ' that content for this record is incomplete.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_AddRq. Vendor: " & gIDKEYUpdating, gMyName, False)
            NewError("Vendor", "BuildXml_AddRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Call CheckBeforeSend_ModRq first. The key and EditSequence come first; an empty field leaves
    ''' that part of the stored record unchanged. Returns "" on success or the exception text.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        ' Appends the modify body to gXmlBuilder with the same guards and order as BuildXml_AddRq,
        ' with ListID and EditSequence in front. Because empty fields are left out, this builder
        ' can set values but cannot clear one.
        Try
            With gXmlBuilder
                ' Guarded only by emptiness; CheckBeforeSend_ModRq is what ensures both are
                ' present.
                If ListID <> "" Then .CreateElement("ListID", ListID)
                If EditSequence <> "" Then .CreateElement("EditSequence", EditSequence)
                If Name <> "" Then .CreateElement("Name", Name)
                ' Flags follow the same QBFormatBoolean rule as in the add body.
                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    .OpenAggregateOnly("ClassRef")
                    If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                    If ClassRef_FullName <> "" Then .CreateElement("FullName", ClassRef_FullName)
                    .EndAggregate("ClassRef")
                End If
                If IsTaxAgency <> "" Then .CreateElement("IsTaxAgency", .QBFormatBoolean(IsTaxAgency))
                If CompanyName <> "" Then .CreateElement("CompanyName", CompanyName)
                If Salutation <> "" Then .CreateElement("Salutation", Salutation)
                If FirstName <> "" Then .CreateElement("FirstName", FirstName)
                If MiddleName <> "" Then .CreateElement("MiddleName", MiddleName)
                If LastName <> "" Then .CreateElement("LastName", LastName)
                If JobTitle <> "" Then .CreateElement("JobTitle", JobTitle)
                If VendorAddress_Addr1 <> "" Or VendorAddress_Addr2 <> "" Or VendorAddress_Addr3 <> "" Or VendorAddress_Addr4 <> "" Or VendorAddress_Addr5 <> "" _
                        Or VendorAddress_City <> "" Or VendorAddress_State <> "" Or VendorAddress_PostalCode <> "" Or VendorAddress_Country <> "" Or VendorAddress_Note <> "" Then
                    ' Address aggregates use the same any-part-set test as the add body.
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
                If Phone <> "" Then .CreateElement("Phone", Phone)
                If Mobile <> "" Then .CreateElement("Mobile", Mobile)
                If Pager <> "" Then .CreateElement("Pager", Pager)
                If AltPhone <> "" Then .CreateElement("AltPhone", AltPhone)
                If Fax <> "" Then .CreateElement("Fax", Fax)
                If Email <> "" Then .CreateElement("Email", Email)
                If Cc <> "" Then .CreateElement("Cc", Cc)
                If Contact <> "" Then .CreateElement("Contact", Contact)
                If AltContact <> "" Then .CreateElement("AltContact", AltContact)
                ' Children build their own modify form here, at the same position as in the add
                ' body.
                For Each child As AdditionalContact In additionalContactList
                    child.BuildXml_ModRq()
                Next
                For Each child As ContactsRet In contactsRetList
                    child.BuildXml_ModRq()
                Next
                ' Written after the child contact lists, as in the add body.
                If NameOnCheck <> "" Then .CreateElement("NameOnCheck", NameOnCheck)
                If AccountNumber <> "" Then .CreateElement("AccountNumber", AccountNumber)
                If Notes <> "" Then .CreateElement("Notes", Notes)
                For Each child As AdditionalNotesRet In AdditionalNotesRetList
                    child.BuildXml_ModRq()
                Next
                ' Reference aggregates keep the add body's one-or-both rule.
                If VendorTypeRef_ListID <> "" Or VendorTypeRef_FullName <> "" Then
                    .OpenAggregateOnly("VendorTypeRef")
                    If VendorTypeRef_ListID <> "" Then .CreateElement("ListID", VendorTypeRef_ListID)
                    If VendorTypeRef_FullName <> "" Then .CreateElement("FullName", VendorTypeRef_FullName)
                    .EndAggregate("VendorTypeRef")
                End If
                If TermsRef_ListID <> "" Or TermsRef_FullName <> "" Then
                    .OpenAggregateOnly("TermsRef")
                    If TermsRef_ListID <> "" Then .CreateElement("ListID", TermsRef_ListID)
                    If TermsRef_FullName <> "" Then .CreateElement("FullName", TermsRef_FullName)
                    .EndAggregate("TermsRef")
                End If
                ' Same parsing rule as the add body: text that does not parse throws, and the
                ' Catch returns its message.
                If CreditLimit <> "" Then .CreateElement("CreditLimit", .QBFormatDecimal(Decimal.Parse(CreditLimit)))
                If VendorTaxIdent <> "" Then .CreateElement("VendorTaxIdent", VendorTaxIdent)
                If IsVendorEligibleFor1099 <> "" Then .CreateElement("IsVendorEligibleFor1099", .QBFormatBoolean(IsVendorEligibleFor1099))
                ' Unlike the add body, this method writes neither OpenBalanceDate nor
                ' ExternalGUID, so values held in those fields have no effect on a modify.
                If BillingRateRef_ListID <> "" Or BillingRateRef_FullName <> "" Then
                    .OpenAggregateOnly("BillingRateRef")
                    If BillingRateRef_ListID <> "" Then .CreateElement("ListID", BillingRateRef_ListID)
                    If BillingRateRef_FullName <> "" Then .CreateElement("FullName", BillingRateRef_FullName)
                    .EndAggregate("BillingRateRef")
                End If
                If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesTaxCodeRef")
                    If SalesTaxCodeRef_ListID <> "" Then .CreateElement("ListID", SalesTaxCodeRef_ListID)
                    If SalesTaxCodeRef_FullName <> "" Then .CreateElement("FullName", SalesTaxCodeRef_FullName)
                    .EndAggregate("SalesTaxCodeRef")
                End If
                ' Sales tax fields follow in the same order as in the add body.
                If SalesTaxCountry <> "" Then .CreateElement("SalesTaxCountry", SalesTaxCountry)
                If IsSalesTaxAgency <> "" Then .CreateElement("IsSalesTaxAgency", .QBFormatBoolean(IsSalesTaxAgency))
                If SalesTaxReturnRef_ListID <> "" Or SalesTaxReturnRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesTaxReturnRef")
                    If SalesTaxReturnRef_ListID <> "" Then .CreateElement("ListID", SalesTaxReturnRef_ListID)
                    If SalesTaxReturnRef_FullName <> "" Then .CreateElement("FullName", SalesTaxReturnRef_FullName)
                    .EndAggregate("SalesTaxReturnRef")
                End If
                If TaxRegistrationNumber <> "" Then .CreateElement("TaxRegistrationNumber", TaxRegistrationNumber)
                If ReportingPeriod <> "" Then .CreateElement("ReportingPeriod", ReportingPeriod)
                If IsTaxTrackedOnPurchases <> "" Then .CreateElement("IsTaxTrackedOnPurchases", .QBFormatBoolean(IsTaxTrackedOnPurchases))
                If TaxOnPurchasesAccountRef_ListID <> "" Or TaxOnPurchasesAccountRef_FullName <> "" Then
                    .OpenAggregateOnly("TaxOnPurchasesAccountRef")
                    If TaxOnPurchasesAccountRef_ListID <> "" Then .CreateElement("ListID", TaxOnPurchasesAccountRef_ListID)
                    If TaxOnPurchasesAccountRef_FullName <> "" Then .CreateElement("FullName", TaxOnPurchasesAccountRef_FullName)
                    .EndAggregate("TaxOnPurchasesAccountRef")
                End If
                If IsTaxTrackedOnSales <> "" Then .CreateElement("IsTaxTrackedOnSales", .QBFormatBoolean(IsTaxTrackedOnSales))
                If TaxOnSalesAccountRef_ListID <> "" Or TaxOnSalesAccountRef_FullName <> "" Then
                    .OpenAggregateOnly("TaxOnSalesAccountRef")
                    If TaxOnSalesAccountRef_ListID <> "" Then .CreateElement("ListID", TaxOnSalesAccountRef_ListID)
                    If TaxOnSalesAccountRef_FullName <> "" Then .CreateElement("FullName", TaxOnSalesAccountRef_FullName)
                    .EndAggregate("TaxOnSalesAccountRef")
                End If
                ' Last flag before the prefill accounts, as in the add body.
                If IsTaxOnTax <> "" Then .CreateElement("IsTaxOnTax", .QBFormatBoolean(IsTaxOnTax))
                ' A prefill account reference has the same form in a modify request.
                For Each child As PrefillAccountRet In prefillAccountRetList.OrderBy(Function(l) l.SeqNum)
                    child.BuildXml_AddRq()
                Next
                ' CurrencyRef again closes the body.
                If CurrencyRef_ListID <> "" Or CurrencyRef_FullName <> "" Then
                    .OpenAggregateOnly("CurrencyRef")
                    If CurrencyRef_ListID <> "" Then .CreateElement("ListID", CurrencyRef_ListID)
                    If CurrencyRef_FullName <> "" Then .CreateElement("FullName", CurrencyRef_FullName)
                    .EndAggregate("CurrencyRef")
                End If
            End With
            ' "" signals success, as in BuildXml_AddRq.
            Return ""
        Catch ex As Exception
            ' On failure the partial modify body stays in gXmlBuilder, as in the add builder.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. Vendor: " & gIDKEYUpdating, gMyName, False)
            NewError("Vendor", "BuildXml_ModRq", ex.Message, gIDKEYUpdating)
            Return ex.Message
        End Try
    End Function

End Class
