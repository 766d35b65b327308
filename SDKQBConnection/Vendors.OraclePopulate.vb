Imports System.Data.SqlClient
Imports Oracle.ManagedDataAccess.Client
Imports MySql.Data.MySqlClient

Partial Public Class Vendors
    ''' <summary>
    ''' Writes each vendor in the list to the Oracle vendor table, updating the row whose ListID
    ''' already exists and inserting it otherwise. When gSupportSubTablesPopulate is set, it then
    ''' replaces the child rows of four related tables. Each vendor and each vendor's child set sits
    ''' in its own Try, so one failure is logged and the loop moves on. Cancellation returns at
    ''' once, and rows already written stay written.
    ''' </summary>
    Private Sub OraclePopulate(ByVal _vendorList As List(Of Vendor))
        ' strSQL only ever holds the text of a COUNT lookup. The UPDATE and INSERT statements are
        ' assembled in strI1 instead, so the text written to the log after a failure is never the
        ' lookup text.
        Dim strSQL As String = ""
        ' strI1 is declared once at method level, so it outlives each Try and is still readable in
        ' every Catch. It holds the statement in progress for the vendor rows and then for each
        ' child row in the four passes below, and those Catch blocks log it.
        Dim strI1 As String = ""
        ' strI2 is used only by the INSERT statements, where it collects the column list. The
        ' UPDATE branch never touches it and writes its SET list straight into strI1.
        Dim strI2 As String = ""
        ' strI3 collects the placeholder list, which must match strI2 entry for entry. For an
        ' insert of ListID and Name it ends as ":ListID,:Name", beside "ListID,Name" in strI2.
        Dim strI3 As String = ""
        ' Declared as Object because it takes the raw ExecuteScalar result of the COUNT query. The
        ' comparison below is therefore late-bound on whatever numeric type the provider returns.
        Dim idblCount As Object = 0

        ' A Nothing list makes this For Each throw before any Try is entered, so that exception
        ' reaches the caller. An empty list writes nothing here and also gives each child pass
        ' below nothing to walk.
        For Each vendor As Vendor In _vendorList
            ' The Try covers the lookup, every value conversion and the write for one vendor. An
            ' exception from any of them ends only this vendor's main row, and the loop goes on to
            ' the next vendor.
            Try
                ' Cancellation is checked only at the start of each vendor, never in the middle of
                ' building or running a statement. A vendor whose statement has started is always
                ' finished or failed before the flag is seen.
                If gCancel Then
                    ' CancelEvent is raised from inside the Try, just before leaving, so listeners
                    ' hear of the cancel once.
                    RaiseEvent CancelEvent()
                    ' Return leaves the whole Sub, not just the loop. None of the child-table
                    ' passes below runs for any vendor once a cancel is seen here.
                    Return
                End If
                ' The counter is raised before the write is attempted, so RecordEvent counts
                ' vendors that fail as well as those written.
                gRecordSent += 1
                ' Cleared for each vendor so the error log below never shows the previous vendor's
                ' statement. If the failure happens before any SQL is built, the logged statement
                ' text is empty.
                strI1 = ""
                ' Every vendor raises the same status text, so listeners can follow progress only
                ' through the RecordEvent that follows.
                RaiseEvent StatusEvent("Sending to database: Vendor")
                ' gRecordSent is not reset in this method. Starting from 0 with three vendors,
                ' RecordEvent reports 1, 2 and 3 against whatever gtotalRecord holds.
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' The ListID lookup runs only when gSupportUserDataField is True, gAppendData is
                ' empty or a refresh is writing. Its count decides between the UPDATE branch and the INSERT branch.
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    ' ListID is passed as a bind parameter rather than concatenated, so quotes or
                    ' other characters in the identifier cannot change the statement.
                    strSQL = "SELECT COUNT(*) FROM vendor WHERE ListID = :ListID"
                    ' The lookup command gets oConnOracle and its text in the constructor. The
                    ' update and insert commands below are built empty and get both only at the
                    ' end.
                    commandOracle = New OracleCommand(strSQL, oConnOracle)
                    ' The value bound is vendor.ListID exactly as the vendor holds it. Nothing
                    ' checks it for emptiness before the lookup runs.
                    commandOracle.Parameters.Add(New OracleParameter("ListID", vendor.ListID))
                    ' ExecuteScalar returns the first column of the first row, here the single
                    ' COUNT value, as an Object.
                    idblCount = commandOracle.ExecuteScalar
                    ' The lookup command is disposed at once because commandOracle is about to be
                    ' replaced by the update or insert command.
                    commandOracle.Dispose()
                End If
                ' Any count above zero takes the UPDATE path, so several rows sharing one ListID
                ' would all be updated by the single WHERE ListID statement below.
                If idblCount > 0 Then
                    ' The SET list is built only from fields that are not empty strings. Columns
                    ' whose value is empty in the source are left as they are in the row, not
                    ' blanked. For example, a vendor carrying only TimeCreated and Name produces
                    ' "UPDATE vendor Set TimeCreated =:TimeCreated,Name=:Name,LSData=:LSData WHERE
                    ' ListID=:ListID".
                    strI1 = "UPDATE vendor Set "
                    ' The command starts with no connection and no text. Both are assigned only
                    ' after every clause has been appended and strI1 is complete.
                    commandOracle = New OracleCommand
                    ' OracleCommand binds parameters by position unless BindByName is set, and it
                    ' is not set here. Each Parameters.Add must therefore happen in the same order
                    ' as its placeholder is appended to strI1. Every block below adds the
                    ' parameter and its clause together, and new columns must keep that pairing.
                    With commandOracle
                        ' A freshly created command has no parameters. The Clear only ensures the
                        ' list starts empty before the first positional Add.
                        .Parameters.Clear()
                        ' TimeCreated is the only SET clause written without a leading comma. When
                        ' it is empty, the next clause arrives as "Set ,Column", and the Replace
                        ' after the WHERE clause turns that back into "Set Column".
                        If vendor.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture and throws
                            ' FormatException on text it cannot read. The Catch then logs the
                            ' vendor and no row is written for it.
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(vendor.TimeCreated)))
                            strI1 = strI1 & "TimeCreated =:TimeCreated"
                        End If

                        ' Every clause after the first carries its own leading comma, so new
                        ' clauses must keep the ",Column=:Column" form.
                        If vendor.TimeModified <> "" Then
                            ' TimeModified is parsed with the current culture, like TimeCreated.
                            ' With TimeCreated empty and TimeModified present, strI1 briefly reads
                            ' "UPDATE vendor Set ,TimeModified=:TimeModified", and TimeModified
                            ' becomes the first bound parameter.
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(vendor.TimeModified)))
                            strI1 = strI1 & ",TimeModified=:TimeModified"
                        End If

                        If vendor.EditSequence <> "" Then
                            ' EditSequence is bound as the text received. It is not parsed,
                            ' compared or checked against the stored value here.
                            .Parameters.Add(New OracleParameter("EditSequence", vendor.EditSequence))
                            strI1 = strI1 & ",EditSequence=:EditSequence"
                        End If

                        If vendor.Name <> "" Then
                            ' An empty or Nothing Name skips this clause, so the stored Name stays
                            ' in the row instead of being cleared. VB compares a Nothing string as
                            ' equal to "", so Nothing and empty behave alike in every test of this
                            ' kind.
                            .Parameters.Add(New OracleParameter("Name", vendor.Name))
                            strI1 = strI1 & ",Name=:Name"
                        End If

                        If vendor.IsActive <> "" Then
                            ' IsActive is bound as the string the vendor holds, with no conversion
                            ' to a Boolean, so the column receives that text unchanged.
                            .Parameters.Add(New OracleParameter("IsActive", vendor.IsActive))
                            strI1 = strI1 & ",IsActive=:IsActive"
                        End If

                        If vendor.ClassRef_ListID <> "" Then
                            ' ClassRef_ListID and ClassRef_FullName are tested separately. A
                            ' vendor that carries only the ListID updates that column and leaves
                            ' the stored FullName as it was.
                            .Parameters.Add(New OracleParameter("ClassRef_ListID", vendor.ClassRef_ListID))
                            strI1 = strI1 & ",ClassRef_ListID=:ClassRef_ListID"
                        End If

                        If vendor.ClassRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_FullName", vendor.ClassRef_FullName))
                            strI1 = strI1 & ",ClassRef_FullName=:ClassRef_FullName"
                        End If

                        If vendor.IsTaxAgency <> "" Then
                            ' IsTaxAgency, like the other flag fields in this list, is passed
                            ' through as text rather than as a Boolean.
                            .Parameters.Add(New OracleParameter("IsTaxAgency", vendor.IsTaxAgency))
                            strI1 = strI1 & ",IsTaxAgency=:IsTaxAgency"
                        End If

                        If vendor.CompanyName <> "" Then
                            ' CompanyName and the name parts after it are each an independent
                            ' clause. Every non-empty value adds exactly one parameter and one
                            ' clause, in that order.
                            .Parameters.Add(New OracleParameter("CompanyName", vendor.CompanyName))
                            strI1 = strI1 & ",CompanyName=:CompanyName"
                        End If

                        If vendor.Salutation <> "" Then
                            .Parameters.Add(New OracleParameter("Salutation", vendor.Salutation))
                            strI1 = strI1 & ",Salutation=:Salutation"
                        End If

                        If vendor.FirstName <> "" Then
                            .Parameters.Add(New OracleParameter("FirstName", vendor.FirstName))
                            strI1 = strI1 & ",FirstName=:FirstName"
                        End If

                        If vendor.MiddleName <> "" Then
                            .Parameters.Add(New OracleParameter("MiddleName", vendor.MiddleName))
                            strI1 = strI1 & ",MiddleName=:MiddleName"
                        End If

                        If vendor.LastName <> "" Then
                            .Parameters.Add(New OracleParameter("LastName", vendor.LastName))
                            strI1 = strI1 & ",LastName=:LastName"
                        End If

                        If vendor.JobTitle <> "" Then
                            .Parameters.Add(New OracleParameter("JobTitle", vendor.JobTitle))
                            strI1 = strI1 & ",JobTitle=:JobTitle"
                        End If

                        If vendor.VendorAddress_Addr1 <> "" Then
                            ' Address lines are tested one at a time. If an address shrinks from
                            ' three lines to two, Addr3 arrives empty and is skipped, so the
                            ' stored third line remains in the row.
                            .Parameters.Add(New OracleParameter("VendorAddress_Addr1", vendor.VendorAddress_Addr1))
                            strI1 = strI1 & ",VendorAddress_Addr1=:VendorAddress_Addr1"
                        End If

                        If vendor.VendorAddress_Addr2 <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_Addr2", vendor.VendorAddress_Addr2))
                            strI1 = strI1 & ",VendorAddress_Addr2=:VendorAddress_Addr2"
                        End If

                        If vendor.VendorAddress_Addr3 <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_Addr3", vendor.VendorAddress_Addr3))
                            strI1 = strI1 & ",VendorAddress_Addr3=:VendorAddress_Addr3"
                        End If

                        If vendor.VendorAddress_Addr4 > "" Then
                            ' The > test lets through exactly the strings that <> lets through in
                            ' the other blocks. Every non-empty string sorts after the empty one,
                            ' and a Nothing value compares as empty.
                            .Parameters.Add(New OracleParameter("VendorAddress_Addr4", vendor.VendorAddress_Addr4))
                            strI1 = strI1 & ",VendorAddress_Addr4=:VendorAddress_Addr4"
                        End If

                        If vendor.VendorAddress_Addr5 <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_Addr5", vendor.VendorAddress_Addr5))
                            strI1 = strI1 & ",VendorAddress_Addr5=:VendorAddress_Addr5"
                        End If

                        If vendor.VendorAddress_City <> "" Then
                            ' City, State, PostalCode and Country are separate clauses. A change
                            ' to one of them leaves the others alone whenever those arrive empty.
                            .Parameters.Add(New OracleParameter("VendorAddress_City", vendor.VendorAddress_City))
                            strI1 = strI1 & ",VendorAddress_City=:VendorAddress_City"
                        End If

                        If vendor.VendorAddress_State <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_State", vendor.VendorAddress_State))
                            strI1 = strI1 & ",VendorAddress_State=:VendorAddress_State"
                        End If

                        If vendor.VendorAddress_PostalCode <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_PostalCode", vendor.VendorAddress_PostalCode))
                            strI1 = strI1 & ",VendorAddress_PostalCode=:VendorAddress_PostalCode"
                        End If

                        If vendor.VendorAddress_Country <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_Country", vendor.VendorAddress_Country))
                            strI1 = strI1 & ",VendorAddress_Country=:VendorAddress_Country"
                        End If

                        If vendor.VendorAddress_Note <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_Note", vendor.VendorAddress_Note))
                            strI1 = strI1 & ",VendorAddress_Note=:VendorAddress_Note"
                        End If

                        If vendor.ShipAddress_Addr1 <> "" Then
                            ' The ship address is a set of columns independent of the vendor
                            ' address. Neither is copied from the other, and each line follows the
                            ' same non-empty rule.
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr1", vendor.ShipAddress_Addr1))
                            strI1 = strI1 & ",ShipAddress_Addr1=:ShipAddress_Addr1"
                        End If

                        If vendor.ShipAddress_Addr2 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr2", vendor.ShipAddress_Addr2))
                            strI1 = strI1 & ",ShipAddress_Addr2=:ShipAddress_Addr2"
                        End If

                        If vendor.ShipAddress_Addr3 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr3", vendor.ShipAddress_Addr3))
                            strI1 = strI1 & ",ShipAddress_Addr3=:ShipAddress_Addr3"
                        End If

                        If vendor.ShipAddress_Addr4 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr4", vendor.ShipAddress_Addr4))
                            strI1 = strI1 & ",ShipAddress_Addr4=:ShipAddress_Addr4"
                        End If

                        If vendor.ShipAddress_Addr5 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr5", vendor.ShipAddress_Addr5))
                            strI1 = strI1 & ",ShipAddress_Addr5=:ShipAddress_Addr5"
                        End If

                        If vendor.ShipAddress_City <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_City", vendor.ShipAddress_City))
                            strI1 = strI1 & ",ShipAddress_City=:ShipAddress_City"
                        End If

                        If vendor.ShipAddress_State <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_State", vendor.ShipAddress_State))
                            strI1 = strI1 & ",ShipAddress_State=:ShipAddress_State"
                        End If

                        If vendor.ShipAddress_PostalCode <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_PostalCode", vendor.ShipAddress_PostalCode))
                            strI1 = strI1 & ",ShipAddress_PostalCode=:ShipAddress_PostalCode"
                        End If

                        If vendor.ShipAddress_Country <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Country", vendor.ShipAddress_Country))
                            strI1 = strI1 & ",ShipAddress_Country=:ShipAddress_Country"
                        End If

                        If vendor.ShipAddress_Note <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Note", vendor.ShipAddress_Note))
                            strI1 = strI1 & ",ShipAddress_Note=:ShipAddress_Note"
                        End If

                        ' The parentheses around the test change nothing; these blocks behave
                        ' exactly like the unbracketed ones.
                        If (vendor.Phone <> "") Then
                            ' Phone numbers are bound as text, so spaces, dashes and brackets in
                            ' the value reach the column unchanged.
                            .Parameters.Add(New OracleParameter("Phone", vendor.Phone))
                            strI1 = strI1 & ",Phone=:Phone"
                        End If

                        If (vendor.Mobile <> "") Then
                            .Parameters.Add(New OracleParameter("Mobile", vendor.Mobile))
                            strI1 = strI1 & ",Mobile=:Mobile"
                        End If

                        If (vendor.Pager <> "") Then
                            .Parameters.Add(New OracleParameter("Pager", vendor.Pager))
                            strI1 = strI1 & ",Pager=:Pager"
                        End If

                        If (vendor.AltPhone <> "") Then
                            .Parameters.Add(New OracleParameter("AltPhone", vendor.AltPhone))
                            strI1 = strI1 & ",AltPhone=:AltPhone"
                        End If

                        If (vendor.Fax <> "") Then
                            .Parameters.Add(New OracleParameter("Fax", vendor.Fax))
                            strI1 = strI1 & ",Fax=:Fax"
                        End If

                        If vendor.Email <> "" Then
                            ' Email is bound as text and is not validated here.
                            .Parameters.Add(New OracleParameter("Email", vendor.Email))
                            strI1 = strI1 & ",Email=:Email"
                        End If

                        If vendor.Cc <> "" Then
                            .Parameters.Add(New OracleParameter("Cc", vendor.Cc))
                            strI1 = strI1 & ",Cc=:Cc"
                        End If

                        If vendor.Contact <> "" Then
                            .Parameters.Add(New OracleParameter("Contact", vendor.Contact))
                            strI1 = strI1 & ",Contact=:Contact"
                        End If

                        If vendor.AltContact <> "" Then
                            .Parameters.Add(New OracleParameter("AltContact", vendor.AltContact))
                            strI1 = strI1 & ",AltContact=:AltContact"
                        End If

                        If vendor.NameOnCheck <> "" Then
                            .Parameters.Add(New OracleParameter("NameOnCheck", vendor.NameOnCheck))
                            strI1 = strI1 & ",NameOnCheck=:NameOnCheck"
                        End If

                        ' AccountNumber is kept as text, so a value such as "007" keeps its
                        ' leading zeros. Nothing converts it to a number.
                        If vendor.AccountNumber <> "" Then
                            .Parameters.Add(New OracleParameter("AccountNumber", vendor.AccountNumber))
                            strI1 = strI1 & ",AccountNumber=:AccountNumber"
                        End If

                        If vendor.Notes <> "" Then
                            .Parameters.Add(New OracleParameter("Notes", vendor.Notes))
                            strI1 = strI1 & ",Notes=:Notes"
                        End If

                        ' The vendor type ListID and FullName are independent clauses, like the
                        ' class pair above. Either can be updated without the other.
                        If vendor.VendorTypeRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("VendorTypeRef_ListID", vendor.VendorTypeRef_ListID))
                            strI1 = strI1 & ",VendorTypeRef_ListID=:VendorTypeRef_ListID"
                        End If

                        If vendor.VendorTypeRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("VendorTypeRef_FullName", vendor.VendorTypeRef_FullName))
                            strI1 = strI1 & ",VendorTypeRef_FullName=:VendorTypeRef_FullName"
                        End If

                        ' The terms ListID and FullName follow the same independent-pair rule as
                        ' the class and vendor type references.
                        If vendor.TermsRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("TermsRef_ListID", vendor.TermsRef_ListID))
                            strI1 = strI1 & ",TermsRef_ListID=:TermsRef_ListID"
                        End If

                        If vendor.TermsRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("TermsRef_FullName", vendor.TermsRef_FullName))
                            strI1 = strI1 & ",TermsRef_FullName=:TermsRef_FullName"
                        End If

                        ' Convert.ToDecimal uses the invariant culture, so the text "12.50"
                        ' parses as 12.5 even under a culture whose decimal separator is a comma.
                        If vendor.CreditLimit <> "" Then
                            ' Under the invariant culture the comma is a group separator.
                            ' "1,250.00" parses as 1250, and "12,50" also becomes 1250, not 12.5.
                            ' Text with letters throws FormatException, and the vendor is then
                            ' logged and skipped.
                            .Parameters.Add(New OracleParameter("CreditLimit", Convert.ToDecimal(vendor.CreditLimit, System.Globalization.CultureInfo.InvariantCulture)))
                            strI1 = strI1 & ",CreditLimit=:CreditLimit"
                        End If

                        If vendor.VendorTaxIdent <> "" Then
                            .Parameters.Add(New OracleParameter("VendorTaxIdent", vendor.VendorTaxIdent))
                            strI1 = strI1 & ",VendorTaxIdent=:VendorTaxIdent"
                        End If

                        If vendor.IsVendorEligibleFor1099 <> "" Then
                            ' The 1099 eligibility flag is bound as text, like the other Is
                            ' fields.
                            .Parameters.Add(New OracleParameter("IsVendorEligibleFor1099", vendor.IsVendorEligibleFor1099))
                            strI1 = strI1 & ",IsVendorEligibleFor1099=:IsVendorEligibleFor1099"
                        End If

                        ' Balance goes through the same invariant-culture decimal conversion as
                        ' CreditLimit, and unparsable text fails the whole vendor.
                        If vendor.Balance <> "" Then
                            ' A leading minus sign is accepted, so "-40.5" is bound as the decimal
                            ' -40.5.
                            .Parameters.Add(New OracleParameter("Balance", Convert.ToDecimal(vendor.Balance, System.Globalization.CultureInfo.InvariantCulture)))
                            strI1 = strI1 & ",Balance=:Balance"
                        End If

                        If vendor.BillingRateRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("BillingRateRef_ListID", vendor.BillingRateRef_ListID))
                            strI1 = strI1 & ",BillingRateRef_ListID=:BillingRateRef_ListID"
                        End If

                        If vendor.BillingRateRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("BillingRateRef_FullName", vendor.BillingRateRef_FullName))
                            strI1 = strI1 & ",BillingRateRef_FullName=:BillingRateRef_FullName"
                        End If

                        If vendor.ExternalGUID <> "" Then
                            ' ExternalGUID is bound as the raw string and is not parsed into a
                            ' Guid, so any text the vendor holds is written as given.
                            .Parameters.Add(New OracleParameter("ExternalGUID", vendor.ExternalGUID))
                            strI1 = strI1 & ",ExternalGUID=:ExternalGUID"
                        End If

                        If vendor.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", vendor.SalesTaxCodeRef_ListID))
                            strI1 = strI1 & ",SalesTaxCodeRef_ListID=:SalesTaxCodeRef_ListID"
                        End If

                        If vendor.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", vendor.SalesTaxCodeRef_FullName))
                            strI1 = strI1 & ",SalesTaxCodeRef_FullName=:SalesTaxCodeRef_FullName"
                        End If

                        ' OpenBalanceDate is converted like the time stamps. A value that cannot
                        ' be parsed fails the whole vendor, not just this column.
                        If vendor.OpenBalanceDate <> "" Then
                            ' In the update, only this field and the two time stamps go through
                            ' Convert.ToDateTime. Every other field except the two amounts is
                            ' bound as text.
                            .Parameters.Add(New OracleParameter("OpenBalanceDate", Convert.ToDateTime(vendor.OpenBalanceDate)))
                            strI1 = strI1 & ",OpenBalanceDate=:OpenBalanceDate"
                        End If

                        If vendor.CurrencyRef_ListID <> "" Then
                            ' The currency ListID and FullName are independent clauses, like the
                            ' other reference pairs.
                            .Parameters.Add(New OracleParameter("CurrencyRef_ListID", vendor.CurrencyRef_ListID))
                            strI1 = strI1 & ",CurrencyRef_ListID=:CurrencyRef_ListID"
                        End If

                        If vendor.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_FullName", vendor.CurrencyRef_FullName))
                            strI1 = strI1 & ",CurrencyRef_FullName=:CurrencyRef_FullName"
                        End If

                        If vendor.SalesTaxCountry <> "" Then
                            ' SalesTaxCountry and the sales-tax fields after it are plain text
                            ' clauses. None is converted, so their stored form matches the
                            ' vendor's strings exactly.
                            .Parameters.Add(New OracleParameter("SalesTaxCountry", vendor.SalesTaxCountry))
                            strI1 = strI1 & ",SalesTaxCountry=:SalesTaxCountry"
                        End If

                        If vendor.IsSalesTaxAgency <> "" Then
                            .Parameters.Add(New OracleParameter("IsSalesTaxAgency", vendor.IsSalesTaxAgency))
                            strI1 = strI1 & ",IsSalesTaxAgency=:IsSalesTaxAgency"
                        End If

                        If vendor.SalesTaxReturnRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxReturnRef_ListID", vendor.SalesTaxReturnRef_ListID))
                            strI1 = strI1 & ",SalesTaxReturnRef_ListID=:SalesTaxReturnRef_ListID"
                        End If

                        If vendor.SalesTaxReturnRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxReturnRef_FullName", vendor.SalesTaxReturnRef_FullName))
                            strI1 = strI1 & ",SalesTaxReturnRef_FullName=:SalesTaxReturnRef_FullName"
                        End If

                        If vendor.TaxRegistrationNumber <> "" Then
                            ' TaxRegistrationNumber is bound as text, so any formatting in the
                            ' value is kept.
                            .Parameters.Add(New OracleParameter("TaxRegistrationNumber", vendor.TaxRegistrationNumber))
                            strI1 = strI1 & ",TaxRegistrationNumber=:TaxRegistrationNumber"
                        End If

                        If vendor.ReportingPeriod <> "" Then
                            .Parameters.Add(New OracleParameter("ReportingPeriod", vendor.ReportingPeriod))
                            strI1 = strI1 & ",ReportingPeriod=:ReportingPeriod"
                        End If

                        If vendor.IsTaxTrackedOnPurchases <> "" Then
                            ' The tax-tracking flags and their account references are separate
                            ' clauses. A flag can change while its account columns keep their
                            ' stored values.
                            .Parameters.Add(New OracleParameter("IsTaxTrackedOnPurchases", vendor.IsTaxTrackedOnPurchases))
                            strI1 = strI1 & ",IsTaxTrackedOnPurchases=:IsTaxTrackedOnPurchases"
                        End If

                        If vendor.TaxOnPurchasesAccountRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("TaxOnPurchasesAccountRef_ListID", vendor.TaxOnPurchasesAccountRef_ListID))
                            strI1 = strI1 & ",TaxOnPurchasesAccountRef_ListID=:TaxOnPurchasesAccountRef_ListID"
                        End If

                        If vendor.TaxOnPurchasesAccountRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("TaxOnPurchasesAccountRef_FullName", vendor.TaxOnPurchasesAccountRef_FullName))
                            strI1 = strI1 & ",TaxOnPurchasesAccountRef_FullName=:TaxOnPurchasesAccountRef_FullName"
                        End If

                        If vendor.IsTaxTrackedOnSales <> "" Then
                            .Parameters.Add(New OracleParameter("IsTaxTrackedOnSales", vendor.IsTaxTrackedOnSales))
                            strI1 = strI1 & ",IsTaxTrackedOnSales=:IsTaxTrackedOnSales"
                        End If

                        If vendor.TaxOnSalesAccountRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("TaxOnSalesAccountRef_ListID", vendor.TaxOnSalesAccountRef_ListID))
                            strI1 = strI1 & ",TaxOnSalesAccountRef_ListID=:TaxOnSalesAccountRef_ListID"
                        End If

                        If vendor.TaxOnSalesAccountRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("TaxOnSalesAccountRef_FullName", vendor.TaxOnSalesAccountRef_FullName))
                            strI1 = strI1 & ",TaxOnSalesAccountRef_FullName=:TaxOnSalesAccountRef_FullName"
                        End If

                        If vendor.IsTaxOnTax <> "" Then
                            .Parameters.Add(New OracleParameter("IsTaxOnTax", vendor.IsTaxOnTax))
                            strI1 = strI1 & ",IsTaxOnTax=:IsTaxOnTax"
                        End If

                        ' The fifteen custom fields are written only when non-empty, so an
                        ' existing custom value in the row is kept when the source sends nothing
                        ' for it.
                        If vendor.CustomField1 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField1", vendor.CustomField1))
                            strI1 = strI1 & ",CustomField1=:CustomField1"
                        End If

                        If vendor.CustomField2 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField2", vendor.CustomField2))
                            strI1 = strI1 & ",CustomField2=:CustomField2"
                        End If

                        If vendor.CustomField3 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField3", vendor.CustomField3))
                            strI1 = strI1 & ",CustomField3=:CustomField3"
                        End If

                        If vendor.CustomField4 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField4", vendor.CustomField4))
                            strI1 = strI1 & ",CustomField4=:CustomField4"
                        End If

                        If vendor.CustomField5 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField5", vendor.CustomField5))
                            strI1 = strI1 & ",CustomField5=:CustomField5"
                        End If

                        If vendor.CustomField6 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField6", vendor.CustomField6))
                            strI1 = strI1 & ",CustomField6=:CustomField6"
                        End If

                        If vendor.CustomField7 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField7", vendor.CustomField7))
                            strI1 = strI1 & ",CustomField7=:CustomField7"
                        End If

                        If vendor.CustomField8 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField8", vendor.CustomField8))
                            strI1 = strI1 & ",CustomField8=:CustomField8"
                        End If

                        If vendor.CustomField9 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField9", vendor.CustomField9))
                            strI1 = strI1 & ",CustomField9=:CustomField9"
                        End If

                        If vendor.CustomField10 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField10", vendor.CustomField10))
                            strI1 = strI1 & ",CustomField10=:CustomField10"
                        End If

                        If vendor.CustomField11 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField11", vendor.CustomField11))
                            strI1 = strI1 & ",CustomField11=:CustomField11"
                        End If

                        If vendor.CustomField12 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField12", vendor.CustomField12))
                            strI1 = strI1 & ",CustomField12=:CustomField12"
                        End If

                        If vendor.CustomField13 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField13", vendor.CustomField13))
                            strI1 = strI1 & ",CustomField13=:CustomField13"
                        End If

                        If vendor.CustomField14 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField14", vendor.CustomField14))
                            strI1 = strI1 & ",CustomField14=:CustomField14"
                        End If

                        If vendor.CustomField15 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField15", vendor.CustomField15))
                            strI1 = strI1 & ",CustomField15=:CustomField15"
                        End If

                        ' LSData is always bound and always set on update, with an empty string,
                        ' which Oracle stores as NULL. Every updated row therefore has LSData
                        ' cleared. The INSERT branch never names this column.
                        .Parameters.Add(New OracleParameter("LSData", ""))
                        ' The LSData clause sits after the custom fields and before UserData, and
                        ' its parameter is added at the same point, so the positional order still
                        ' matches the text. Because it is added unconditionally, the SET list is
                        ' never empty.
                        strI1 = strI1 & ",LSData=:LSData"

                        ' UserData follows the same non-empty rule as the other fields, so an
                        ' empty UserData never overwrites a stored one.
                        If vendor.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", vendor.UserData))
                            strI1 = strI1 & ",UserData=:UserData"
                        End If

                        ' ListID is added last because its placeholder is the last one in the
                        ' text, which the positional binding above requires. The WHERE clause
                        ' exists only when ListID is non-empty.
                        .Parameters.Add(New OracleParameter("ListID", If(vendor.ListID, "")))
                        strI1 = strI1 & " WHERE ListID=:ListID"
                        ' Worked example: with TimeCreated empty, the text begins "UPDATE vendor
                        ' Set ,TimeModified=" and becomes "UPDATE vendor Set TimeModified=". When
                        ' TimeCreated is present the text begins "Set TimeCreated" and nothing is
                        ' replaced. A vendor with every optional field empty ends as "UPDATE
                        ' vendor Set LSData=:LSData WHERE ListID=:ListID".
                        strI1 = strI1.Replace("UPDATE vendor Set ,", "UPDATE vendor Set ")

                        ' The connection, type and text are set after all parameters have been
                        ' gathered, because the text is complete only at this point.
                        .Connection = oConnOracle
                        ' CommandType.Text makes the provider run CommandText as a SQL statement,
                        ' not as a stored procedure name.
                        .CommandType = CommandType.Text
                        ' CommandText gets the finished statement, whose placeholders now match
                        ' the parameter list in number and order.
                        .CommandText = strI1
                    End With
                    ' gRowsUpdated is raised once per statement that runs without error, whatever
                    ' number of rows the UPDATE actually touched.
                    commandOracle.ExecuteNonQuery()
                    ' Dispose is reached here when ExecuteNonQuery returns normally, and in the
                    ' Catch otherwise.
                    commandOracle.Dispose()
                    gRowsUpdated += 1
                Else
                    ' strI2 collects the column names and strI3 the matching placeholders. The two
                    ' lists are appended in the same order as the parameters, so names,
                    ' placeholders and positional binds stay aligned.
                    strI2 = ""
                    ' Both lists start empty for each vendor, so no column from the previous
                    ' vendor's insert can leak into this one.
                    strI3 = ""
                    ' The opening parenthesis is written before any column is known. strI2
                    ' supplies the columns, and the VALUES part is appended once both lists are
                    ' done.
                    strI1 = "INSERT INTO vendor ( "
                    ' The insert command, like the update command, gets its connection and text
                    ' only after every column has been gathered.
                    commandOracle = New OracleCommand
                    With commandOracle
                        .Parameters.Clear()
                        ' ListID is the only column written without a leading comma, because it is
                        ' the first entry of both lists. Every later entry adds its own comma in
                        ' front.
                        If vendor.ListID <> "" Then
                            ' ListID is bound first, so the first placeholder in strI3 lines up
                            ' with the first parameter in the collection.
                            .Parameters.Add(New OracleParameter("ListID", vendor.ListID))
                            strI2 += "ListID"
                            strI3 += ":ListID"
                        End If

                        ' Time stamps are converted to DateTime before binding, so a badly
                        ' formatted value fails the insert of this vendor through the Catch below.
                        If vendor.TimeCreated <> "" Then
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(vendor.TimeCreated)))
                            strI2 += ",TimeCreated"
                            strI3 += ",:TimeCreated"
                        End If

                        If vendor.TimeModified <> "" Then
                            ' TimeModified is parsed with the current culture, the same as on the
                            ' update path.
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(vendor.TimeModified)))
                            strI2 += ",TimeModified"
                            strI3 += ",:TimeModified"
                        End If

                        If vendor.EditSequence <> "" Then
                            ' EditSequence is inserted as received text, with no parsing.
                            .Parameters.Add(New OracleParameter("EditSequence", vendor.EditSequence))
                            strI2 += ",EditSequence"
                            strI3 += ",:EditSequence"
                        End If

                        If vendor.Name <> "" Then
                            ' The insert writes Name only when it is non-empty. Otherwise the
                            ' column takes the table default, as every omitted column does.
                            .Parameters.Add(New OracleParameter("Name", vendor.Name))
                            strI2 += ",Name"
                            strI3 += ",:Name"
                        End If

                        If vendor.IsActive <> "" Then
                            ' IsActive is inserted as the vendor's string, with no Boolean
                            ' conversion, matching the update path.
                            .Parameters.Add(New OracleParameter("IsActive", vendor.IsActive))
                            strI2 += ",IsActive"
                            strI3 += ",:IsActive"
                        End If

                        If vendor.ClassRef_ListID <> "" Then
                            ' The class ListID and FullName are inserted independently, so a new
                            ' row can hold one without the other.
                            .Parameters.Add(New OracleParameter("ClassRef_ListID", vendor.ClassRef_ListID))
                            strI2 += ",ClassRef_ListID"
                            strI3 += ",:ClassRef_ListID"
                        End If

                        If vendor.ClassRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_FullName", vendor.ClassRef_FullName))
                            strI2 += ",ClassRef_FullName"
                            strI3 += ",:ClassRef_FullName"
                        End If

                        If vendor.IsTaxAgency <> "" Then
                            .Parameters.Add(New OracleParameter("IsTaxAgency", vendor.IsTaxAgency))
                            strI2 += ",IsTaxAgency"
                            strI3 += ",:IsTaxAgency"
                        End If

                        If vendor.CompanyName <> "" Then
                            .Parameters.Add(New OracleParameter("CompanyName", vendor.CompanyName))
                            strI2 += ",CompanyName"
                            strI3 += ",:CompanyName"
                        End If

                        If vendor.Salutation <> "" Then
                            .Parameters.Add(New OracleParameter("Salutation", vendor.Salutation))
                            strI2 += ",Salutation"
                            strI3 += ",:Salutation"
                        End If

                        If vendor.FirstName <> "" Then
                            .Parameters.Add(New OracleParameter("FirstName", vendor.FirstName))
                            strI2 += ",FirstName"
                            strI3 += ",:FirstName"
                        End If

                        If vendor.MiddleName <> "" Then
                            .Parameters.Add(New OracleParameter("MiddleName", vendor.MiddleName))
                            strI2 += ",MiddleName"
                            strI3 += ",:MiddleName"
                        End If

                        If vendor.LastName <> "" Then
                            .Parameters.Add(New OracleParameter("LastName", vendor.LastName))
                            strI2 += ",LastName"
                            strI3 += ",:LastName"
                        End If

                        If vendor.JobTitle <> "" Then
                            .Parameters.Add(New OracleParameter("JobTitle", vendor.JobTitle))
                            strI2 += ",JobTitle"
                            strI3 += ",:JobTitle"
                        End If

                        If vendor.VendorAddress_Addr1 <> "" Then
                            ' Each address line is its own optional column. A two-line address
                            ' inserts Addr1 and Addr2 and leaves Addr3 to Addr5 to their defaults.
                            .Parameters.Add(New OracleParameter("VendorAddress_Addr1", vendor.VendorAddress_Addr1))
                            strI2 += ",VendorAddress_Addr1"
                            strI3 += ",:VendorAddress_Addr1"
                        End If

                        If vendor.VendorAddress_Addr2 <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_Addr2", vendor.VendorAddress_Addr2))
                            strI2 += ",VendorAddress_Addr2"
                            strI3 += ",:VendorAddress_Addr2"
                        End If

                        If vendor.VendorAddress_Addr3 <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_Addr3", vendor.VendorAddress_Addr3))
                            strI2 += ",VendorAddress_Addr3"
                            strI3 += ",:VendorAddress_Addr3"
                        End If

                        If vendor.VendorAddress_Addr4 <> "" Then
                            ' This branch tests Addr4 with <>, where the update branch uses >.
                            ' Both forms let through the same values.
                            .Parameters.Add(New OracleParameter("VendorAddress_Addr4", vendor.VendorAddress_Addr4))
                            strI2 += ",VendorAddress_Addr4"
                            strI3 += ",:VendorAddress_Addr4"
                        End If

                        If vendor.VendorAddress_Addr5 <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_Addr5", vendor.VendorAddress_Addr5))
                            strI2 += ",VendorAddress_Addr5"
                            strI3 += ",:VendorAddress_Addr5"
                        End If

                        If vendor.VendorAddress_City <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_City", vendor.VendorAddress_City))
                            strI2 += ",VendorAddress_City"
                            strI3 += ",:VendorAddress_City"
                        End If

                        If vendor.VendorAddress_State <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_State", vendor.VendorAddress_State))
                            strI2 += ",VendorAddress_State"
                            strI3 += ",:VendorAddress_State"
                        End If

                        If vendor.VendorAddress_PostalCode <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_PostalCode", vendor.VendorAddress_PostalCode))
                            strI2 += ",VendorAddress_PostalCode"
                            strI3 += ",:VendorAddress_PostalCode"
                        End If

                        If vendor.VendorAddress_Country <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_Country", vendor.VendorAddress_Country))
                            strI2 += ",VendorAddress_Country"
                            strI3 += ",:VendorAddress_Country"
                        End If

                        If vendor.VendorAddress_Note <> "" Then
                            .Parameters.Add(New OracleParameter("VendorAddress_Note", vendor.VendorAddress_Note))
                            strI2 += ",VendorAddress_Note"
                            strI3 += ",:VendorAddress_Note"
                        End If

                        If vendor.ShipAddress_Addr1 <> "" Then
                            ' The ship address lines are inserted independently of the vendor
                            ' address lines, one optional column each.
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr1", vendor.ShipAddress_Addr1))
                            strI2 += ",ShipAddress_Addr1"
                            strI3 += ",:ShipAddress_Addr1"
                        End If

                        If vendor.ShipAddress_Addr2 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr2", vendor.ShipAddress_Addr2))
                            strI2 += ",ShipAddress_Addr2"
                            strI3 += ",:ShipAddress_Addr2"
                        End If

                        If vendor.ShipAddress_Addr3 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr3", vendor.ShipAddress_Addr3))
                            strI2 += ",ShipAddress_Addr3"
                            strI3 += ",:ShipAddress_Addr3"
                        End If

                        If vendor.ShipAddress_Addr4 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr4", vendor.ShipAddress_Addr4))
                            strI2 += ",ShipAddress_Addr4"
                            strI3 += ",:ShipAddress_Addr4"
                        End If

                        If vendor.ShipAddress_Addr5 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr5", vendor.ShipAddress_Addr5))
                            strI2 += ",ShipAddress_Addr5"
                            strI3 += ",:ShipAddress_Addr5"
                        End If

                        If vendor.ShipAddress_City <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_City", vendor.ShipAddress_City))
                            strI2 += ",ShipAddress_City"
                            strI3 += ",:ShipAddress_City"
                        End If

                        If vendor.ShipAddress_State <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_State", vendor.ShipAddress_State))
                            strI2 += ",ShipAddress_State"
                            strI3 += ",:ShipAddress_State"
                        End If

                        If vendor.ShipAddress_PostalCode <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_PostalCode", vendor.ShipAddress_PostalCode))
                            strI2 += ",ShipAddress_PostalCode"
                            strI3 += ",:ShipAddress_PostalCode"
                        End If

                        If vendor.ShipAddress_Country <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Country", vendor.ShipAddress_Country))
                            strI2 += ",ShipAddress_Country"
                            strI3 += ",:ShipAddress_Country"
                        End If

                        If vendor.ShipAddress_Note <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Note", vendor.ShipAddress_Note))
                            strI2 += ",ShipAddress_Note"
                            strI3 += ",:ShipAddress_Note"
                        End If

                        If (vendor.Phone <> "") Then
                            ' Phone numbers are inserted as text with their original formatting.
                            .Parameters.Add(New OracleParameter("Phone", vendor.Phone))
                            strI2 += ",Phone"
                            strI3 += ",:Phone"
                        End If

                        If (vendor.Mobile <> "") Then
                            .Parameters.Add(New OracleParameter("Mobile", vendor.Mobile))
                            strI2 += ",Mobile"
                            strI3 += ",:Mobile"
                        End If

                        If (vendor.Pager <> "") Then
                            .Parameters.Add(New OracleParameter("Pager", vendor.Pager))
                            strI2 += ",Pager"
                            strI3 += ",:Pager"
                        End If

                        If (vendor.AltPhone <> "") Then
                            .Parameters.Add(New OracleParameter("AltPhone", vendor.AltPhone))
                            strI2 += ",AltPhone"
                            strI3 += ",:AltPhone"
                        End If

                        If (vendor.Fax <> "") Then
                            .Parameters.Add(New OracleParameter("Fax", vendor.Fax))
                            strI2 += ",Fax"
                            strI3 += ",:Fax"
                        End If

                        If vendor.Email <> "" Then
                            .Parameters.Add(New OracleParameter("Email", vendor.Email))
                            strI2 += ",Email"
                            strI3 += ",:Email"
                        End If

                        If vendor.Cc <> "" Then
                            .Parameters.Add(New OracleParameter("Cc", vendor.Cc))
                            strI2 += ",Cc"
                            strI3 += ",:Cc"
                        End If

                        If vendor.Contact <> "" Then
                            .Parameters.Add(New OracleParameter("Contact", vendor.Contact))
                            strI2 += ",Contact"
                            strI3 += ",:Contact"
                        End If

                        If vendor.AltContact <> "" Then
                            .Parameters.Add(New OracleParameter("AltContact", vendor.AltContact))
                            strI2 += ",AltContact"
                            strI3 += ",:AltContact"
                        End If

                        If vendor.NameOnCheck <> "" Then
                            .Parameters.Add(New OracleParameter("NameOnCheck", vendor.NameOnCheck))
                            strI2 += ",NameOnCheck"
                            strI3 += ",:NameOnCheck"
                        End If

                        If vendor.AccountNumber <> "" Then
                            ' AccountNumber stays text on insert too, so leading zeros survive.
                            .Parameters.Add(New OracleParameter("AccountNumber", vendor.AccountNumber))
                            strI2 += ",AccountNumber"
                            strI3 += ",:AccountNumber"
                        End If

                        If vendor.Notes <> "" Then
                            .Parameters.Add(New OracleParameter("Notes", vendor.Notes))
                            strI2 += ",Notes"
                            strI3 += ",:Notes"
                        End If

                        If vendor.VendorTypeRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("VendorTypeRef_ListID", vendor.VendorTypeRef_ListID))
                            strI2 += ",VendorTypeRef_ListID"
                            strI3 += ",:VendorTypeRef_ListID"
                        End If

                        If vendor.VendorTypeRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("VendorTypeRef_FullName", vendor.VendorTypeRef_FullName))
                            strI2 += ",VendorTypeRef_FullName"
                            strI3 += ",:VendorTypeRef_FullName"
                        End If

                        If vendor.TermsRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("TermsRef_ListID", vendor.TermsRef_ListID))
                            strI2 += ",TermsRef_ListID"
                            strI3 += ",:TermsRef_ListID"
                        End If

                        If vendor.TermsRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("TermsRef_FullName", vendor.TermsRef_FullName))
                            strI2 += ",TermsRef_FullName"
                            strI3 += ",:TermsRef_FullName"
                        End If

                        ' CreditLimit is bound as a Decimal, so it is subject to the same
                        ' invariant-culture parsing as on the update path.
                        If vendor.CreditLimit <> "" Then
                            .Parameters.Add(New OracleParameter("CreditLimit", Convert.ToDecimal(vendor.CreditLimit, System.Globalization.CultureInfo.InvariantCulture)))
                            strI2 += ",CreditLimit"
                            strI3 += ",:CreditLimit"
                        End If

                        If vendor.VendorTaxIdent <> "" Then
                            .Parameters.Add(New OracleParameter("VendorTaxIdent", vendor.VendorTaxIdent))
                            strI2 += ",VendorTaxIdent"
                            strI3 += ",:VendorTaxIdent"
                        End If

                        If vendor.IsVendorEligibleFor1099 <> "" Then
                            .Parameters.Add(New OracleParameter("IsVendorEligibleFor1099", vendor.IsVendorEligibleFor1099))
                            strI2 += ",IsVendorEligibleFor1099"
                            strI3 += ",:IsVendorEligibleFor1099"
                        End If

                        If vendor.Balance <> "" Then
                            ' Balance uses the same invariant-culture conversion as CreditLimit. A
                            ' value that cannot be parsed fails this vendor's insert through the
                            ' Catch.
                            .Parameters.Add(New OracleParameter("Balance", Convert.ToDecimal(vendor.Balance, System.Globalization.CultureInfo.InvariantCulture)))
                            strI2 += ",Balance"
                            strI3 += ",:Balance"
                        End If

                        If vendor.BillingRateRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("BillingRateRef_ListID", vendor.BillingRateRef_ListID))
                            strI2 += ",BillingRateRef_ListID"
                            strI3 += ",:BillingRateRef_ListID"
                        End If

                        If vendor.BillingRateRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("BillingRateRef_FullName", vendor.BillingRateRef_FullName))
                            strI2 += ",BillingRateRef_FullName"
                            strI3 += ",:BillingRateRef_FullName"
                        End If

                        If vendor.ExternalGUID <> "" Then
                            ' ExternalGUID is inserted as the raw string, not as a parsed Guid.
                            .Parameters.Add(New OracleParameter("ExternalGUID", vendor.ExternalGUID))
                            strI2 += ",ExternalGUID"
                            strI3 += ",:ExternalGUID"
                        End If

                        If vendor.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", vendor.SalesTaxCodeRef_ListID))
                            strI2 += ",SalesTaxCodeRef_ListID"
                            strI3 += ",:SalesTaxCodeRef_ListID"
                        End If

                        If vendor.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", vendor.SalesTaxCodeRef_FullName))
                            strI2 += ",SalesTaxCodeRef_FullName"
                            strI3 += ",:SalesTaxCodeRef_FullName"
                        End If

                        If vendor.OpenBalanceDate <> "" Then
                            ' OpenBalanceDate is parsed with the current culture, like the two
                            ' time stamps in this branch.
                            .Parameters.Add(New OracleParameter("OpenBalanceDate", Convert.ToDateTime(vendor.OpenBalanceDate)))
                            strI2 += ",OpenBalanceDate"
                            strI3 += ",:OpenBalanceDate"
                        End If

                        If vendor.CurrencyRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_ListID", vendor.CurrencyRef_ListID))
                            strI2 += ",CurrencyRef_ListID"
                            strI3 += ",:CurrencyRef_ListID"
                        End If

                        If vendor.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_FullName", vendor.CurrencyRef_FullName))
                            strI2 += ",CurrencyRef_FullName"
                            strI3 += ",:CurrencyRef_FullName"
                        End If

                        If vendor.SalesTaxCountry <> "" Then
                            ' The sales-tax fields from here on are plain text columns, each added
                            ' only when non-empty.
                            .Parameters.Add(New OracleParameter("SalesTaxCountry", vendor.SalesTaxCountry))
                            strI2 += ",SalesTaxCountry"
                            strI3 += ",:SalesTaxCountry"
                        End If

                        If vendor.IsSalesTaxAgency <> "" Then
                            .Parameters.Add(New OracleParameter("IsSalesTaxAgency", vendor.IsSalesTaxAgency))
                            strI2 += ",IsSalesTaxAgency"
                            strI3 += ",:IsSalesTaxAgency"
                        End If

                        If vendor.SalesTaxReturnRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxReturnRef_ListID", vendor.SalesTaxReturnRef_ListID))
                            strI2 += ",SalesTaxReturnRef_ListID"
                            strI3 += ",:SalesTaxReturnRef_ListID"
                        End If

                        If vendor.SalesTaxReturnRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxReturnRef_FullName", vendor.SalesTaxReturnRef_FullName))
                            strI2 += ",SalesTaxReturnRef_FullName"
                            strI3 += ",:SalesTaxReturnRef_FullName"
                        End If

                        If vendor.TaxRegistrationNumber <> "" Then
                            .Parameters.Add(New OracleParameter("TaxRegistrationNumber", vendor.TaxRegistrationNumber))
                            strI2 += ",TaxRegistrationNumber"
                            strI3 += ",:TaxRegistrationNumber"
                        End If

                        If vendor.ReportingPeriod <> "" Then
                            .Parameters.Add(New OracleParameter("ReportingPeriod", vendor.ReportingPeriod))
                            strI2 += ",ReportingPeriod"
                            strI3 += ",:ReportingPeriod"
                        End If

                        If vendor.IsTaxTrackedOnPurchases <> "" Then
                            .Parameters.Add(New OracleParameter("IsTaxTrackedOnPurchases", vendor.IsTaxTrackedOnPurchases))
                            strI2 += ",IsTaxTrackedOnPurchases"
                            strI3 += ",:IsTaxTrackedOnPurchases"
                        End If

                        If vendor.TaxOnPurchasesAccountRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("TaxOnPurchasesAccountRef_ListID", vendor.TaxOnPurchasesAccountRef_ListID))
                            strI2 += ",TaxOnPurchasesAccountRef_ListID"
                            strI3 += ",:TaxOnPurchasesAccountRef_ListID"
                        End If

                        If vendor.TaxOnPurchasesAccountRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("TaxOnPurchasesAccountRef_FullName", vendor.TaxOnPurchasesAccountRef_FullName))
                            strI2 += ",TaxOnPurchasesAccountRef_FullName"
                            strI3 += ",:TaxOnPurchasesAccountRef_FullName"
                        End If

                        If vendor.IsTaxTrackedOnSales <> "" Then
                            .Parameters.Add(New OracleParameter("IsTaxTrackedOnSales", vendor.IsTaxTrackedOnSales))
                            strI2 += ",IsTaxTrackedOnSales"
                            strI3 += ",:IsTaxTrackedOnSales"
                        End If

                        If vendor.TaxOnSalesAccountRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("TaxOnSalesAccountRef_ListID", vendor.TaxOnSalesAccountRef_ListID))
                            strI2 += ",TaxOnSalesAccountRef_ListID"
                            strI3 += ",:TaxOnSalesAccountRef_ListID"
                        End If

                        If vendor.TaxOnSalesAccountRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("TaxOnSalesAccountRef_FullName", vendor.TaxOnSalesAccountRef_FullName))
                            strI2 += ",TaxOnSalesAccountRef_FullName"
                            strI3 += ",:TaxOnSalesAccountRef_FullName"
                        End If

                        If vendor.IsTaxOnTax <> "" Then
                            .Parameters.Add(New OracleParameter("IsTaxOnTax", vendor.IsTaxOnTax))
                            strI2 += ",IsTaxOnTax"
                            strI3 += ",:IsTaxOnTax"
                        End If

                        If vendor.CustomField1 <> "" Then
                            ' Custom fields are inserted only when non-empty. An empty one is left
                            ' to the column default rather than stored as an empty string.
                            .Parameters.Add(New OracleParameter("CustomField1", vendor.CustomField1))
                            strI2 += ",CustomField1"
                            strI3 += ",:CustomField1"
                        End If

                        If vendor.CustomField2 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField2", vendor.CustomField2))
                            strI2 += ",CustomField2"
                            strI3 += ",:CustomField2"
                        End If

                        If vendor.CustomField3 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField3", vendor.CustomField3))
                            strI2 += ",CustomField3"
                            strI3 += ",:CustomField3"
                        End If

                        If vendor.CustomField4 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField4", vendor.CustomField4))
                            strI2 += ",CustomField4"
                            strI3 += ",:CustomField4"
                        End If

                        If vendor.CustomField5 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField5", vendor.CustomField5))
                            strI2 += ",CustomField5"
                            strI3 += ",:CustomField5"
                        End If

                        If vendor.CustomField6 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField6", vendor.CustomField6))
                            strI2 += ",CustomField6"
                            strI3 += ",:CustomField6"
                        End If

                        If vendor.CustomField7 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField7", vendor.CustomField7))
                            strI2 += ",CustomField7"
                            strI3 += ",:CustomField7"
                        End If

                        If vendor.CustomField8 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField8", vendor.CustomField8))
                            strI2 += ",CustomField8"
                            strI3 += ",:CustomField8"
                        End If

                        If vendor.CustomField9 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField9", vendor.CustomField9))
                            strI2 += ",CustomField9"
                            strI3 += ",:CustomField9"
                        End If

                        If vendor.CustomField10 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField10", vendor.CustomField10))
                            strI2 += ",CustomField10"
                            strI3 += ",:CustomField10"
                        End If

                        If vendor.CustomField11 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField11", vendor.CustomField11))
                            strI2 += ",CustomField11"
                            strI3 += ",:CustomField11"
                        End If

                        If vendor.CustomField12 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField12", vendor.CustomField12))
                            strI2 += ",CustomField12"
                            strI3 += ",:CustomField12"
                        End If

                        If vendor.CustomField13 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField13", vendor.CustomField13))
                            strI2 += ",CustomField13"
                            strI3 += ",:CustomField13"
                        End If

                        If vendor.CustomField14 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField14", vendor.CustomField14))
                            strI2 += ",CustomField14"
                            strI3 += ",:CustomField14"
                        End If

                        If vendor.CustomField15 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField15", vendor.CustomField15))
                            strI2 += ",CustomField15"
                            strI3 += ",:CustomField15"
                        End If

                        ' UserData is the last column inserted; LSData is not part of the insert.
                        If vendor.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", vendor.UserData))
                            strI2 += ",UserData"
                            strI3 += ",:UserData"
                        End If

                        ' This joins both lists into one statement. A vendor with only ListID and
                        ' Name gives "INSERT INTO vendor ( ListID,Name ) VALUES ( :ListID,:Name
                        ' )". Columns left out take the table's defaults.
                        strI1 += strI2 + " ) VALUES ( " & strI3 & " )"
                        ' The insert uses the same oConnOracle as the lookup and the update, so it
                        ' has the same open-connection precondition.
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = strI1
                    End With
                    ' Any error the database raises for the statement throws here, lands in the
                    ' Catch, and skips the gRowsAdded increment.
                    commandOracle.ExecuteNonQuery()
                    ' Dispose runs here only when ExecuteNonQuery returned normally. The Catch
                    ' covers the other case.
                    commandOracle.Dispose()
                    ' gRowsAdded counts only inserts that returned without an exception.
                    gRowsAdded += 1
                End If
            Catch ex As Exception
                ' commandOracle is not declared in this method, and every statement here goes
                ' through it. This Dispose therefore releases whichever command was current at the
                ' failure: the lookup, the update or the insert.
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
                ' strI1 holds the statement text being built or run, so the log shows its shape.
                ' The values themselves are bound and do not appear in it.
                glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & vendor.ListID & ". " & strI1 & " " & ex.Message, gMyName, False)
                ' The error is also recorded against TableNameQB, and the loop continues with the
                ' next vendor.
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, "", Nothing)
            End Try
        Next

        ' Child tables are written only after every vendor row has been attempted, in four
        ' separate passes: additional contacts, contacts, additional notes and prefill accounts. A
        ' vendor whose main row failed still has its children processed here.
        If gSupportSubTablesPopulate Then
            ' lngCounter and lngRecordCount are shared by all four child passes, and each pass
            ' resets them at the start of every vendor's list.
            Dim lngCounter As Long
            Dim lngRecordCount As Long
            ' The Count test comes before the Try. A vendor whose additionalContactList is Nothing
            ' throws out of OraclePopulate instead of being logged and skipped.
            For Each vendor As Vendor In _vendorList
                ' Vendors with an empty list get only the delete, in the Else branch, so any child
                ' rows they already have in this table are deleted and not replaced.
                If vendor.additionalContactList.Count > 0 Then
                    ' This Try covers the cancel check, the delete and every insert for one
                    ' vendor. One failing statement ends this vendor's additional contacts and the
                    ' next vendor starts clean.
                    Try
                        ' The same status text is raised here and again after the delete, so
                        ' listeners see it twice for each vendor that has additional contacts.
                        RaiseEvent StatusEvent("Sending to database: AdditionalContactRef")
                        ' Returning here abandons this pass and all later passes, including the
                        ' child tables of vendors not yet reached.
                        If gCancel Then
                            ' The cancel check runs only for vendors that have items. Vendors with
                            ' empty lists go through the Else delete with no cancel check at all.
                            RaiseEvent CancelEvent()
                            Return
                        End If
                        ' The vendor's existing rows are deleted by ListID before the new ones are
                        ' inserted. This is what keeps repeated runs from piling up duplicates. If
                        ' an insert fails partway, the vendor keeps only the children inserted
                        ' before the failure.
                        DeleteChildRecordFromDB("additionalcontactret", vendor.ListID)
                        ' The second status event follows the delete and comes just before the
                        ' per-child progress events.
                        RaiseEvent StatusEvent("Sending to database: AdditionalContactRef")
                        ' Progress restarts for each vendor, so RecordEvent reports the position
                        ' within this vendor's child list, not within the whole run.
                        lngCounter = 0
                        ' The total is this vendor's list size. With four additional contacts,
                        ' RecordEvent reports 1 of 4 through 4 of 4.
                        lngRecordCount = vendor.additionalContactList.Count
                        ' Children are inserted in list order, one statement each.
                        For Each additionalcontact As AdditionalContact In vendor.additionalContactList
                            lngCounter = lngCounter + 1
                            RaiseEvent RecordEvent(lngCounter, lngRecordCount)
                            ' Both lists are reset for every child, because each child gets its
                            ' own statement.
                            strI2 = "" : strI3 = ""
                            ' If the delete above throws, strI1 still holds the last statement
                            ' built before it, so the log shows that older text rather than the
                            ' delete.
                            strI1 = "INSERT INTO additionalcontactret ( "
                            commandOracle = New OracleCommand
                            With commandOracle
                                .Parameters.Clear()
                                ' ContactName is the first column in both lists and so has no
                                ' leading comma. When it is empty, the next column's entry starts
                                ' the list with a comma.
                                If additionalcontact.ContactName <> "" Then
                                    .Parameters.Add(New OracleParameter("ContactName", additionalcontact.ContactName))
                                    strI2 += "ContactName"
                                    strI3 += ":ContactName"
                                End If
                                If additionalcontact.ContactValue <> "" Then
                                    .Parameters.Add(New OracleParameter("ContactValue", additionalcontact.ContactValue))
                                    strI2 += ",ContactValue"
                                    strI3 += ",:ContactValue"
                                End If
                                ' PARENT_IDKEY comes from the child item itself. This code does
                                ' not set it from vendor.ListID.
                                If additionalcontact.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", additionalcontact.PARENT_IDKEY))
                                    strI2 += ",PARENT_IDKEY"
                                    strI3 += ",:PARENT_IDKEY"
                                End If
                                ' A SeqNum of -1 means no sequence number, and the column is then
                                ' left out. Any other value is bound as its string form.
                                If additionalcontact.SeqNum <> -1 Then
                                    ' SeqNum is an integer turned to text, so 0 is bound as "0".
                                    ' Only -1 is left out, while 0 and every positive value are
                                    ' written.
                                    .Parameters.Add(New OracleParameter("SeqNum", additionalcontact.SeqNum.ToString))
                                    strI2 += ",SeqNum"
                                    strI3 += ",:SeqNum"
                                End If
                                ' A child with all four fields gives "INSERT INTO
                                ' additionalcontactret (
                                ' ContactName,ContactValue,PARENT_IDKEY,SeqNum ) VALUES (
                                ' :ContactName,:ContactValue,:PARENT_IDKEY,:SeqNum )".
                                strI1 += strI2 + " ) VALUES ( " & strI3 & " )"
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                ' The finished text and the parameter collection are built in the
                                ' same order, which the positional binding depends on.
                                .CommandText = strI1
                            End With
                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()
                        Next

                    Catch ex As Exception
                        ' As in the vendor loop, this disposes whatever command was last assigned
                        ' to commandOracle before the failure.
                        If commandOracle IsNot Nothing Then commandOracle.Dispose()
                        ' A failure here stops the remaining children of this vendor only. The
                        ' next vendor's children are still processed.
                        glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & vendor.ListID & ". " & strI1 & " " & ex.Message, gMyName, False)
                        ' The error is recorded against TableNameQB, not against the child table
                        ' where it happened.
                        NewError(TableNameQB, "Populating Oracle  db", ex.Message, "", Nothing)
                    End Try
                Else
                    ' This delete sits outside any Try, so an exception from it leaves
                    ' OraclePopulate and skips every remaining vendor and pass.
                    DeleteChildRecordFromDB("additionalcontactret", vendor.ListID)
                End If
            Next

            ' The contacts pass starts only after the additional-contacts pass has visited every
            ' vendor.
            For Each vendor As Vendor In _vendorList
                ' As in the first pass, this Count test sits outside the Try, so a Nothing
                ' contactsRetList throws out of the method.
                If vendor.contactsRetList.Count > 0 Then
                    Try
                        RaiseEvent StatusEvent("Sending to database: ContactsRet")
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Return
                        End If
                        ' Contacts are replaced as a set per vendor, the same way as additional
                        ' contacts, using the vendor's ListID.
                        DeleteChildRecordFromDB("contactsret", vendor.ListID)
                        ' Status for the contact inserts is raised after the delete, as in the
                        ' other passes.
                        RaiseEvent StatusEvent("Sending to database: ContactsRet")
                        lngCounter = 0
                        ' Progress here counts this vendor's contacts only. The nested additional
                        ' contacts below raise no RecordEvent.
                        lngRecordCount = vendor.contactsRetList.Count
                        For Each contactsret As ContactsRet In vendor.contactsRetList
                            lngCounter = lngCounter + 1
                            RaiseEvent RecordEvent(lngCounter, lngRecordCount)
                            strSQL = "SELECT COUNT(*) FROM contactsret WHERE ListID = :ListID"
                            commandOracle = New OracleCommand(strSQL, oConnOracle)
                            commandOracle.Parameters.Add(New OracleParameter("ListID", contactsret.ListID))
                            idblCount = commandOracle.ExecuteScalar
                            commandOracle.Dispose()
                            ' Both lists are reset for each contact, so a contact without ListID
                            ' starts its column list at whichever later field is present first.
                            strI2 = "" : strI3 = ""
                            ' Each contact is inserted as a new row after the delete above, with
                            ' columns chosen by the same non-empty rule as the vendor insert.
                            strI1 = "INSERT INTO contactsret ( "
                            ' The insert command replaces the lookup command in commandOracle,
                            ' which was disposed just before.
                            commandOracle = New OracleCommand
                            With commandOracle
                                .Parameters.Clear()
                                ' The contact's own ListID is inserted here and is also the key
                                ' under which its nested rows are deleted and reinserted below.
                                If contactsret.ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("ListID", contactsret.ListID))
                                    strI2 += "ListID"
                                    strI3 += ":ListID"
                                End If
                                ' A contact time stamp that cannot be parsed throws here. That
                                ' ends this vendor's contact pass, including any contacts after
                                ' this one.
                                If contactsret.TimeCreated <> "" Then
                                    .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(contactsret.TimeCreated)))
                                    strI2 += ",TimeCreated"
                                    strI3 += ",:TimeCreated"
                                End If
                                If contactsret.TimeModified <> "" Then
                                    .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(contactsret.TimeModified)))
                                    strI2 += ",TimeModified"
                                    strI3 += ",:TimeModified"
                                End If
                                If contactsret.EditSequence <> "" Then
                                    ' The contact's EditSequence is stored as received text.
                                    .Parameters.Add(New OracleParameter("EditSequence", contactsret.EditSequence))
                                    strI2 += ",EditSequence"
                                    strI3 += ",:EditSequence"
                                End If
                                If contactsret.Contact <> "" Then
                                    ' Contact and the name fields after it are each optional
                                    ' columns, added only when non-empty.
                                    .Parameters.Add(New OracleParameter("Contact", contactsret.Contact))
                                    strI2 += ",Contact"
                                    strI3 += ",:Contact"
                                End If
                                If contactsret.Salutation <> "" Then
                                    .Parameters.Add(New OracleParameter("Salutation", contactsret.Salutation))
                                    strI2 += ",Salutation"
                                    strI3 += ",:Salutation"
                                End If
                                If contactsret.FirstName <> "" Then
                                    .Parameters.Add(New OracleParameter("FirstName", contactsret.FirstName))
                                    strI2 += ",FirstName"
                                    strI3 += ",:FirstName"
                                End If
                                If contactsret.MiddleName <> "" Then
                                    .Parameters.Add(New OracleParameter("MiddleName", contactsret.MiddleName))
                                    strI2 += ",MiddleName"
                                    strI3 += ",:MiddleName"
                                End If
                                If contactsret.LastName <> "" Then
                                    .Parameters.Add(New OracleParameter("LastName", contactsret.LastName))
                                    strI2 += ",LastName"
                                    strI3 += ",:LastName"
                                End If
                                If contactsret.JobTitle <> "" Then
                                    .Parameters.Add(New OracleParameter("JobTitle", contactsret.JobTitle))
                                    strI2 += ",JobTitle"
                                    strI3 += ",:JobTitle"
                                End If
                                ' PARENT_IDKEY comes from the contact item, not from the vendor
                                ' being processed.
                                If contactsret.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", contactsret.PARENT_IDKEY))
                                    strI2 += ",PARENT_IDKEY"
                                    strI3 += ",:PARENT_IDKEY"
                                End If
                                ' As with the other child tables, -1 leaves SeqNum out and any
                                ' other value is sent as text.
                                If contactsret.SeqNum <> -1 Then
                                    ' 0 and positive sequence numbers are written as text, and
                                    ' only -1 leaves the column out.
                                    .Parameters.Add(New OracleParameter("SeqNum", contactsret.SeqNum.ToString))
                                    strI2 += ",SeqNum"
                                    strI3 += ",:SeqNum"
                                End If
                                ' A contact with ListID, FirstName and LastName gives "INSERT INTO
                                ' contactsret ( ListID,FirstName,LastName ) VALUES (
                                ' :ListID,:FirstName,:LastName )".
                                strI1 += strI2 + " ) VALUES ( " & strI3 & " )"
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = strI1
                            End With
                            ' The contact row is written before its nested rows are touched. If a
                            ' nested insert fails, this contact stays written while the remaining
                            ' contacts of the vendor are skipped.
                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()

                            'CONTACTS ADDITIONALCONTACT LIST
                            DeleteChildRecordFromDB("additionalcontactret", contactsret.ListID)
                            ' These nested rows are keyed by the contact's own ListID, not the
                            ' vendor's, so they are deleted and reinserted once per contact. No
                            ' RecordEvent is raised for them.
                            For Each additionalcontact As AdditionalContact In contactsret.additionalContactList
                                ' Both lists are reset for every nested item, so each gets a
                                ' statement built from its own fields only.
                                strI2 = "" : strI3 = ""
                                ' Nested rows go into the same additionalcontactret table the
                                ' first pass filled with vendor-level items.
                                strI1 = "INSERT INTO additionalcontactret ( "
                                commandOracle = New OracleCommand
                                With commandOracle
                                    .Parameters.Clear()
                                    If additionalcontact.ContactName <> "" Then
                                        .Parameters.Add(New OracleParameter("ContactName", additionalcontact.ContactName))
                                        strI2 += "ContactName"
                                        strI3 += ":ContactName"
                                    End If
                                    If additionalcontact.ContactValue <> "" Then
                                        .Parameters.Add(New OracleParameter("ContactValue", additionalcontact.ContactValue))
                                        strI2 += ",ContactValue"
                                        strI3 += ",:ContactValue"
                                    End If
                                    If additionalcontact.PARENT_IDKEY <> "" Then
                                        .Parameters.Add(New OracleParameter("PARENT_IDKEY", additionalcontact.PARENT_IDKEY))
                                        strI2 += ",PARENT_IDKEY"
                                        strI3 += ",:PARENT_IDKEY"
                                    End If
                                    ' The same -1 rule for SeqNum applies to nested items as to
                                    ' vendor-level ones.
                                    If additionalcontact.SeqNum <> -1 Then
                                        .Parameters.Add(New OracleParameter("SeqNum", additionalcontact.SeqNum.ToString))
                                        strI2 += ",SeqNum"
                                        strI3 += ",:SeqNum"
                                    End If
                                    ' Same statement shape as the vendor-level additional
                                    ' contacts, with PARENT_IDKEY taken from the nested item
                                    ' itself.
                                    strI1 += strI2 + " ) VALUES ( " & strI3 & " )"
                                    .Connection = oConnOracle
                                    .CommandType = CommandType.Text
                                    .CommandText = strI1
                                End With
                                ' Each nested row is its own statement, disposed right after it
                                ' runs.
                                commandOracle.ExecuteNonQuery()
                                commandOracle.Dispose()
                            Next
                        Next

                    Catch ex As Exception
                        ' One Dispose covers whichever command was in use: the lookup, the contact
                        ' insert or a nested insert.
                        If commandOracle IsNot Nothing Then commandOracle.Dispose()
                        ' A failure in a contact or in its nested rows skips the rest of this
                        ' vendor's contacts. Contacts already inserted stay in place.
                        glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & vendor.ListID & ". " & strI1 & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Oracle  db", ex.Message, "", Nothing)
                    End Try
                Else
                    ' As in the first pass, this delete is outside any Try, and an exception here
                    ' leaves the method.
                    DeleteChildRecordFromDB("contactsret", vendor.ListID)
                End If
            Next

            ' The notes pass runs only after the contacts pass has visited every vendor.
            For Each vendor As Vendor In _vendorList
                ' The Count test is outside the Try here too, so a Nothing AdditionalNotesRetList
                ' throws out of the method.
                If vendor.AdditionalNotesRetList.Count > 0 Then
                    Try
                        RaiseEvent StatusEvent("Sending to database: AdditionalNotesRet")
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Return
                        End If
                        ' Notes are replaced as a whole set per vendor, deleted first and then
                        ' reinserted.
                        DeleteChildRecordFromDB("additionalnotesret", vendor.ListID)
                        ' Status is raised a second time after the delete, as in the other passes.
                        RaiseEvent StatusEvent("Sending to database: AdditionalNotesRet")
                        lngCounter = 0
                        ' Progress counts this vendor's notes. With two notes it reports 1 of 2
                        ' and 2 of 2.
                        lngRecordCount = vendor.AdditionalNotesRetList.Count
                        For Each additionalnotesret As AdditionalNotesRet In vendor.AdditionalNotesRetList
                            lngCounter = lngCounter + 1
                            RaiseEvent RecordEvent(lngCounter, lngRecordCount)
                            strI2 = "" : strI3 = ""
                            strI1 = "INSERT INTO additionalnotesret ( "
                            commandOracle = New OracleCommand
                            With commandOracle
                                .Parameters.Clear()
                                ' NoteID is the first column in both lists and is written without
                                ' a leading comma.
                                If additionalnotesret.NoteID <> "" Then
                                    .Parameters.Add(New OracleParameter("NoteID", additionalnotesret.NoteID))
                                    strI2 += "NoteID"
                                    strI3 += ":NoteID"
                                End If
                                ' DateNote is converted with the current culture. A value that
                                ' cannot be parsed fails this note and all later notes of the
                                ' vendor.
                                If additionalnotesret.DateNote <> "" Then
                                    .Parameters.Add(New OracleParameter("DateNote", Convert.ToDateTime(additionalnotesret.DateNote)))
                                    strI2 += ",DateNote"
                                    strI3 += ",:DateNote"
                                End If
                                If additionalnotesret.Notes <> "" Then
                                    ' Notes text is bound unchanged and only when non-empty.
                                    .Parameters.Add(New OracleParameter("Notes", additionalnotesret.Notes))
                                    strI2 += ",Notes"
                                    strI3 += ",:Notes"
                                End If
                                If additionalnotesret.PARENT_IDKEY <> "" Then
                                    ' The note's PARENT_IDKEY comes from the note item, not from
                                    ' the vendor.
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", additionalnotesret.PARENT_IDKEY))
                                    strI2 += ",PARENT_IDKEY"
                                    strI3 += ",:PARENT_IDKEY"
                                End If
                                If additionalnotesret.SeqNum <> -1 Then
                                    ' A SeqNum of 5 is bound as "5". Only -1 leaves the column
                                    ' out.
                                    .Parameters.Add(New OracleParameter("SeqNum", additionalnotesret.SeqNum.ToString))
                                    strI2 += ",SeqNum"
                                    strI3 += ",:SeqNum"
                                End If
                                ' A note with NoteID and Notes only gives "INSERT INTO
                                ' additionalnotesret ( NoteID,Notes ) VALUES ( :NoteID,:Notes )".
                                strI1 += strI2 + " ) VALUES ( " & strI3 & " )"
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = strI1
                            End With
                            ' Each note is a separate statement, so notes inserted before a
                            ' failure remain in the table.
                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()
                        Next

                    Catch ex As Exception
                        If commandOracle IsNot Nothing Then commandOracle.Dispose()
                        glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & vendor.ListID & ". " & strI1 & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Oracle  db", ex.Message, "", Nothing)
                    End Try
                Else
                    ' As in the earlier passes, this delete sits outside any Try.
                    DeleteChildRecordFromDB("additionalnotesret", vendor.ListID)
                End If
            Next

            ' The prefill pass runs last, after the notes pass has visited every vendor.
            For Each vendor As Vendor In _vendorList
                ' The Count test is outside the Try, as in the other three passes.
                If vendor.prefillAccountRetList.Count > 0 Then
                    Try
                        RaiseEvent StatusEvent("Sending to database: PrefillAccountRef")
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Return
                        End If
                        ' Prefill account rows follow the same delete-then-insert rule keyed by
                        ' the vendor's ListID.
                        DeleteChildRecordFromDB("prefillaccountret", vendor.ListID)
                        ' Status is raised again after the delete, matching the other passes.
                        RaiseEvent StatusEvent("Sending to database: PrefillAccountRef")
                        lngCounter = 0
                        ' Progress counts this vendor's prefill rows only.
                        lngRecordCount = vendor.prefillAccountRetList.Count
                        For Each prefillaccountret As PrefillAccountRet In vendor.prefillAccountRetList
                            lngCounter = lngCounter + 1
                            RaiseEvent RecordEvent(lngCounter, lngRecordCount)
                            strI2 = "" : strI3 = ""
                            strI1 = "INSERT INTO prefillaccountret ( "
                            commandOracle = New OracleCommand
                            With commandOracle
                                .Parameters.Clear()
                                ' ListID here is the account reference carried by the prefill row,
                                ' not the vendor's ListID. The link to the vendor is PARENT_IDKEY.
                                If prefillaccountret.ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("ListID", prefillaccountret.ListID))
                                    strI2 += "ListID"
                                    strI3 += ":ListID"
                                End If
                                If prefillaccountret.FullName <> "" Then
                                    ' FullName is written only when non-empty, and independently
                                    ' of the account ListID.
                                    .Parameters.Add(New OracleParameter("FullName", prefillaccountret.FullName))
                                    strI2 += ",FullName"
                                    strI3 += ",:FullName"
                                End If
                                If prefillaccountret.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY comes from the prefill item itself.
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", prefillaccountret.PARENT_IDKEY))
                                    strI2 += ",PARENT_IDKEY"
                                    strI3 += ",:PARENT_IDKEY"
                                End If
                                If prefillaccountret.SeqNum <> -1 Then
                                    ' The -1 rule for SeqNum holds here as in the other child
                                    ' tables.
                                    .Parameters.Add(New OracleParameter("SeqNum", prefillaccountret.SeqNum.ToString))
                                    strI2 += ",SeqNum"
                                    strI3 += ",:SeqNum"
                                End If
                                ' The statement is built exactly as in the other child passes, and
                                ' the parameter order again matches the placeholder order.
                                strI1 += strI2 + " ) VALUES ( " & strI3 & " )"
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = strI1
                            End With
                            ' Each prefill row is a separate statement, disposed right after it
                            ' runs.
                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()
                        Next

                    Catch ex As Exception
                        If commandOracle IsNot Nothing Then commandOracle.Dispose()
                        ' Logged and recorded the same way as the vendor-level errors, and the
                        ' pass continues with the next vendor.
                        glog.LogEntry(gError, "Error Populating Oracle  db. ListID:" & vendor.ListID & ". " & strI1 & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Oracle  db", ex.Message, "", Nothing)
                    End Try
                Else
                    ' This delete is outside any Try, so an exception here ends the method.
                    DeleteChildRecordFromDB("prefillaccountret", vendor.ListID)
                End If
            Next
        End If
    End Sub

End Class
