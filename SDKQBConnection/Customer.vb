''' <summary>
''' One customer or job (a job is a customer with a ParentRef). Every field is a String and "" means
''' not set; the child lists hold the ship-to addresses, additional contacts, contacts and notes.
''' </summary>
Public Class Customer

    ''' <summary>
    ''' Extra contacts for the record. Both builders write them right after AltContact, through each
    ''' entry's own builder. When gSortRecordsBySeqNum is set, the sort inside each build replaces
    ''' this field with a new List, so any other reference to the old list keeps the old order.
    ''' </summary>
    Public additionalContactList As New List(Of AdditionalContact)
    ''' <summary>
    ''' Contact records. Both builders write them right after the additional contacts. The add
    ''' request uses each entry's BuildXml_AddRq and the modify request uses its BuildXml_ModRq.
    ''' Like the other child lists, the field is swapped for a sorted copy during a build when
    ''' gSortRecordsBySeqNum is set.
    ''' </summary>
    Public contactsRetList As New List(Of ContactsRet)
    ''' <summary>
    ''' Note records. Both builders write them directly after the Notes element, in SeqNum order
    ''' when gSortRecordsBySeqNum is set. The add request calls each entry's BuildXml_AddRq and the
    ''' modify request calls its BuildXml_ModRq.
    ''' </summary>
    Public additionalNotesRetList As New List(Of AdditionalNotesRet)
    ''' <summary>
    ''' Extra ship-to addresses. Both builders write them right after the single ShipAddress
    ''' aggregate, using each entry's BuildXml_AddRq. An empty list writes nothing.
    ''' </summary>
    Public shipToAddressRetList As New List(Of ShipToAddressRet)
    ''' <summary>
    ''' Record key. SetDataFromDB also copies it into gIDKEYUpdating, so every log line and NewError
    ''' call of this class names this record. The modify builder writes it first, and
    ''' CheckBeforeSend_ModRq refuses an empty value. The add builder never writes it.
    ''' </summary>
    Public ListID As String = ""
    ''' <summary>
    ''' TimeCreated and TimeModified are filled from the table, but neither builder writes them into
    ''' a request.
    ''' </summary>
    Public TimeCreated As String = ""
    Public TimeModified As String = ""
    ''' <summary>
    ''' Written second in the modify request, just after ListID. CheckBeforeSend_ModRq refuses an
    ''' empty value. The add builder ignores it.
    ''' </summary>
    Public EditSequence As String = ""
    Public Name As String = ""
    ''' <summary>
    ''' Read from the table but never written. The builders send Name and ParentRef instead.
    ''' </summary>
    Public FullName As String = ""
    ''' <summary>
    ''' Kept as text and passed through gXmlBuilder.QBFormatBoolean before it is written. A Boolean
    ''' column arrives here as "True" or "False" because of VB's String conversion in SetDataFromDB.
    ''' </summary>
    Public IsActive As String = ""
    Public ClassRef_ListID As String = ""
    Public ClassRef_FullName As String = ""
    ''' <summary>
    ''' Written as a ParentRef aggregate in both requests when either ListID or FullName is set.
    ''' </summary>
    Public ParentRef_ListID As String = ""
    Public ParentRef_FullName As String = ""
    ''' <summary>
    ''' Filled from the table; neither builder writes it.
    ''' </summary>
    Public Sublevel As String = ""
    Public CompanyName As String = ""
    Public Salutation As String = ""
    Public FirstName As String = ""
    Public MiddleName As String = ""
    Public LastName As String = ""
    Public Suffix As String = ""
    Public PrintAs As String = ""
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
    ''' <summary>
    ''' The single default ship address, written as one ShipAddress aggregate. The entries in
    ''' shipToAddressRetList are separate and are written after it.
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
    Public Phone As String = ""
    Public Mobile As String = ""
    Public Pager As String = ""
    Public AltPhone As String = ""
    Public Fax As String = ""
    Public Email As String = ""
    Public Contact As String = ""
    Public AltContact As String = ""
    Public CustomerTypeRef_ListID As String = ""
    Public CustomerTypeRef_FullName As String = ""
    Public TermsRef_ListID As String = ""
    Public TermsRef_FullName As String = ""
    Public SalesRepRef_ListID As String = ""
    Public SalesRepRef_FullName As String = ""
    ''' <summary>
    ''' Balance and TotalBalance are read from the table but never written by either builder.
    ''' </summary>
    Public Balance As String = ""
    ''' <summary>
    ''' Written only by the add builder, and only when QBFormatDate returns a non-empty value for
    ''' it. The modify builder leaves it out.
    ''' </summary>
    Public OpenBalanceDate As String = ""
    Public TotalBalance As String = ""
    Public SalesTaxCodeRef_ListID As String = ""
    Public SalesTaxCodeRef_FullName As String = ""
    Public ItemSalesTaxRef_ListID As String = ""
    Public ItemSalesTaxRef_FullName As String = ""
    Public SalesTaxCountry As String = ""
    Public ResaleNumber As String = ""
    Public AccountNumber As String = ""
    ''' <summary>
    ''' Stored as text and parsed with Decimal.Parse only while a request is built. So a value such
    ''' as "abc" is accepted by SetDataFromDB and makes BuildXml_AddRq or BuildXml_ModRq return an
    ''' error message instead.
    ''' </summary>
    Public CreditLimit As String = ""
    ''' <summary>
    ''' The builders write this pair under the element name PreferredPaymentMethodRef, not under a
    ''' name matching the field prefix.
    ''' </summary>
    Public PFDPaymentMethodRef_ListID As String = ""
    Public PFDPaymentMethodRef_FullName As String = ""
    ''' <summary>
    ''' CreditCardNumber through CreditCardPostalCode are written together in one CreditCardInfo
    ''' aggregate, opened when at least one of the six is set.
    ''' </summary>
    Public CreditCardNumber As String = ""
    Public ExpirationMonth As String = ""
    Public ExpirationYear As String = ""
    Public NameOnCard As String = ""
    Public CreditCardAddress As String = ""
    Public CreditCardPostalCode As String = ""
    Public JobStatus As String = ""
    ''' <summary>
    ''' The three job dates go through QBFormatDate. A date that it turns into "" is left out of the
    ''' request without an error.
    ''' </summary>
    Public JobStartDate As String = ""
    Public JobProjectedEndDate As String = ""
    Public JobEndDate As String = ""
    Public JobDesc As String = ""
    Public JobTypeRef_ListID As String = ""
    Public JobTypeRef_FullName As String = ""
    Public Notes As String = ""
    Public PriceLevelRef_ListID As String = ""
    Public PriceLevelRef_FullName As String = ""
    ''' <summary>
    ''' Only the add builder writes this. The modify builder skips it.
    ''' </summary>
    Public ExternalGUID As String = ""
    Public TaxRegistrationNumber As String = ""
    Public CurrencyRef_ListID As String = ""
    Public CurrencyRef_FullName As String = ""
    ''' <summary>
    ''' Read from the table but never written. The builders send PreferredDeliveryMethod instead.
    ''' </summary>
    Public DeliveryMethod As String = ""
    Public JobTitle As String = ""
    Public Cc As String = ""
    Public PreferredDeliveryMethod As String = ""
    ''' <summary>
    ''' CustomField1 to CustomField15 are copied from the table, but neither builder in this class
    ''' writes any of them.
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
    ''' Copied from the table and not used by any other member of this class.
    ''' </summary>
    Public UserData As String = ""
    ''' <summary>
    ''' Lowercased by SetDataFromDB. No other member of this class reads it.
    ''' </summary>
    Public Operation As String = ""

    ''' <summary>
    ''' Copies one row of the table. DBNull becomes "", which the XML builders treat as not set. A
    ''' missing column throws: the error is logged and the fields after it keep their earlier values.
    ''' </summary>
    Public Sub SetDataFromDB(ByRef dr As Object)
        ' dr is typed Object, so each dr("...") is a late-bound lookup by column name. Every
        ' non-null value is converted to String by VB's conversion rules on assignment. A Boolean
        ' column becomes "True" or "False", and a number becomes its text in the current culture.
        Try
            ' IsDBNull catches only DBNull. If the lookup returned Nothing instead, the field
            ' would hold Nothing. VB compares Nothing equal to "", so the builders would still
            ' treat it as not set.
            If IsDBNull(dr("ListID")) Then ListID = "" Else ListID = dr("ListID")
            ' Set right after the key, so an error on a later column is logged against this
            ' record.
            gIDKEYUpdating = ListID
            ' Columns are read in declaration order. If one throws, every field from that column
            ' on keeps what it held before this call. On a new object that is "". On an object
            ' being reused, it is the previous row's values, which would then be sent with this
            ' record's key.
            If IsDBNull(dr("TimeCreated")) Then TimeCreated = "" Else TimeCreated = dr("TimeCreated")
            If IsDBNull(dr("TimeModified")) Then TimeModified = "" Else TimeModified = dr("TimeModified")
            If IsDBNull(dr("EditSequence")) Then EditSequence = "" Else EditSequence = dr("EditSequence")
            If IsDBNull(dr("Name")) Then Name = "" Else Name = dr("Name")
            If IsDBNull(dr("FullName")) Then FullName = "" Else FullName = dr("FullName")
            If IsDBNull(dr("IsActive")) Then IsActive = "" Else IsActive = dr("IsActive")
            If IsDBNull(dr("ClassRef_ListID")) Then ClassRef_ListID = "" Else ClassRef_ListID = dr("ClassRef_ListID")
            If IsDBNull(dr("ClassRef_FullName")) Then ClassRef_FullName = "" Else ClassRef_FullName = dr("ClassRef_FullName")
            If IsDBNull(dr("ParentRef_ListID")) Then ParentRef_ListID = "" Else ParentRef_ListID = dr("ParentRef_ListID")
            If IsDBNull(dr("ParentRef_FullName")) Then ParentRef_FullName = "" Else ParentRef_FullName = dr("ParentRef_FullName")
            If IsDBNull(dr("Sublevel")) Then Sublevel = "" Else Sublevel = dr("Sublevel")
            If IsDBNull(dr("CompanyName")) Then CompanyName = "" Else CompanyName = dr("CompanyName")
            If IsDBNull(dr("Salutation")) Then Salutation = "" Else Salutation = dr("Salutation")
            If IsDBNull(dr("FirstName")) Then FirstName = "" Else FirstName = dr("FirstName")
            If IsDBNull(dr("MiddleName")) Then MiddleName = "" Else MiddleName = dr("MiddleName")
            If IsDBNull(dr("LastName")) Then LastName = "" Else LastName = dr("LastName")
            If IsDBNull(dr("Suffix")) Then Suffix = "" Else Suffix = dr("Suffix")
            If IsDBNull(dr("PrintAs")) Then PrintAs = "" Else PrintAs = dr("PrintAs")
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
            If IsDBNull(dr("Phone")) Then Phone = "" Else Phone = dr("Phone")
            If IsDBNull(dr("Mobile")) Then Mobile = "" Else Mobile = dr("Mobile")
            If IsDBNull(dr("Pager")) Then Pager = "" Else Pager = dr("Pager")
            If IsDBNull(dr("AltPhone")) Then AltPhone = "" Else AltPhone = dr("AltPhone")
            If IsDBNull(dr("Fax")) Then Fax = "" Else Fax = dr("Fax")
            If IsDBNull(dr("Email")) Then Email = "" Else Email = dr("Email")
            If IsDBNull(dr("Contact")) Then Contact = "" Else Contact = dr("Contact")
            If IsDBNull(dr("AltContact")) Then AltContact = "" Else AltContact = dr("AltContact")
            If IsDBNull(dr("CustomerTypeRef_ListID")) Then CustomerTypeRef_ListID = "" Else CustomerTypeRef_ListID = dr("CustomerTypeRef_ListID")
            If IsDBNull(dr("CustomerTypeRef_FullName")) Then CustomerTypeRef_FullName = "" Else CustomerTypeRef_FullName = dr("CustomerTypeRef_FullName")
            If IsDBNull(dr("TermsRef_ListID")) Then TermsRef_ListID = "" Else TermsRef_ListID = dr("TermsRef_ListID")
            If IsDBNull(dr("TermsRef_FullName")) Then TermsRef_FullName = "" Else TermsRef_FullName = dr("TermsRef_FullName")
            If IsDBNull(dr("SalesRepRef_ListID")) Then SalesRepRef_ListID = "" Else SalesRepRef_ListID = dr("SalesRepRef_ListID")
            If IsDBNull(dr("SalesRepRef_FullName")) Then SalesRepRef_FullName = "" Else SalesRepRef_FullName = dr("SalesRepRef_FullName")
            If IsDBNull(dr("Balance")) Then Balance = "" Else Balance = dr("Balance")
            If IsDBNull(dr("OpenBalanceDate")) Then OpenBalanceDate = "" Else OpenBalanceDate = dr("OpenBalanceDate")
            If IsDBNull(dr("TotalBalance")) Then TotalBalance = "" Else TotalBalance = dr("TotalBalance")
            If IsDBNull(dr("SalesTaxCodeRef_ListID")) Then SalesTaxCodeRef_ListID = "" Else SalesTaxCodeRef_ListID = dr("SalesTaxCodeRef_ListID")
            If IsDBNull(dr("SalesTaxCodeRef_FullName")) Then SalesTaxCodeRef_FullName = "" Else SalesTaxCodeRef_FullName = dr("SalesTaxCodeRef_FullName")
            If IsDBNull(dr("ItemSalesTaxRef_ListID")) Then ItemSalesTaxRef_ListID = "" Else ItemSalesTaxRef_ListID = dr("ItemSalesTaxRef_ListID")
            If IsDBNull(dr("ItemSalesTaxRef_FullName")) Then ItemSalesTaxRef_FullName = "" Else ItemSalesTaxRef_FullName = dr("ItemSalesTaxRef_FullName")
            If IsDBNull(dr("SalesTaxCountry")) Then SalesTaxCountry = "" Else SalesTaxCountry = dr("SalesTaxCountry")
            If IsDBNull(dr("ResaleNumber")) Then ResaleNumber = "" Else ResaleNumber = dr("ResaleNumber")
            If IsDBNull(dr("AccountNumber")) Then AccountNumber = "" Else AccountNumber = dr("AccountNumber")
            ' Copied as raw text. Whether it is a valid number is only found out when
            ' Decimal.Parse runs during a build.
            If IsDBNull(dr("CreditLimit")) Then CreditLimit = "" Else CreditLimit = dr("CreditLimit")
            If IsDBNull(dr("PFDPaymentMethodRef_ListID")) Then PFDPaymentMethodRef_ListID = "" Else PFDPaymentMethodRef_ListID = dr("PFDPaymentMethodRef_ListID")
            If IsDBNull(dr("PFDPaymentMethodRef_FullName")) Then PFDPaymentMethodRef_FullName = "" Else PFDPaymentMethodRef_FullName = dr("PFDPaymentMethodRef_FullName")
            If IsDBNull(dr("CreditCardNumber")) Then CreditCardNumber = "" Else CreditCardNumber = dr("CreditCardNumber")
            If IsDBNull(dr("ExpirationMonth")) Then ExpirationMonth = "" Else ExpirationMonth = dr("ExpirationMonth")
            If IsDBNull(dr("ExpirationYear")) Then ExpirationYear = "" Else ExpirationYear = dr("ExpirationYear")
            If IsDBNull(dr("NameOnCard")) Then NameOnCard = "" Else NameOnCard = dr("NameOnCard")
            If IsDBNull(dr("CreditCardAddress")) Then CreditCardAddress = "" Else CreditCardAddress = dr("CreditCardAddress")
            If IsDBNull(dr("CreditCardPostalCode")) Then CreditCardPostalCode = "" Else CreditCardPostalCode = dr("CreditCardPostalCode")
            If IsDBNull(dr("JobStatus")) Then JobStatus = "" Else JobStatus = dr("JobStatus")
            If IsDBNull(dr("JobStartDate")) Then JobStartDate = "" Else JobStartDate = dr("JobStartDate")
            If IsDBNull(dr("JobProjectedEndDate")) Then JobProjectedEndDate = "" Else JobProjectedEndDate = dr("JobProjectedEndDate")
            If IsDBNull(dr("JobEndDate")) Then JobEndDate = "" Else JobEndDate = dr("JobEndDate")
            If IsDBNull(dr("JobDesc")) Then JobDesc = "" Else JobDesc = dr("JobDesc")
            If IsDBNull(dr("JobTypeRef_ListID")) Then JobTypeRef_ListID = "" Else JobTypeRef_ListID = dr("JobTypeRef_ListID")
            If IsDBNull(dr("JobTypeRef_FullName")) Then JobTypeRef_FullName = "" Else JobTypeRef_FullName = dr("JobTypeRef_FullName")
            If IsDBNull(dr("Notes")) Then Notes = "" Else Notes = dr("Notes")
            If IsDBNull(dr("PriceLevelRef_ListID")) Then PriceLevelRef_ListID = "" Else PriceLevelRef_ListID = dr("PriceLevelRef_ListID")
            If IsDBNull(dr("PriceLevelRef_FullName")) Then PriceLevelRef_FullName = "" Else PriceLevelRef_FullName = dr("PriceLevelRef_FullName")
            If IsDBNull(dr("ExternalGUID")) Then ExternalGUID = "" Else ExternalGUID = dr("ExternalGUID")
            If IsDBNull(dr("TaxRegistrationNumber")) Then TaxRegistrationNumber = "" Else TaxRegistrationNumber = dr("TaxRegistrationNumber")
            If IsDBNull(dr("CurrencyRef_ListID")) Then CurrencyRef_ListID = "" Else CurrencyRef_ListID = dr("CurrencyRef_ListID")
            If IsDBNull(dr("CurrencyRef_FullName")) Then CurrencyRef_FullName = "" Else CurrencyRef_FullName = dr("CurrencyRef_FullName")
            If IsDBNull(dr("DeliveryMethod")) Then DeliveryMethod = "" Else DeliveryMethod = dr("DeliveryMethod")
            If IsDBNull(dr("JobTitle")) Then JobTitle = "" Else JobTitle = dr("JobTitle")
            If IsDBNull(dr("Cc")) Then Cc = "" Else Cc = dr("Cc")
            If IsDBNull(dr("PreferredDeliveryMethod")) Then PreferredDeliveryMethod = "" Else PreferredDeliveryMethod = dr("PreferredDeliveryMethod")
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
            ' Reached on the first column that fails. If the ListID lookup itself throws,
            ' gIDKEYUpdating still holds whatever key was set before this call. The Sub returns
            ' nothing either way, so the caller cannot see from the call that the row was only
            ' partly copied; the failure shows only in the log and through NewError.
            glog.LogEntry(gError, ex.Message & ". Method: SetDataFromDB. Customer: " & gIDKEYUpdating, gMyName, False)
            NewError("Customer", "SetDataFromDB", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Returns "" when the record can be added, else the messages run together.
    ''' </summary>
    Public Function CheckBeforeSend_AddRq() As String
        ' Only Name is checked. Every other field may stay "" because both builders leave empty
        ' fields out. The caller treats any non-empty result as a refusal.
        Try
            Dim msg As String = ""
            ' Example: a row whose Name column was DBNull gets Name "" from SetDataFromDB. This
            ' message is returned, and the add request is refused before anything is built.
            If Name = "" Then msg &= "To add a Customer record, you need to enter a name."
            Return msg
        Catch ex As Exception
            ' On any exception the exception text itself is returned. A failure here therefore
            ' still reads as a refusal, because the result is not empty.
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_AddRq. Customer: " & gIDKEYUpdating, gMyName, False)
            NewError("Customer", "CheckBeforeSend_AddRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' An update needs the ListID and the current EditSequence; both messages can be returned together.
    ''' </summary>
    Public Function CheckBeforeSend_ModRq() As String
        Try
            Dim msg As String = ""
            ' Both tests run independently. With ListID and EditSequence both "", the two
            ' sentences are appended with no separator between them, giving one string that ends
            ' "...valid ListID.To update a Customer record...".
            If ListID = "" Then msg &= "To update a Customer record, you have to provide a valid ListID."
            If EditSequence = "" Then msg &= "To update a Customer record, you have to provide a valid EditSequence."
            Return msg
        Catch ex As Exception
            glog.LogEntry(gError, ex.Message & ". Method: CheckBeforeSend_ModRq. Customer: " & gIDKEYUpdating, gMyName, False)
            NewError("Customer", "CheckBeforeSend_ModRq", ex.Message, gIDKEYUpdating, Nothing)
            ' Same rule as the add check: the exception text is non-empty, so the caller sees the
            ' record as refused.
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Call CheckBeforeSend_AddRq first. Writes the body of the add request into the shared gXmlBuilder,
    ''' inside the aggregate BuildXmlTableHeaderAddRq opened, in qbXML schema order; empty fields are left
    ''' out. Returns "" on success, else the exception message (the request is then not sent).
    ''' </summary>
    Public Function BuildXml_AddRq() As String
        ' Writes into gXmlBuilder and checks nothing itself. Calling it without
        ' CheckBeforeSend_AddRq can produce a body with no Name. The order of the blocks below is
        ' the element order of the request, so a new element must be inserted at its schema
        ' position, not appended.
        Try
            With gXmlBuilder
                ' Every scalar below uses the same test: an element is written only when the field
                ' is not "". So "" can never be sent to clear a value.
                If Name <> "" Then .CreateElement("Name", Name)
                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                ' Reference pattern used for every ...Ref below. The aggregate opens only when
                ' ListID or FullName is set, so no empty ClassRef is written. Both children are
                ' written when both are set. Example: ClassRef_ListID "" and ClassRef_FullName
                ' "East" give a ClassRef holding only FullName "East".
                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    .OpenAggregateOnly("ClassRef", "", "", "")
                    If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                    If ClassRef_FullName <> "" Then .CreateElement("FullName", ClassRef_FullName)
                    .EndAggregate("ClassRef")
                End If
                ' A set ParentRef places the new record under that parent, which is what makes it
                ' a job.
                If ParentRef_ListID <> "" Or ParentRef_FullName <> "" Then
                    .OpenAggregateOnly("ParentRef", "", "", "")
                    If ParentRef_ListID <> "" Then .CreateElement("ListID", ParentRef_ListID)
                    If ParentRef_FullName <> "" Then .CreateElement("FullName", ParentRef_FullName)
                    .EndAggregate("ParentRef")
                End If
                If CompanyName <> "" Then .CreateElement("CompanyName", CompanyName)
                If Salutation <> "" Then .CreateElement("Salutation", Salutation)
                If FirstName <> "" Then .CreateElement("FirstName", FirstName)
                If MiddleName <> "" Then .CreateElement("MiddleName", MiddleName)
                If LastName <> "" Then .CreateElement("LastName", LastName)
                If Suffix <> "" Then .CreateElement("Suffix", Suffix)
                If JobTitle <> "" Then .CreateElement("JobTitle", JobTitle)
                ' Any one of the ten bill address fields opens the aggregate, and only the set
                ' ones are written inside it. Example: only BillAddress_City "Austin" gives a
                ' BillAddress containing just City "Austin".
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
                ' Same any-field-opens rule as BillAddress, for the single default ship address.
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
                ' The sort runs inside the build and replaces shipToAddressRetList on this object.
                ' A build therefore changes the object's list order. If the sort fails, it is
                ' logged and the entries are written in their existing order.
                If gSortRecordsBySeqNum Then SortShipToAddressRetBySeqNum()
                ' Placed right after ShipAddress so the ship-to entries fall at their schema
                ' position. Each entry writes its own element through its BuildXml_AddRq.
                For Each sa As ShipToAddressRet In shipToAddressRetList
                    sa.BuildXml_AddRq()
                Next
                ' The phone, e-mail and contact name scalars follow the ship-to entries and come
                ' before the contact lists.
                If PrintAs <> "" Then .CreateElement("PrintAs", PrintAs)
                If Phone <> "" Then .CreateElement("Phone", Phone)
                If Mobile <> "" Then .CreateElement("Mobile", Mobile)
                If Pager <> "" Then .CreateElement("Pager", Pager)
                If AltPhone <> "" Then .CreateElement("AltPhone", AltPhone)
                If Fax <> "" Then .CreateElement("Fax", Fax)
                If Email <> "" Then .CreateElement("Email", Email)
                If Cc <> "" Then .CreateElement("Cc", Cc)
                If Contact <> "" Then .CreateElement("Contact", Contact)
                If AltContact <> "" Then .CreateElement("AltContact", AltContact)
                ' Additional contacts go right after AltContact, sorted first when
                ' gSortRecordsBySeqNum is set.
                If gSortRecordsBySeqNum Then SortAdditionalContactBySeqNum()
                For Each ac As AdditionalContact In additionalContactList
                    ac.BuildXml_AddRq()
                Next
                ' The contact records follow the additional contacts, under the same optional
                ' sort.
                If gSortRecordsBySeqNum Then SortContactsRetBySeqNum()
                For Each cr As ContactsRet In contactsRetList
                    cr.BuildXml_AddRq()
                Next
                If CustomerTypeRef_ListID <> "" Or CustomerTypeRef_FullName <> "" Then
                    .OpenAggregateOnly("CustomerTypeRef", "", "", "")
                    If CustomerTypeRef_ListID <> "" Then .CreateElement("ListID", CustomerTypeRef_ListID)
                    If CustomerTypeRef_FullName <> "" Then .CreateElement("FullName", CustomerTypeRef_FullName)
                    .EndAggregate("CustomerTypeRef")
                End If
                If TermsRef_ListID <> "" Or TermsRef_FullName <> "" Then
                    .OpenAggregateOnly("TermsRef", "", "", "")
                    If TermsRef_ListID <> "" Then .CreateElement("ListID", TermsRef_ListID)
                    If TermsRef_FullName <> "" Then .CreateElement("FullName", TermsRef_FullName)
                    .EndAggregate("TermsRef")
                End If
                If SalesRepRef_ListID <> "" Or SalesRepRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesRepRef", "", "", "")
                    If SalesRepRef_ListID <> "" Then .CreateElement("ListID", SalesRepRef_ListID)
                    If SalesRepRef_FullName <> "" Then .CreateElement("FullName", SalesRepRef_FullName)
                    .EndAggregate("SalesRepRef")
                End If
                ' QBFormatDate is called twice: once to test, once to write. When it returns "",
                ' the element is omitted and the build continues, so an unusable date is dropped
                ' silently rather than failing the request.
                If OpenBalanceDate <> "" AndAlso .QBFormatDate(OpenBalanceDate) <> "" Then .CreateElement("OpenBalanceDate", .QBFormatDate(OpenBalanceDate))
                If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesTaxCodeRef", "", "", "")
                    If SalesTaxCodeRef_ListID <> "" Then .CreateElement("ListID", SalesTaxCodeRef_ListID)
                    If SalesTaxCodeRef_FullName <> "" Then .CreateElement("FullName", SalesTaxCodeRef_FullName)
                    .EndAggregate("SalesTaxCodeRef")
                End If
                If ItemSalesTaxRef_ListID <> "" Or ItemSalesTaxRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemSalesTaxRef", "", "", "")
                    If ItemSalesTaxRef_ListID <> "" Then .CreateElement("ListID", ItemSalesTaxRef_ListID)
                    If ItemSalesTaxRef_FullName <> "" Then .CreateElement("FullName", ItemSalesTaxRef_FullName)
                    .EndAggregate("ItemSalesTaxRef")
                End If
                If SalesTaxCountry <> "" Then .CreateElement("SalesTaxCountry", SalesTaxCountry)
                If ResaleNumber <> "" Then .CreateElement("ResaleNumber", ResaleNumber)
                If AccountNumber <> "" Then .CreateElement("AccountNumber", AccountNumber)
                ' Decimal.Parse uses the current culture. In an en-US culture "1,500.00" gives
                ' 1500.00, which QBFormatDecimalTotal then formats. Text such as "abc" throws
                ' FormatException, the Catch returns its message, and nothing in this method
                ' removes the elements already written to gXmlBuilder.
                If CreditLimit <> "" Then .CreateElement("CreditLimit", .QBFormatDecimalTotal(Decimal.Parse(CreditLimit)))
                ' The PFDPaymentMethodRef fields are written under the element name
                ' PreferredPaymentMethodRef.
                If PFDPaymentMethodRef_ListID <> "" Or PFDPaymentMethodRef_FullName <> "" Then
                    .OpenAggregateOnly("PreferredPaymentMethodRef", "", "", "")
                    If PFDPaymentMethodRef_ListID <> "" Then .CreateElement("ListID", PFDPaymentMethodRef_ListID)
                    If PFDPaymentMethodRef_FullName <> "" Then .CreateElement("FullName", PFDPaymentMethodRef_FullName)
                    .EndAggregate("PreferredPaymentMethodRef")
                End If
                ' Any of the six card fields opens CreditCardInfo, and only the set ones are
                ' written inside it.
                If CreditCardNumber <> "" Or ExpirationMonth <> "" Or ExpirationYear <> "" _
                        Or NameOnCard <> "" Or CreditCardAddress <> "" _
                        Or CreditCardPostalCode <> "" Then
                    .OpenAggregateOnly("CreditCardInfo", "", "", "")
                    If CreditCardNumber <> "" Then .CreateElement("CreditCardNumber", CreditCardNumber)
                    If ExpirationMonth <> "" Then .CreateElement("ExpirationMonth", ExpirationMonth)
                    If ExpirationYear <> "" Then .CreateElement("ExpirationYear", ExpirationYear)
                    If NameOnCard <> "" Then .CreateElement("NameOnCard", NameOnCard)
                    If CreditCardAddress <> "" Then .CreateElement("CreditCardAddress", CreditCardAddress)
                    If CreditCardPostalCode <> "" Then .CreateElement("CreditCardPostalCode", CreditCardPostalCode)
                    .EndAggregate("CreditCardInfo")
                End If
                ' JobStatus and JobDesc are written as plain text with no formatting call.
                If JobStatus <> "" Then .CreateElement("JobStatus", JobStatus)
                ' Same twice-called QBFormatDate test as OpenBalanceDate. Each of the three job
                ' dates is dropped on its own when it formats to "".
                If JobStartDate <> "" AndAlso .QBFormatDate(JobStartDate) <> "" Then .CreateElement("JobStartDate", .QBFormatDate(JobStartDate))
                If JobProjectedEndDate <> "" AndAlso .QBFormatDate(JobProjectedEndDate) <> "" Then .CreateElement("JobProjectedEndDate", .QBFormatDate(JobProjectedEndDate))
                If JobEndDate <> "" AndAlso .QBFormatDate(JobEndDate) <> "" Then .CreateElement("JobEndDate", .QBFormatDate(JobEndDate))
                If JobDesc <> "" Then .CreateElement("JobDesc", JobDesc)
                If JobTypeRef_ListID <> "" Or JobTypeRef_FullName <> "" Then
                    .OpenAggregateOnly("JobTypeRef", "", "", "")
                    If JobTypeRef_ListID <> "" Then .CreateElement("ListID", JobTypeRef_ListID)
                    If JobTypeRef_FullName <> "" Then .CreateElement("FullName", JobTypeRef_FullName)
                    .EndAggregate("JobTypeRef")
                End If
                If Notes <> "" Then .CreateElement("Notes", Notes)
                ' Note records follow the Notes element, sorted first when gSortRecordsBySeqNum is
                ' set.
                If gSortRecordsBySeqNum Then SortAdditionalNotesRetBySeqNum()
                For Each an As AdditionalNotesRet In additionalNotesRetList
                    an.BuildXml_AddRq()
                Next
                ' Only PreferredDeliveryMethod is written. The DeliveryMethod field is never used
                ' here.
                If PreferredDeliveryMethod <> "" Then .CreateElement("PreferredDeliveryMethod", PreferredDeliveryMethod)
                If PriceLevelRef_ListID <> "" Or PriceLevelRef_FullName <> "" Then
                    .OpenAggregateOnly("PriceLevelRef", "", "", "")
                    If PriceLevelRef_ListID <> "" Then .CreateElement("ListID", PriceLevelRef_ListID)
                    If PriceLevelRef_FullName <> "" Then .CreateElement("FullName", PriceLevelRef_FullName)
                    .EndAggregate("PriceLevelRef")
                End If
                ' ExternalGUID appears only in this add request. BuildXml_ModRq has no matching
                ' line.
                If ExternalGUID <> "" Then .CreateElement("ExternalGUID", ExternalGUID)
                If TaxRegistrationNumber <> "" Then .CreateElement("TaxRegistrationNumber", TaxRegistrationNumber)
                If CurrencyRef_ListID <> "" Or CurrencyRef_FullName <> "" Then
                    .OpenAggregateOnly("CurrencyRef", "", "", "")
                    If CurrencyRef_ListID <> "" Then .CreateElement("ListID", CurrencyRef_ListID)
                    If CurrencyRef_FullName <> "" Then .CreateElement("FullName", CurrencyRef_FullName)
                    .EndAggregate("CurrencyRef")
                End If
            End With
            ' "" is the success signal. The caller tells success from failure only by whether the
            ' result is empty.
            Return ""
        Catch ex As Exception
            ' Catches any exception raised in the body, for example Decimal.Parse on CreditLimit.
            ' The exception text is both logged and returned.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_AddRq. Customer: " & gIDKEYUpdating, gMyName, False)
            NewError("Customer", "BuildXml_AddRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Same rules as BuildXml_AddRq. The key and EditSequence come first and name the record being
    ''' modified; fields left empty keep their value in QuickBooks.
    ''' </summary>
    Public Function BuildXml_ModRq() As String
        ' Follows BuildXml_AddRq block for block, with three differences. ListID and EditSequence
        ' come first. OpenBalanceDate and ExternalGUID are not written. The contact and note
        ' children are written through their BuildXml_ModRq.
        Try
            With gXmlBuilder
                ' Nothing here stops an empty key. An empty ListID or EditSequence is simply left
                ' out, so CheckBeforeSend_ModRq must be called first.
                If ListID <> "" Then .CreateElement("ListID", ListID)
                If EditSequence <> "" Then .CreateElement("EditSequence", EditSequence)
                ' From here the same not-empty tests as in the add request decide which elements
                ' appear.
                If Name <> "" Then .CreateElement("Name", Name)
                If IsActive <> "" Then .CreateElement("IsActive", .QBFormatBoolean(IsActive))
                If ClassRef_ListID <> "" Or ClassRef_FullName <> "" Then
                    .OpenAggregateOnly("ClassRef", "", "", "")
                    If ClassRef_ListID <> "" Then .CreateElement("ListID", ClassRef_ListID)
                    If ClassRef_FullName <> "" Then .CreateElement("FullName", ClassRef_FullName)
                    .EndAggregate("ClassRef")
                End If
                If ParentRef_ListID <> "" Or ParentRef_FullName <> "" Then
                    .OpenAggregateOnly("ParentRef", "", "", "")
                    If ParentRef_ListID <> "" Then .CreateElement("ListID", ParentRef_ListID)
                    If ParentRef_FullName <> "" Then .CreateElement("FullName", ParentRef_FullName)
                    .EndAggregate("ParentRef")
                End If
                If CompanyName <> "" Then .CreateElement("CompanyName", CompanyName)
                If Salutation <> "" Then .CreateElement("Salutation", Salutation)
                If FirstName <> "" Then .CreateElement("FirstName", FirstName)
                If MiddleName <> "" Then .CreateElement("MiddleName", MiddleName)
                If LastName <> "" Then .CreateElement("LastName", LastName)
                If Suffix <> "" Then .CreateElement("Suffix", Suffix)
                If JobTitle <> "" Then .CreateElement("JobTitle", JobTitle)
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
                ' The ship-to entries are written with their BuildXml_AddRq here as well, at the
                ' same position as in the add request.
                If gSortRecordsBySeqNum Then SortShipToAddressRetBySeqNum()
                For Each sa As ShipToAddressRet In shipToAddressRetList
                    sa.BuildXml_AddRq()
                Next
                If PrintAs <> "" Then .CreateElement("PrintAs", PrintAs)
                If Phone <> "" Then .CreateElement("Phone", Phone)
                If Mobile <> "" Then .CreateElement("Mobile", Mobile)
                If Pager <> "" Then .CreateElement("Pager", Pager)
                If AltPhone <> "" Then .CreateElement("AltPhone", AltPhone)
                If Fax <> "" Then .CreateElement("Fax", Fax)
                If Email <> "" Then .CreateElement("Email", Email)
                If Cc <> "" Then .CreateElement("Cc", Cc)
                If Contact <> "" Then .CreateElement("Contact", Contact)
                If AltContact <> "" Then .CreateElement("AltContact", AltContact)
                ' Additional contacts use their BuildXml_ModRq in this request, after the same
                ' optional SeqNum sort.
                If gSortRecordsBySeqNum Then SortAdditionalContactBySeqNum()
                For Each ac As AdditionalContact In additionalContactList
                    ac.BuildXml_ModRq()
                Next
                ' Contact records also switch to BuildXml_ModRq here.
                If gSortRecordsBySeqNum Then SortContactsRetBySeqNum()
                For Each cr As ContactsRet In contactsRetList
                    cr.BuildXml_ModRq()
                Next
                If CustomerTypeRef_ListID <> "" Or CustomerTypeRef_FullName <> "" Then
                    .OpenAggregateOnly("CustomerTypeRef", "", "", "")
                    If CustomerTypeRef_ListID <> "" Then .CreateElement("ListID", CustomerTypeRef_ListID)
                    If CustomerTypeRef_FullName <> "" Then .CreateElement("FullName", CustomerTypeRef_FullName)
                    .EndAggregate("CustomerTypeRef")
                End If
                If TermsRef_ListID <> "" Or TermsRef_FullName <> "" Then
                    .OpenAggregateOnly("TermsRef", "", "", "")
                    If TermsRef_ListID <> "" Then .CreateElement("ListID", TermsRef_ListID)
                    If TermsRef_FullName <> "" Then .CreateElement("FullName", TermsRef_FullName)
                    .EndAggregate("TermsRef")
                End If
                If SalesRepRef_ListID <> "" Or SalesRepRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesRepRef", "", "", "")
                    If SalesRepRef_ListID <> "" Then .CreateElement("ListID", SalesRepRef_ListID)
                    If SalesRepRef_FullName <> "" Then .CreateElement("FullName", SalesRepRef_FullName)
                    .EndAggregate("SalesRepRef")
                End If
                ' SalesTaxCodeRef follows SalesRepRef directly, because this request writes no
                ' OpenBalanceDate.
                If SalesTaxCodeRef_ListID <> "" Or SalesTaxCodeRef_FullName <> "" Then
                    .OpenAggregateOnly("SalesTaxCodeRef", "", "", "")
                    If SalesTaxCodeRef_ListID <> "" Then .CreateElement("ListID", SalesTaxCodeRef_ListID)
                    If SalesTaxCodeRef_FullName <> "" Then .CreateElement("FullName", SalesTaxCodeRef_FullName)
                    .EndAggregate("SalesTaxCodeRef")
                End If
                If ItemSalesTaxRef_ListID <> "" Or ItemSalesTaxRef_FullName <> "" Then
                    .OpenAggregateOnly("ItemSalesTaxRef", "", "", "")
                    If ItemSalesTaxRef_ListID <> "" Then .CreateElement("ListID", ItemSalesTaxRef_ListID)
                    If ItemSalesTaxRef_FullName <> "" Then .CreateElement("FullName", ItemSalesTaxRef_FullName)
                    .EndAggregate("ItemSalesTaxRef")
                End If
                If SalesTaxCountry <> "" Then .CreateElement("SalesTaxCountry", SalesTaxCountry)
                If ResaleNumber <> "" Then .CreateElement("ResaleNumber", ResaleNumber)
                If AccountNumber <> "" Then .CreateElement("AccountNumber", AccountNumber)
                ' Same Decimal.Parse step as the add request. A non-numeric CreditLimit ends the
                ' build with the exception text as the result.
                If CreditLimit <> "" Then .CreateElement("CreditLimit", .QBFormatDecimalTotal(Decimal.Parse(CreditLimit)))
                If PFDPaymentMethodRef_ListID <> "" Or PFDPaymentMethodRef_FullName <> "" Then
                    .OpenAggregateOnly("PreferredPaymentMethodRef", "", "", "")
                    If PFDPaymentMethodRef_ListID <> "" Then .CreateElement("ListID", PFDPaymentMethodRef_ListID)
                    If PFDPaymentMethodRef_FullName <> "" Then .CreateElement("FullName", PFDPaymentMethodRef_FullName)
                    .EndAggregate("PreferredPaymentMethodRef")
                End If
                If CreditCardNumber <> "" Or ExpirationMonth <> "" Or ExpirationYear <> "" _
                        Or NameOnCard <> "" Or CreditCardAddress <> "" _
                        Or CreditCardPostalCode <> "" Then
                    .OpenAggregateOnly("CreditCardInfo", "", "", "")
                    If CreditCardNumber <> "" Then .CreateElement("CreditCardNumber", CreditCardNumber)
                    If ExpirationMonth <> "" Then .CreateElement("ExpirationMonth", ExpirationMonth)
                    If ExpirationYear <> "" Then .CreateElement("ExpirationYear", ExpirationYear)
                    If NameOnCard <> "" Then .CreateElement("NameOnCard", NameOnCard)
                    If CreditCardAddress <> "" Then .CreateElement("CreditCardAddress", CreditCardAddress)
                    If CreditCardPostalCode <> "" Then .CreateElement("CreditCardPostalCode", CreditCardPostalCode)
                    .EndAggregate("CreditCardInfo")
                End If
                If JobStatus <> "" Then .CreateElement("JobStatus", JobStatus)
                ' Job dates follow the same QBFormatDate rule as in the add request: a date
                ' formatted to "" is skipped without error.
                If JobStartDate <> "" AndAlso .QBFormatDate(JobStartDate) <> "" Then .CreateElement("JobStartDate", .QBFormatDate(JobStartDate))
                If JobProjectedEndDate <> "" AndAlso .QBFormatDate(JobProjectedEndDate) <> "" Then .CreateElement("JobProjectedEndDate", .QBFormatDate(JobProjectedEndDate))
                If JobEndDate <> "" AndAlso .QBFormatDate(JobEndDate) <> "" Then .CreateElement("JobEndDate", .QBFormatDate(JobEndDate))
                If JobDesc <> "" Then .CreateElement("JobDesc", JobDesc)
                If JobTypeRef_ListID <> "" Or JobTypeRef_FullName <> "" Then
                    .OpenAggregateOnly("JobTypeRef", "", "", "")
                    If JobTypeRef_ListID <> "" Then .CreateElement("ListID", JobTypeRef_ListID)
                    If JobTypeRef_FullName <> "" Then .CreateElement("FullName", JobTypeRef_FullName)
                    .EndAggregate("JobTypeRef")
                End If
                If Notes <> "" Then .CreateElement("Notes", Notes)
                ' Note records follow Notes and use their BuildXml_ModRq in this request.
                If gSortRecordsBySeqNum Then SortAdditionalNotesRetBySeqNum()
                For Each an As AdditionalNotesRet In additionalNotesRetList
                    an.BuildXml_ModRq()
                Next
                If PreferredDeliveryMethod <> "" Then .CreateElement("PreferredDeliveryMethod", PreferredDeliveryMethod)
                If PriceLevelRef_ListID <> "" Or PriceLevelRef_FullName <> "" Then
                    .OpenAggregateOnly("PriceLevelRef", "", "", "")
                    If PriceLevelRef_ListID <> "" Then .CreateElement("ListID", PriceLevelRef_ListID)
                    If PriceLevelRef_FullName <> "" Then .CreateElement("FullName", PriceLevelRef_FullName)
                    .EndAggregate("PriceLevelRef")
                End If
                ' TaxRegistrationNumber follows PriceLevelRef directly; ExternalGUID is not
                ' written in this request.
                If TaxRegistrationNumber <> "" Then .CreateElement("TaxRegistrationNumber", TaxRegistrationNumber)
                If CurrencyRef_ListID <> "" Or CurrencyRef_FullName <> "" Then
                    .OpenAggregateOnly("CurrencyRef", "", "", "")
                    If CurrencyRef_ListID <> "" Then .CreateElement("ListID", CurrencyRef_ListID)
                    If CurrencyRef_FullName <> "" Then .CreateElement("FullName", CurrencyRef_FullName)
                    .EndAggregate("CurrencyRef")
                End If
            End With
            ' Returns "" on success, as BuildXml_AddRq does.
            Return ""
        Catch ex As Exception
            ' Same error path as the add builder: the failure is logged, recorded through
            ' NewError, and its text is returned.
            glog.LogEntry(gError, ex.Message & ". Method: BuildXml_ModRq. Customer: " & gIDKEYUpdating, gMyName, False)
            NewError("Customer", "BuildXml_ModRq", ex.Message, gIDKEYUpdating, Nothing)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' OrderBy is stable, so entries with equal SeqNum (for example -1 on records built in code)
    ''' keep their list order. A failure is logged and the list stays unsorted.
    ''' </summary>
    Private Sub SortShipToAddressRetBySeqNum()
        Try
            ' ToList builds a new List and assigns it to the field. Example: entries with SeqNum
            ' 2, 0 and 1 come back ordered 0, 1, 2. An entry that is Nothing makes the lambda
            ' throw NullReferenceException, and the field then stays unchanged.
            shipToAddressRetList = shipToAddressRetList.OrderBy(Function(ShipToAddressRet) ShipToAddressRet.SeqNum).ToList()
        Catch ex As Exception
            ' The Sub returns nothing, so the calling builder goes on and writes the ship-to
            ' entries in their existing order.
            glog.LogEntry(gError, ex.Message & ". Method: SortShipToAddressRetBySeqNum. Customer: " & gIDKEYUpdating, gMyName, False)
            NewError("Customer", "SortShipToAddressRetBySeqNum", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Same stable ascending SeqNum sort as SortShipToAddressRetBySeqNum, applied to
    ''' additionalContactList before either builder writes the additional contacts.
    ''' </summary>
    Private Sub SortAdditionalContactBySeqNum()
        Try
            additionalContactList = additionalContactList.OrderBy(Function(AdditionalContact) AdditionalContact.SeqNum).ToList()
        Catch ex As Exception
            ' A failure is logged and recorded, and the builder then writes the additional
            ' contacts in their existing order.
            glog.LogEntry(gError, ex.Message & ". Method: SortAdditionalContactBySeqNum. Customer: " & gIDKEYUpdating, gMyName, False)
            NewError("Customer", "SortAdditionalContactBySeqNum", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Stable ascending SeqNum sort of contactsRetList, run by both builders before the contact
    ''' records are written. The field is replaced by the sorted copy.
    ''' </summary>
    Private Sub SortContactsRetBySeqNum()
        Try
            contactsRetList = contactsRetList.OrderBy(Function(ContactsRet) ContactsRet.SeqNum).ToList()
        Catch ex As Exception
            ' On failure the list keeps its current order, and the build continues with it.
            glog.LogEntry(gError, ex.Message & ". Method: SortContactsRetBySeqNum. Customer: " & gIDKEYUpdating, gMyName, False)
            NewError("Customer", "SortContactsRetBySeqNum", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Stable ascending SeqNum sort of additionalNotesRetList, run by both builders just before the
    ''' notes are written after the Notes element.
    ''' </summary>
    Private Sub SortAdditionalNotesRetBySeqNum()
        Try
            additionalNotesRetList = additionalNotesRetList.OrderBy(Function(AdditionalNotesRet) AdditionalNotesRet.SeqNum).ToList()
        Catch ex As Exception
            ' On failure the notes keep their current order. The build continues, because this Sub
            ' reports the error only through glog and NewError.
            glog.LogEntry(gError, ex.Message & ". Method: SortAdditionalNotesRetBySeqNum. Customer: " & gIDKEYUpdating, gMyName, False)
            NewError("Customer", "SortAdditionalNotesRetBySeqNum", ex.Message, gIDKEYUpdating, Nothing)
        End Try
    End Sub

End Class
