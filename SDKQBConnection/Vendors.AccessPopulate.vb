Option Strict Off
Option Explicit On

Imports QuickBookEntities

Partial Public Class Vendors

    ''' <summary>
    ''' Writes each vendor to the vendor table, updating the row when its ListID is already present
    ''' and inserting it otherwise. When gSupportSubTablesPopulate is set, it then rewrites the
    ''' child rows. Every statement goes through oConnAccess and the shared commandAccess field, one
    ''' row at a time. Errors while writing are caught per vendor, logged and not rethrown. A
    ''' Nothing list throws at the first For Each, outside any Catch.
    ''' </summary>
    Private Sub AccessPopulate(ByVal _vendorList As List(Of Vendor))
        ' activeRecsql, sqlCommand, sqlColumns and sqlParameters are declared once and reused by
        ' the vendor loop and all four child passes. Each statement resets the strings it builds
        ' before appending to them, so text from one vendor or pass does not leak into the next.
        ' sqlCommand also feeds every Catch block. At the moment of a failure it holds the
        ' statement text last built, and that text is what goes into the log.
        Dim activeRecsql As String = ""
        Dim sqlCommand As String = ""
        Dim sqlColumns As String = ""
        Dim sqlParameters As String = ""
        ' Starts at 0 so that a first vendor reaching the branch without an existence check takes
        ' the insert path.
        Dim numRecords As Object = 0

        ' This outer Try has an empty Finally and no Catch. Failures inside the per-vendor Try are
        ' handled there. Anything thrown by the For Each itself, such as a Nothing list, leaves
        ' the method with nothing logged, and the child-table passes below never run.
        Try
            ' Vendors are handled in list order, and each one finishes its existence check and its
            ' write before the next begins. numRecords carries over between iterations, so when
            ' the check is skipped, the order of the list can decide which statement a vendor
            ' gets.
            For Each vendorItem As Vendor In _vendorList
                ' Each vendor has its own Try. A failed conversion or statement is logged, and the
                ' loop moves on to the next vendor.
                Try
                    ' Cancellation is checked before each vendor. Return leaves the whole method,
                    ' so the child-table passes below are skipped as well. Vendors already written
                    ' stay written.
                    If gCancel Then
                        ' Listeners learn of the cancellation before the method leaves. gRowsAdded
                        ' and gRowsUpdated keep the counts reached so far. Nothing in this method
                        ' undoes vendors already written.
                        RaiseEvent CancelEvent()
                        ' Return skips the rest of the vendor loop and every child pass. The empty
                        ' Finally still runs on the way out.
                        Return
                    End If

                    ' Counted before the write, so vendors that later fail still advance the
                    ' progress count.
                    gRecordSent = gRecordSent + 1

                    ' sqlCommand is cleared first, so a failure in the existence check logs an
                    ' empty statement rather than the text left by the previous vendor.
                    sqlCommand = ""
                    ' The status text is the same for every vendor, and only RecordEvent carries
                    ' the position. gRecordSent is never reset in this method, so the count
                    ' continues from its value on entry. For the first vendor to report 1, the
                    ' caller has to leave it at 0.
                    RaiseEvent StatusEvent("Sending to database: Vendor")
                    ' Reports the position against gtotalRecord; for example, 5 of 120 once the
                    ' fifth vendor starts.
                    RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                    ' The existence check runs only when gSupportUserDataField is set,
                    ' gAppendData is empty or a refresh is writing. When the check is skipped, numRecords keeps the value
                    ' left by the previous vendor, or 0 for the first one. That value alone then
                    ' decides between update and insert below.
                    If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                        ' The lookup has a single placeholder, so OleDb's positional binding lines
                        ' it up with the one parameter added below. A count above zero means at
                        ' least one row already has this ListID. If several rows share it, the
                        ' count is still above zero, and the UPDATE that follows changes all of
                        ' them, because its WHERE matches on ListID alone.
                        activeRecsql = "SELECT COUNT(*) FROM vendor WHERE ListID = @ListID"
                        ' The command gets its text and connection in one step and is stored in
                        ' the shared commandAccess field. That lets the Catch below dispose it if
                        ' ExecuteScalar throws. oConnAccess has to be open already, because this
                        ' method never opens or closes it.
                        commandAccess = New System.Data.OleDb.OleDbCommand(activeRecsql, oConnAccess)
                        ' If returns "" when ListID is Nothing, so a missing ListID is looked up
                        ' as an empty string rather than sent as a null parameter.
                        commandAccess.Parameters.AddWithValue("@ListID", If(vendorItem.ListID, ""))
                        ' ExecuteScalar returns the first column of the first row, here the boxed
                        ' count. The value stays in numRecords after this vendor is done, and it
                        ' is what the next vendor sees if that vendor's own check is skipped.
                        numRecords = commandAccess.ExecuteScalar()
                        ' The command is disposed right after use. The field still points at it
                        ' until the next assignment, so the Dispose in the Catch can run on it a
                        ' second time, and a component accepts that.
                        commandAccess.Dispose()
                    End If
                    ' numRecords is an Object holding the boxed count from ExecuteScalar. With
                    ' Option Strict Off, the comparison with 0 is resolved at run time.
                    If numRecords > 0 Then
                        'update record
                        sqlCommand = "UPDATE vendor Set "
                        ' A fresh command is made for each vendor, so parameters from the
                        ' existence check or an earlier vendor never carry over into this
                        ' statement.
                        commandAccess = New System.Data.OleDb.OleDbCommand
                        ' Parameters and SET fragments are built side by side inside this block.
                        ' The connection, the command type and the text are attached only at the
                        ' end, once the whole statement is known.
                        With commandAccess
                            .Parameters.Clear()
                            ' This is the only fragment without a leading comma, so it must stay
                            ' first in the SET list. Every later fragment starts with one. A field
                            ' that is empty or Nothing is left out of the statement entirely. An
                            ' update therefore never blanks a stored column; it only overwrites
                            ' the columns that arrived with a value.
                            If vendorItem.TimeCreated <> "" Then .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(vendorItem.TimeCreated)) : sqlCommand &= "TimeCreated =@TimeCreated"
                            ' Convert.ToDateTime reads the text with the current culture. The same
                            ' text can name a different day on machines set to day-month order and
                            ' machines set to month-day order. Text the culture cannot read throws
                            ' FormatException, and this vendor is then abandoned before anything
                            ' runs.
                            If vendorItem.TimeModified <> "" Then .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(vendorItem.TimeModified)) : sqlCommand &= ",TimeModified=@TimeModified"
                            ' EditSequence is bound as text with no conversion, so the string that
                            ' arrived is stored exactly as received.
                            If vendorItem.EditSequence <> "" Then .Parameters.AddWithValue("@EditSequence", vendorItem.EditSequence) : sqlCommand &= ",EditSequence=@EditSequence"
                            ' Name is bound as a plain string. Because the value travels as a
                            ' parameter, quotes or other SQL characters in a name are stored as
                            ' data and never change the statement text.
                            If vendorItem.Name <> "" Then .Parameters.AddWithValue("@Name", vendorItem.Name) : sqlCommand &= ",Name=@Name"
                            ' Convert.ToBoolean accepts only "True" or "False" in any letter case,
                            ' with surrounding spaces allowed. Any other text throws
                            ' FormatException, which abandons this vendor at the Catch below
                            ' before any statement runs.
                            If vendorItem.IsActive <> "" Then .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(vendorItem.IsActive)) : sqlCommand &= ",IsActive=@IsActive"
                            ' The ListID and FullName halves of each reference are tested
                            ' separately. A reference that arrives with only one of them updates
                            ' only that column and leaves the other one as stored.
                            If vendorItem.ClassRef_ListID <> "" Then .Parameters.AddWithValue("@ClassRef_ListID", vendorItem.ClassRef_ListID) : sqlCommand &= ",ClassRef_ListID=@ClassRef_ListID"
                            If vendorItem.ClassRef_FullName <> "" Then .Parameters.AddWithValue("@ClassRef_FullName", vendorItem.ClassRef_FullName) : sqlCommand &= ",ClassRef_FullName=@ClassRef_FullName"
                            ' IsTaxAgency uses the same Boolean conversion. A failure here also
                            ' throws away the SET fragments already built for this vendor, since
                            ' nothing has run yet.
                            If vendorItem.IsTaxAgency <> "" Then .Parameters.AddWithValue("@IsTaxAgency", Convert.ToBoolean(vendorItem.IsTaxAgency)) : sqlCommand &= ",IsTaxAgency=@IsTaxAgency"
                            If vendorItem.CompanyName <> "" Then .Parameters.AddWithValue("@CompanyName", vendorItem.CompanyName) : sqlCommand &= ",CompanyName=@CompanyName"
                            If vendorItem.Salutation <> "" Then .Parameters.AddWithValue("@Salutation", vendorItem.Salutation) : sqlCommand &= ",Salutation=@Salutation"
                            If vendorItem.FirstName <> "" Then .Parameters.AddWithValue("@FirstName", vendorItem.FirstName) : sqlCommand &= ",FirstName=@FirstName"
                            If vendorItem.MiddleName <> "" Then .Parameters.AddWithValue("@MiddleName", vendorItem.MiddleName) : sqlCommand &= ",MiddleName=@MiddleName"
                            If vendorItem.LastName <> "" Then .Parameters.AddWithValue("@LastName", vendorItem.LastName) : sqlCommand &= ",LastName=@LastName"
                            If vendorItem.JobTitle <> "" Then .Parameters.AddWithValue("@JobTitle", vendorItem.JobTitle) : sqlCommand &= ",JobTitle=@JobTitle"
                            ' The vendor address runs Addr1 to Addr5, then City, State,
                            ' PostalCode, Country and Note, and the ship address below repeats
                            ' that order. Each field is independent, so an incoming address with
                            ' only City set changes only the City column.
                            If vendorItem.VendorAddress_Addr1 <> "" Then .Parameters.AddWithValue("@VendorAddress_Addr1", vendorItem.VendorAddress_Addr1) : sqlCommand &= ",VendorAddress_Addr1=@VendorAddress_Addr1"
                            If vendorItem.VendorAddress_Addr2 <> "" Then .Parameters.AddWithValue("@VendorAddress_Addr2", vendorItem.VendorAddress_Addr2) : sqlCommand &= ",VendorAddress_Addr2=@VendorAddress_Addr2"
                            If vendorItem.VendorAddress_Addr3 <> "" Then .Parameters.AddWithValue("@VendorAddress_Addr3", vendorItem.VendorAddress_Addr3) : sqlCommand &= ",VendorAddress_Addr3=@VendorAddress_Addr3"
                            ' Here > "" acts the same as <> "". Any non-empty string sorts after
                            ' the empty string, and Nothing compares equal to it.
                            If vendorItem.VendorAddress_Addr4 > "" Then .Parameters.AddWithValue("@VendorAddress_Addr4", vendorItem.VendorAddress_Addr4) : sqlCommand &= ",VendorAddress_Addr4=@VendorAddress_Addr4"
                            If vendorItem.VendorAddress_Addr5 <> "" Then .Parameters.AddWithValue("@VendorAddress_Addr5", vendorItem.VendorAddress_Addr5) : sqlCommand &= ",VendorAddress_Addr5=@VendorAddress_Addr5"
                            If vendorItem.VendorAddress_City <> "" Then .Parameters.AddWithValue("@VendorAddress_City", vendorItem.VendorAddress_City) : sqlCommand &= ",VendorAddress_City=@VendorAddress_City"
                            If vendorItem.VendorAddress_State <> "" Then .Parameters.AddWithValue("@VendorAddress_State", vendorItem.VendorAddress_State) : sqlCommand &= ",VendorAddress_State=@VendorAddress_State"
                            If vendorItem.VendorAddress_PostalCode <> "" Then .Parameters.AddWithValue("@VendorAddress_PostalCode", vendorItem.VendorAddress_PostalCode) : sqlCommand &= ",VendorAddress_PostalCode=@VendorAddress_PostalCode"
                            If vendorItem.VendorAddress_Country <> "" Then .Parameters.AddWithValue("@VendorAddress_Country", vendorItem.VendorAddress_Country) : sqlCommand &= ",VendorAddress_Country=@VendorAddress_Country"
                            If vendorItem.VendorAddress_Note <> "" Then .Parameters.AddWithValue("@VendorAddress_Note", vendorItem.VendorAddress_Note) : sqlCommand &= ",VendorAddress_Note=@VendorAddress_Note"
                            ' The ship address columns follow the same rule, one field at a time.
                            ' The two addresses can therefore be partly refreshed independently of
                            ' each other in one update.
                            If vendorItem.ShipAddress_Addr1 <> "" Then .Parameters.AddWithValue("@ShipAddress_Addr1", vendorItem.ShipAddress_Addr1) : sqlCommand &= ",ShipAddress_Addr1=@ShipAddress_Addr1"
                            If vendorItem.ShipAddress_Addr2 <> "" Then .Parameters.AddWithValue("@ShipAddress_Addr2", vendorItem.ShipAddress_Addr2) : sqlCommand &= ",ShipAddress_Addr2=@ShipAddress_Addr2"
                            If vendorItem.ShipAddress_Addr3 <> "" Then .Parameters.AddWithValue("@ShipAddress_Addr3", vendorItem.ShipAddress_Addr3) : sqlCommand &= ",ShipAddress_Addr3=@ShipAddress_Addr3"
                            If vendorItem.ShipAddress_Addr4 <> "" Then .Parameters.AddWithValue("@ShipAddress_Addr4", vendorItem.ShipAddress_Addr4) : sqlCommand &= ",ShipAddress_Addr4=@ShipAddress_Addr4"
                            If vendorItem.ShipAddress_Addr5 <> "" Then .Parameters.AddWithValue("@ShipAddress_Addr5", vendorItem.ShipAddress_Addr5) : sqlCommand &= ",ShipAddress_Addr5=@ShipAddress_Addr5"
                            If vendorItem.ShipAddress_City <> "" Then .Parameters.AddWithValue("@ShipAddress_City", vendorItem.ShipAddress_City) : sqlCommand &= ",ShipAddress_City=@ShipAddress_City"
                            If vendorItem.ShipAddress_State <> "" Then .Parameters.AddWithValue("@ShipAddress_State", vendorItem.ShipAddress_State) : sqlCommand &= ",ShipAddress_State=@ShipAddress_State"
                            If vendorItem.ShipAddress_PostalCode <> "" Then .Parameters.AddWithValue("@ShipAddress_PostalCode", vendorItem.ShipAddress_PostalCode) : sqlCommand &= ",ShipAddress_PostalCode=@ShipAddress_PostalCode"
                            If vendorItem.ShipAddress_Country <> "" Then .Parameters.AddWithValue("@ShipAddress_Country", vendorItem.ShipAddress_Country) : sqlCommand &= ",ShipAddress_Country=@ShipAddress_Country"
                            If vendorItem.ShipAddress_Note <> "" Then .Parameters.AddWithValue("@ShipAddress_Note", vendorItem.ShipAddress_Note) : sqlCommand &= ",ShipAddress_Note=@ShipAddress_Note"
                            ' Phone numbers, contact names and e-mail fields are plain text. This
                            ' method stores them exactly as received, with no trimming and no
                            ' format check.
                            If vendorItem.Phone <> "" Then .Parameters.AddWithValue("@Phone", vendorItem.Phone) : sqlCommand &= ",Phone=@Phone"
                            If vendorItem.Mobile <> "" Then .Parameters.AddWithValue("@Mobile", vendorItem.Mobile) : sqlCommand &= ",Mobile=@Mobile"
                            If vendorItem.Pager <> "" Then .Parameters.AddWithValue("@Pager", vendorItem.Pager) : sqlCommand &= ",Pager=@Pager"
                            If vendorItem.AltPhone <> "" Then .Parameters.AddWithValue("@AltPhone", vendorItem.AltPhone) : sqlCommand &= ",AltPhone=@AltPhone"
                            If vendorItem.Fax <> "" Then .Parameters.AddWithValue("@Fax", vendorItem.Fax) : sqlCommand &= ",Fax=@Fax"
                            If vendorItem.Email <> "" Then .Parameters.AddWithValue("@Email", vendorItem.Email) : sqlCommand &= ",Email=@Email"
                            If vendorItem.Cc <> "" Then .Parameters.AddWithValue("@Cc", vendorItem.Cc) : sqlCommand &= ",Cc=@Cc"
                            If vendorItem.Contact <> "" Then .Parameters.AddWithValue("@Contact", vendorItem.Contact) : sqlCommand &= ",Contact=@Contact"
                            If vendorItem.AltContact <> "" Then .Parameters.AddWithValue("@AltContact", vendorItem.AltContact) : sqlCommand &= ",AltContact=@AltContact"
                            If vendorItem.NameOnCheck <> "" Then .Parameters.AddWithValue("@NameOnCheck", vendorItem.NameOnCheck) : sqlCommand &= ",NameOnCheck=@NameOnCheck"
                            If vendorItem.AccountNumber <> "" Then .Parameters.AddWithValue("@AccountNumber", vendorItem.AccountNumber) : sqlCommand &= ",AccountNumber=@AccountNumber"
                            If vendorItem.Notes <> "" Then .Parameters.AddWithValue("@Notes", vendorItem.Notes) : sqlCommand &= ",Notes=@Notes"
                            ' VendorTypeRef and TermsRef are each split into a ListID column and a
                            ' FullName column. As with ClassRef, each half is written only when it
                            ' has text.
                            If vendorItem.VendorTypeRef_ListID <> "" Then .Parameters.AddWithValue("@VendorTypeRef_ListID", vendorItem.VendorTypeRef_ListID) : sqlCommand &= ",VendorTypeRef_ListID=@VendorTypeRef_ListID"
                            If vendorItem.VendorTypeRef_FullName <> "" Then .Parameters.AddWithValue("@VendorTypeRef_FullName", vendorItem.VendorTypeRef_FullName) : sqlCommand &= ",VendorTypeRef_FullName=@VendorTypeRef_FullName"
                            If vendorItem.TermsRef_ListID <> "" Then .Parameters.AddWithValue("@TermsRef_ListID", vendorItem.TermsRef_ListID) : sqlCommand &= ",TermsRef_ListID=@TermsRef_ListID"
                            If vendorItem.TermsRef_FullName <> "" Then .Parameters.AddWithValue("@TermsRef_FullName", vendorItem.TermsRef_FullName) : sqlCommand &= ",TermsRef_FullName=@TermsRef_FullName"
                            ' Convert.ToDecimal parses with the invariant culture, so "1234.50"
                            ' reads as 1234.5 whatever the machine's decimal separator.
                            If vendorItem.CreditLimit <> "" Then .Parameters.AddWithValue("@CreditLimit", Convert.ToDecimal(vendorItem.CreditLimit, System.Globalization.CultureInfo.InvariantCulture)) : sqlCommand &= ",CreditLimit=@CreditLimit"
                            If vendorItem.VendorTaxIdent <> "" Then .Parameters.AddWithValue("@VendorTaxIdent", vendorItem.VendorTaxIdent) : sqlCommand &= ",VendorTaxIdent=@VendorTaxIdent"
                            If vendorItem.IsVendorEligibleFor1099 <> "" Then .Parameters.AddWithValue("@IsVendorEligibleFor1099", Convert.ToBoolean(vendorItem.IsVendorEligibleFor1099)) : sqlCommand &= ",IsVendorEligibleFor1099=@IsVendorEligibleFor1099"
                            ' Balance uses the same invariant parse as CreditLimit. A leading
                            ' minus sign is accepted, so "-250.00" binds as -250. Text with a
                            ' currency symbol or letters throws, and this vendor is dropped.
                            If vendorItem.Balance <> "" Then .Parameters.AddWithValue("@Balance", Convert.ToDecimal(vendorItem.Balance, System.Globalization.CultureInfo.InvariantCulture)) : sqlCommand &= ",Balance=@Balance"
                            If vendorItem.BillingRateRef_ListID <> "" Then .Parameters.AddWithValue("@BillingRateRef_ListID", vendorItem.BillingRateRef_ListID) : sqlCommand &= ",BillingRateRef_ListID=@BillingRateRef_ListID"
                            If vendorItem.BillingRateRef_FullName <> "" Then .Parameters.AddWithValue("@BillingRateRef_FullName", vendorItem.BillingRateRef_FullName) : sqlCommand &= ",BillingRateRef_FullName=@BillingRateRef_FullName"
                            If vendorItem.ExternalGUID <> "" Then .Parameters.AddWithValue("@ExternalGUID", vendorItem.ExternalGUID) : sqlCommand &= ",ExternalGUID=@ExternalGUID"
                            If vendorItem.SalesTaxCodeRef_ListID <> "" Then .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", vendorItem.SalesTaxCodeRef_ListID) : sqlCommand &= ",SalesTaxCodeRef_ListID=@SalesTaxCodeRef_ListID"
                            If vendorItem.SalesTaxCodeRef_FullName <> "" Then .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", vendorItem.SalesTaxCodeRef_FullName) : sqlCommand &= ",SalesTaxCodeRef_FullName=@SalesTaxCodeRef_FullName"
                            ' OpenBalanceDate goes through the same current-culture conversion as
                            ' TimeCreated and TimeModified, so the same culture caveat applies.
                            If vendorItem.OpenBalanceDate <> "" Then .Parameters.AddWithValue("@OpenBalanceDate", Convert.ToDateTime(vendorItem.OpenBalanceDate)) : sqlCommand &= ",OpenBalanceDate=@OpenBalanceDate"
                            If vendorItem.CurrencyRef_ListID <> "" Then .Parameters.AddWithValue("@CurrencyRef_ListID", vendorItem.CurrencyRef_ListID) : sqlCommand &= ",CurrencyRef_ListID=@CurrencyRef_ListID"
                            If vendorItem.CurrencyRef_FullName <> "" Then .Parameters.AddWithValue("@CurrencyRef_FullName", vendorItem.CurrencyRef_FullName) : sqlCommand &= ",CurrencyRef_FullName=@CurrencyRef_FullName"
                            If vendorItem.SalesTaxCountry <> "" Then .Parameters.AddWithValue("@SalesTaxCountry", vendorItem.SalesTaxCountry) : sqlCommand &= ",SalesTaxCountry=@SalesTaxCountry"
                            ' IsSalesTaxAgency, IsTaxTrackedOnPurchases, IsTaxTrackedOnSales and
                            ' IsTaxOnTax all use the same Boolean conversion as IsActive. Any one
                            ' of them holding unexpected text stops the whole update for this
                            ' vendor.
                            If vendorItem.IsSalesTaxAgency <> "" Then .Parameters.AddWithValue("@IsSalesTaxAgency", Convert.ToBoolean(vendorItem.IsSalesTaxAgency)) : sqlCommand &= ",IsSalesTaxAgency=@IsSalesTaxAgency"
                            If vendorItem.SalesTaxReturnRef_ListID <> "" Then .Parameters.AddWithValue("@SalesTaxReturnRef_ListID", vendorItem.SalesTaxReturnRef_ListID) : sqlCommand &= ",SalesTaxReturnRef_ListID=@SalesTaxReturnRef_ListID"
                            If vendorItem.SalesTaxReturnRef_FullName <> "" Then .Parameters.AddWithValue("@SalesTaxReturnRef_FullName", vendorItem.SalesTaxReturnRef_FullName) : sqlCommand &= ",SalesTaxReturnRef_FullName=@SalesTaxReturnRef_FullName"
                            If vendorItem.TaxRegistrationNumber <> "" Then .Parameters.AddWithValue("@TaxRegistrationNumber", vendorItem.TaxRegistrationNumber) : sqlCommand &= ",TaxRegistrationNumber=@TaxRegistrationNumber"
                            If vendorItem.ReportingPeriod <> "" Then .Parameters.AddWithValue("@ReportingPeriod", vendorItem.ReportingPeriod) : sqlCommand &= ",ReportingPeriod=@ReportingPeriod"
                            If vendorItem.IsTaxTrackedOnPurchases <> "" Then .Parameters.AddWithValue("@IsTaxTrackedOnPurchases", Convert.ToBoolean(vendorItem.IsTaxTrackedOnPurchases)) : sqlCommand &= ",IsTaxTrackedOnPurchases=@IsTaxTrackedOnPurchases"
                            If vendorItem.TaxOnPurchasesAccountRef_ListID <> "" Then .Parameters.AddWithValue("@TaxOnPurchasesAccountRef_ListID", vendorItem.TaxOnPurchasesAccountRef_ListID) : sqlCommand &= ",TaxOnPurchasesAccountRef_ListID=@TaxOnPurchasesAccountRef_ListID"
                            If vendorItem.TaxOnPurchasesAccountRef_FullName <> "" Then .Parameters.AddWithValue("@TaxOnPurchasesAccountRef_FullName", vendorItem.TaxOnPurchasesAccountRef_FullName) : sqlCommand &= ",TaxOnPurchasesAccountRef_FullName=@TaxOnPurchasesAccountRef_FullName"
                            If vendorItem.IsTaxTrackedOnSales <> "" Then .Parameters.AddWithValue("@IsTaxTrackedOnSales", Convert.ToBoolean(vendorItem.IsTaxTrackedOnSales)) : sqlCommand &= ",IsTaxTrackedOnSales=@IsTaxTrackedOnSales"
                            If vendorItem.TaxOnSalesAccountRef_ListID <> "" Then .Parameters.AddWithValue("@TaxOnSalesAccountRef_ListID", vendorItem.TaxOnSalesAccountRef_ListID) : sqlCommand &= ",TaxOnSalesAccountRef_ListID=@TaxOnSalesAccountRef_ListID"
                            If vendorItem.TaxOnSalesAccountRef_FullName <> "" Then .Parameters.AddWithValue("@TaxOnSalesAccountRef_FullName", vendorItem.TaxOnSalesAccountRef_FullName) : sqlCommand &= ",TaxOnSalesAccountRef_FullName=@TaxOnSalesAccountRef_FullName"
                            If vendorItem.IsTaxOnTax <> "" Then .Parameters.AddWithValue("@IsTaxOnTax", Convert.ToBoolean(vendorItem.IsTaxOnTax)) : sqlCommand &= ",IsTaxOnTax=@IsTaxOnTax"
                            ' The fifteen custom fields map one to one onto CustomField1 to
                            ' CustomField15 and are bound as text. An empty custom field leaves
                            ' the stored value in place, like every other optional column.
                            If vendorItem.CustomField1 <> "" Then .Parameters.AddWithValue("@CustomField1", vendorItem.CustomField1) : sqlCommand &= ",CustomField1=@CustomField1"
                            If vendorItem.CustomField2 <> "" Then .Parameters.AddWithValue("@CustomField2", vendorItem.CustomField2) : sqlCommand &= ",CustomField2=@CustomField2"
                            If vendorItem.CustomField3 <> "" Then .Parameters.AddWithValue("@CustomField3", vendorItem.CustomField3) : sqlCommand &= ",CustomField3=@CustomField3"
                            If vendorItem.CustomField4 <> "" Then .Parameters.AddWithValue("@CustomField4", vendorItem.CustomField4) : sqlCommand &= ",CustomField4=@CustomField4"
                            If vendorItem.CustomField5 <> "" Then .Parameters.AddWithValue("@CustomField5", vendorItem.CustomField5) : sqlCommand &= ",CustomField5=@CustomField5"
                            If vendorItem.CustomField6 <> "" Then .Parameters.AddWithValue("@CustomField6", vendorItem.CustomField6) : sqlCommand &= ",CustomField6=@CustomField6"
                            If vendorItem.CustomField7 <> "" Then .Parameters.AddWithValue("@CustomField7", vendorItem.CustomField7) : sqlCommand &= ",CustomField7=@CustomField7"
                            If vendorItem.CustomField8 <> "" Then .Parameters.AddWithValue("@CustomField8", vendorItem.CustomField8) : sqlCommand &= ",CustomField8=@CustomField8"
                            If vendorItem.CustomField9 <> "" Then .Parameters.AddWithValue("@CustomField9", vendorItem.CustomField9) : sqlCommand &= ",CustomField9=@CustomField9"
                            If vendorItem.CustomField10 <> "" Then .Parameters.AddWithValue("@CustomField10", vendorItem.CustomField10) : sqlCommand &= ",CustomField10=@CustomField10"
                            If vendorItem.CustomField11 <> "" Then .Parameters.AddWithValue("@CustomField11", vendorItem.CustomField11) : sqlCommand &= ",CustomField11=@CustomField11"
                            If vendorItem.CustomField12 <> "" Then .Parameters.AddWithValue("@CustomField12", vendorItem.CustomField12) : sqlCommand &= ",CustomField12=@CustomField12"
                            If vendorItem.CustomField13 <> "" Then .Parameters.AddWithValue("@CustomField13", vendorItem.CustomField13) : sqlCommand &= ",CustomField13=@CustomField13"
                            If vendorItem.CustomField14 <> "" Then .Parameters.AddWithValue("@CustomField14", vendorItem.CustomField14) : sqlCommand &= ",CustomField14=@CustomField14"
                            If vendorItem.CustomField15 <> "" Then .Parameters.AddWithValue("@CustomField15", vendorItem.CustomField15) : sqlCommand &= ",CustomField15=@CustomField15"
                            ' LSData is always written as an empty string, so every update clears
                            ' whatever that column held. The insert path never names it and leaves
                            ' it to the column default.
                            .Parameters.AddWithValue("@LSData", "") : sqlCommand &= ",LSData=@LSData"
                            ' UserData is written only when it arrived with text, so an update
                            ' never clears a stored UserData value. The LSData column above is the
                            ' only one this branch always overwrites.
                            If vendorItem.UserData <> "" Then .Parameters.AddWithValue("@UserData", vendorItem.UserData) : sqlCommand &= ",UserData=@UserData"
                            ' OleDb ignores parameter names and binds parameters by position.
                            ' @ListID therefore has to be added last, to line up with the WHERE
                            ' placeholder that ends the statement. Any new SET column must be
                            ' appended above this line, with its AddWithValue call and its text
                            ' fragment in the same relative order.
                            .Parameters.AddWithValue("@ListID", If(vendorItem.ListID, "")) : sqlCommand &= " WHERE ListID=@ListID"
                            ' Only an empty TimeCreated needs this step. For example, with
                            ' TimeCreated empty and TimeModified set, the text starts "UPDATE
                            ' vendor Set ,TimeModified=@TimeModified". The Replace removes the
                            ' comma after Set, giving "UPDATE vendor Set
                            ' TimeModified=@TimeModified". LSData is always appended, so the SET
                            ' list is never empty, and Set is never followed directly by the WHERE
                            ' clause.
                            sqlCommand = sqlCommand.Replace("UPDATE vendor Set ,", "UPDATE vendor Set ")
                            ' The command runs on the same oConnAccess as the existence check. If
                            ' the connection is closed, ExecuteNonQuery throws
                            ' InvalidOperationException, and the Catch below logs it for this
                            ' vendor.
                            .Connection = oConnAccess
                            ' CommandType.Text marks CommandText as an SQL statement rather than a
                            ' table name or a stored procedure name.
                            .CommandType = CommandType.Text
                            .CommandText = sqlCommand
                        End With
                        ' Any failure here, such as a column the table lacks or a value its type
                        ' rejects, goes to the Catch. This vendor is then neither counted as
                        ' updated nor retried.
                        commandAccess.ExecuteNonQuery()
                        commandAccess.Dispose()
                        ' Counts statements run, not rows matched. An UPDATE that matched no row
                        ' still adds one here.
                        gRowsUpdated += 1
                    Else
                        'insert record
                        sqlColumns = ""
                        ' sqlColumns and sqlParameters start empty for each insert and are joined
                        ' into sqlCommand only at the end. Until then sqlCommand holds just
                        ' "INSERT INTO vendor ( ", and that is what the log shows if a conversion
                        ' fails first.
                        sqlParameters = ""
                        sqlCommand = "INSERT INTO vendor ( "
                        commandAccess = New System.Data.OleDb.OleDbCommand
                        With commandAccess
                            .Parameters.Clear()
                            ' Same positional rule as the update. Each column name, its
                            ' placeholder and its AddWithValue call are appended together, so the
                            ' three stay in step. ListID leads the list with no comma and must
                            ' stay the first column appended.
                            If vendorItem.ListID <> "" Then .Parameters.AddWithValue("@ListID", vendorItem.ListID) : sqlColumns &= "ListID" : sqlParameters &= "@ListID"
                            ' Text is converted before binding so that the parameter carries a
                            ' date, boolean or decimal type rather than a string. A value the
                            ' current culture cannot parse throws, and nothing is written for this
                            ' vendor.
                            If vendorItem.TimeCreated <> "" Then .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(vendorItem.TimeCreated)) : sqlColumns &= ",TimeCreated" : sqlParameters &= ",@TimeCreated"
                            If vendorItem.TimeModified <> "" Then .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(vendorItem.TimeModified)) : sqlColumns &= ",TimeModified" : sqlParameters &= ",@TimeModified"
                            ' EditSequence is bound as text, the same way as in the update branch.
                            If vendorItem.EditSequence <> "" Then .Parameters.AddWithValue("@EditSequence", vendorItem.EditSequence) : sqlColumns &= ",EditSequence" : sqlParameters &= ",@EditSequence"
                            If vendorItem.Name <> "" Then .Parameters.AddWithValue("@Name", vendorItem.Name) : sqlColumns &= ",Name" : sqlParameters &= ",@Name"
                            ' A bad Boolean text throws before the INSERT runs, so no partial row
                            ' is created for this vendor.
                            If vendorItem.IsActive <> "" Then .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(vendorItem.IsActive)) : sqlColumns &= ",IsActive" : sqlParameters &= ",@IsActive"
                            If vendorItem.ClassRef_ListID <> "" Then .Parameters.AddWithValue("@ClassRef_ListID", vendorItem.ClassRef_ListID) : sqlColumns &= ",ClassRef_ListID" : sqlParameters &= ",@ClassRef_ListID"
                            If vendorItem.ClassRef_FullName <> "" Then .Parameters.AddWithValue("@ClassRef_FullName", vendorItem.ClassRef_FullName) : sqlColumns &= ",ClassRef_FullName" : sqlParameters &= ",@ClassRef_FullName"
                            If vendorItem.IsTaxAgency <> "" Then .Parameters.AddWithValue("@IsTaxAgency", Convert.ToBoolean(vendorItem.IsTaxAgency)) : sqlColumns &= ",IsTaxAgency" : sqlParameters &= ",@IsTaxAgency"
                            If vendorItem.CompanyName <> "" Then .Parameters.AddWithValue("@CompanyName", vendorItem.CompanyName) : sqlColumns &= ",CompanyName" : sqlParameters &= ",@CompanyName"
                            If vendorItem.Salutation <> "" Then .Parameters.AddWithValue("@Salutation", vendorItem.Salutation) : sqlColumns &= ",Salutation" : sqlParameters &= ",@Salutation"
                            If vendorItem.FirstName <> "" Then .Parameters.AddWithValue("@FirstName", vendorItem.FirstName) : sqlColumns &= ",FirstName" : sqlParameters &= ",@FirstName"
                            If vendorItem.MiddleName <> "" Then .Parameters.AddWithValue("@MiddleName", vendorItem.MiddleName) : sqlColumns &= ",MiddleName" : sqlParameters &= ",@MiddleName"
                            If vendorItem.LastName <> "" Then .Parameters.AddWithValue("@LastName", vendorItem.LastName) : sqlColumns &= ",LastName" : sqlParameters &= ",@LastName"
                            If vendorItem.JobTitle <> "" Then .Parameters.AddWithValue("@JobTitle", vendorItem.JobTitle) : sqlColumns &= ",JobTitle" : sqlParameters &= ",@JobTitle"
                            ' Address columns are added in the same order as in the update branch.
                            ' The column list, the placeholder list and the parameter collection
                            ' each grow by one entry per present field, which keeps their
                            ' positions matched.
                            If vendorItem.VendorAddress_Addr1 <> "" Then .Parameters.AddWithValue("@VendorAddress_Addr1", vendorItem.VendorAddress_Addr1) : sqlColumns &= ",VendorAddress_Addr1" : sqlParameters &= ",@VendorAddress_Addr1"
                            If vendorItem.VendorAddress_Addr2 <> "" Then .Parameters.AddWithValue("@VendorAddress_Addr2", vendorItem.VendorAddress_Addr2) : sqlColumns &= ",VendorAddress_Addr2" : sqlParameters &= ",@VendorAddress_Addr2"
                            If vendorItem.VendorAddress_Addr3 <> "" Then .Parameters.AddWithValue("@VendorAddress_Addr3", vendorItem.VendorAddress_Addr3) : sqlColumns &= ",VendorAddress_Addr3" : sqlParameters &= ",@VendorAddress_Addr3"
                            If vendorItem.VendorAddress_Addr4 <> "" Then .Parameters.AddWithValue("@VendorAddress_Addr4", vendorItem.VendorAddress_Addr4) : sqlColumns &= ",VendorAddress_Addr4" : sqlParameters &= ",@VendorAddress_Addr4"
                            If vendorItem.VendorAddress_Addr5 <> "" Then .Parameters.AddWithValue("@VendorAddress_Addr5", vendorItem.VendorAddress_Addr5) : sqlColumns &= ",VendorAddress_Addr5" : sqlParameters &= ",@VendorAddress_Addr5"
                            If vendorItem.VendorAddress_City <> "" Then .Parameters.AddWithValue("@VendorAddress_City", vendorItem.VendorAddress_City) : sqlColumns &= ",VendorAddress_City" : sqlParameters &= ",@VendorAddress_City"
                            If vendorItem.VendorAddress_State <> "" Then .Parameters.AddWithValue("@VendorAddress_State", vendorItem.VendorAddress_State) : sqlColumns &= ",VendorAddress_State" : sqlParameters &= ",@VendorAddress_State"
                            If vendorItem.VendorAddress_PostalCode <> "" Then .Parameters.AddWithValue("@VendorAddress_PostalCode", vendorItem.VendorAddress_PostalCode) : sqlColumns &= ",VendorAddress_PostalCode" : sqlParameters &= ",@VendorAddress_PostalCode"
                            If vendorItem.VendorAddress_Country <> "" Then .Parameters.AddWithValue("@VendorAddress_Country", vendorItem.VendorAddress_Country) : sqlColumns &= ",VendorAddress_Country" : sqlParameters &= ",@VendorAddress_Country"
                            If vendorItem.VendorAddress_Note <> "" Then .Parameters.AddWithValue("@VendorAddress_Note", vendorItem.VendorAddress_Note) : sqlColumns &= ",VendorAddress_Note" : sqlParameters &= ",@VendorAddress_Note"
                            If vendorItem.ShipAddress_Addr1 <> "" Then .Parameters.AddWithValue("@ShipAddress_Addr1", vendorItem.ShipAddress_Addr1) : sqlColumns &= ",ShipAddress_Addr1" : sqlParameters &= ",@ShipAddress_Addr1"
                            If vendorItem.ShipAddress_Addr2 <> "" Then .Parameters.AddWithValue("@ShipAddress_Addr2", vendorItem.ShipAddress_Addr2) : sqlColumns &= ",ShipAddress_Addr2" : sqlParameters &= ",@ShipAddress_Addr2"
                            If vendorItem.ShipAddress_Addr3 <> "" Then .Parameters.AddWithValue("@ShipAddress_Addr3", vendorItem.ShipAddress_Addr3) : sqlColumns &= ",ShipAddress_Addr3" : sqlParameters &= ",@ShipAddress_Addr3"
                            If vendorItem.ShipAddress_Addr4 <> "" Then .Parameters.AddWithValue("@ShipAddress_Addr4", vendorItem.ShipAddress_Addr4) : sqlColumns &= ",ShipAddress_Addr4" : sqlParameters &= ",@ShipAddress_Addr4"
                            If vendorItem.ShipAddress_Addr5 <> "" Then .Parameters.AddWithValue("@ShipAddress_Addr5", vendorItem.ShipAddress_Addr5) : sqlColumns &= ",ShipAddress_Addr5" : sqlParameters &= ",@ShipAddress_Addr5"
                            If vendorItem.ShipAddress_City <> "" Then .Parameters.AddWithValue("@ShipAddress_City", vendorItem.ShipAddress_City) : sqlColumns &= ",ShipAddress_City" : sqlParameters &= ",@ShipAddress_City"
                            If vendorItem.ShipAddress_State <> "" Then .Parameters.AddWithValue("@ShipAddress_State", vendorItem.ShipAddress_State) : sqlColumns &= ",ShipAddress_State" : sqlParameters &= ",@ShipAddress_State"
                            If vendorItem.ShipAddress_PostalCode <> "" Then .Parameters.AddWithValue("@ShipAddress_PostalCode", vendorItem.ShipAddress_PostalCode) : sqlColumns &= ",ShipAddress_PostalCode" : sqlParameters &= ",@ShipAddress_PostalCode"
                            If vendorItem.ShipAddress_Country <> "" Then .Parameters.AddWithValue("@ShipAddress_Country", vendorItem.ShipAddress_Country) : sqlColumns &= ",ShipAddress_Country" : sqlParameters &= ",@ShipAddress_Country"
                            If vendorItem.ShipAddress_Note <> "" Then .Parameters.AddWithValue("@ShipAddress_Note", vendorItem.ShipAddress_Note) : sqlColumns &= ",ShipAddress_Note" : sqlParameters &= ",@ShipAddress_Note"
                            ' Phone and contact fields are bound as text with no format check,
                            ' exactly as in the update.
                            If vendorItem.Phone <> "" Then .Parameters.AddWithValue("@Phone", vendorItem.Phone) : sqlColumns &= ",Phone" : sqlParameters &= ",@Phone"
                            If vendorItem.Mobile <> "" Then .Parameters.AddWithValue("@Mobile", vendorItem.Mobile) : sqlColumns &= ",Mobile" : sqlParameters &= ",@Mobile"
                            If vendorItem.Pager <> "" Then .Parameters.AddWithValue("@Pager", vendorItem.Pager) : sqlColumns &= ",Pager" : sqlParameters &= ",@Pager"
                            If vendorItem.AltPhone <> "" Then .Parameters.AddWithValue("@AltPhone", vendorItem.AltPhone) : sqlColumns &= ",AltPhone" : sqlParameters &= ",@AltPhone"
                            If vendorItem.Fax <> "" Then .Parameters.AddWithValue("@Fax", vendorItem.Fax) : sqlColumns &= ",Fax" : sqlParameters &= ",@Fax"
                            If vendorItem.Email <> "" Then .Parameters.AddWithValue("@Email", vendorItem.Email) : sqlColumns &= ",Email" : sqlParameters &= ",@Email"
                            If vendorItem.Cc <> "" Then .Parameters.AddWithValue("@Cc", vendorItem.Cc) : sqlColumns &= ",Cc" : sqlParameters &= ",@Cc"
                            If vendorItem.Contact <> "" Then .Parameters.AddWithValue("@Contact", vendorItem.Contact) : sqlColumns &= ",Contact" : sqlParameters &= ",@Contact"
                            If vendorItem.AltContact <> "" Then .Parameters.AddWithValue("@AltContact", vendorItem.AltContact) : sqlColumns &= ",AltContact" : sqlParameters &= ",@AltContact"
                            If vendorItem.NameOnCheck <> "" Then .Parameters.AddWithValue("@NameOnCheck", vendorItem.NameOnCheck) : sqlColumns &= ",NameOnCheck" : sqlParameters &= ",@NameOnCheck"
                            If vendorItem.AccountNumber <> "" Then .Parameters.AddWithValue("@AccountNumber", vendorItem.AccountNumber) : sqlColumns &= ",AccountNumber" : sqlParameters &= ",@AccountNumber"
                            If vendorItem.Notes <> "" Then .Parameters.AddWithValue("@Notes", vendorItem.Notes) : sqlColumns &= ",Notes" : sqlParameters &= ",@Notes"
                            ' Reference halves are independent here too. A vendor with only
                            ' VendorTypeRef_FullName set gets a row whose VendorTypeRef_ListID
                            ' column keeps the table default.
                            If vendorItem.VendorTypeRef_ListID <> "" Then .Parameters.AddWithValue("@VendorTypeRef_ListID", vendorItem.VendorTypeRef_ListID) : sqlColumns &= ",VendorTypeRef_ListID" : sqlParameters &= ",@VendorTypeRef_ListID"
                            If vendorItem.VendorTypeRef_FullName <> "" Then .Parameters.AddWithValue("@VendorTypeRef_FullName", vendorItem.VendorTypeRef_FullName) : sqlColumns &= ",VendorTypeRef_FullName" : sqlParameters &= ",@VendorTypeRef_FullName"
                            If vendorItem.TermsRef_ListID <> "" Then .Parameters.AddWithValue("@TermsRef_ListID", vendorItem.TermsRef_ListID) : sqlColumns &= ",TermsRef_ListID" : sqlParameters &= ",@TermsRef_ListID"
                            If vendorItem.TermsRef_FullName <> "" Then .Parameters.AddWithValue("@TermsRef_FullName", vendorItem.TermsRef_FullName) : sqlColumns &= ",TermsRef_FullName" : sqlParameters &= ",@TermsRef_FullName"
                            ' The invariant parse means the insert and the update store the same
                            ' number for the same text on any machine.
                            If vendorItem.CreditLimit <> "" Then .Parameters.AddWithValue("@CreditLimit", Convert.ToDecimal(vendorItem.CreditLimit, System.Globalization.CultureInfo.InvariantCulture)) : sqlColumns &= ",CreditLimit" : sqlParameters &= ",@CreditLimit"
                            If vendorItem.VendorTaxIdent <> "" Then .Parameters.AddWithValue("@VendorTaxIdent", vendorItem.VendorTaxIdent) : sqlColumns &= ",VendorTaxIdent" : sqlParameters &= ",@VendorTaxIdent"
                            If vendorItem.IsVendorEligibleFor1099 <> "" Then .Parameters.AddWithValue("@IsVendorEligibleFor1099", Convert.ToBoolean(vendorItem.IsVendorEligibleFor1099)) : sqlColumns &= ",IsVendorEligibleFor1099" : sqlParameters &= ",@IsVendorEligibleFor1099"
                            If vendorItem.Balance <> "" Then .Parameters.AddWithValue("@Balance", Convert.ToDecimal(vendorItem.Balance, System.Globalization.CultureInfo.InvariantCulture)) : sqlColumns &= ",Balance" : sqlParameters &= ",@Balance"
                            If vendorItem.BillingRateRef_ListID <> "" Then .Parameters.AddWithValue("@BillingRateRef_ListID", vendorItem.BillingRateRef_ListID) : sqlColumns &= ",BillingRateRef_ListID" : sqlParameters &= ",@BillingRateRef_ListID"
                            If vendorItem.BillingRateRef_FullName <> "" Then .Parameters.AddWithValue("@BillingRateRef_FullName", vendorItem.BillingRateRef_FullName) : sqlColumns &= ",BillingRateRef_FullName" : sqlParameters &= ",@BillingRateRef_FullName"
                            ' ExternalGUID is bound as text. No GUID parsing happens here, so any
                            ' string that arrives is stored.
                            If vendorItem.ExternalGUID <> "" Then .Parameters.AddWithValue("@ExternalGUID", vendorItem.ExternalGUID) : sqlColumns &= ",ExternalGUID" : sqlParameters &= ",@ExternalGUID"
                            If vendorItem.SalesTaxCodeRef_ListID <> "" Then .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", vendorItem.SalesTaxCodeRef_ListID) : sqlColumns &= ",SalesTaxCodeRef_ListID" : sqlParameters &= ",@SalesTaxCodeRef_ListID"
                            If vendorItem.SalesTaxCodeRef_FullName <> "" Then .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", vendorItem.SalesTaxCodeRef_FullName) : sqlColumns &= ",SalesTaxCodeRef_FullName" : sqlParameters &= ",@SalesTaxCodeRef_FullName"
                            ' OpenBalanceDate uses the current culture, as in the update branch.
                            If vendorItem.OpenBalanceDate <> "" Then .Parameters.AddWithValue("@OpenBalanceDate", Convert.ToDateTime(vendorItem.OpenBalanceDate)) : sqlColumns &= ",OpenBalanceDate" : sqlParameters &= ",@OpenBalanceDate"
                            If vendorItem.CurrencyRef_ListID <> "" Then .Parameters.AddWithValue("@CurrencyRef_ListID", vendorItem.CurrencyRef_ListID) : sqlColumns &= ",CurrencyRef_ListID" : sqlParameters &= ",@CurrencyRef_ListID"
                            If vendorItem.CurrencyRef_FullName <> "" Then .Parameters.AddWithValue("@CurrencyRef_FullName", vendorItem.CurrencyRef_FullName) : sqlColumns &= ",CurrencyRef_FullName" : sqlParameters &= ",@CurrencyRef_FullName"
                            If vendorItem.SalesTaxCountry <> "" Then .Parameters.AddWithValue("@SalesTaxCountry", vendorItem.SalesTaxCountry) : sqlColumns &= ",SalesTaxCountry" : sqlParameters &= ",@SalesTaxCountry"
                            If vendorItem.IsSalesTaxAgency <> "" Then .Parameters.AddWithValue("@IsSalesTaxAgency", Convert.ToBoolean(vendorItem.IsSalesTaxAgency)) : sqlColumns &= ",IsSalesTaxAgency" : sqlParameters &= ",@IsSalesTaxAgency"
                            If vendorItem.SalesTaxReturnRef_ListID <> "" Then .Parameters.AddWithValue("@SalesTaxReturnRef_ListID", vendorItem.SalesTaxReturnRef_ListID) : sqlColumns &= ",SalesTaxReturnRef_ListID" : sqlParameters &= ",@SalesTaxReturnRef_ListID"
                            If vendorItem.SalesTaxReturnRef_FullName <> "" Then .Parameters.AddWithValue("@SalesTaxReturnRef_FullName", vendorItem.SalesTaxReturnRef_FullName) : sqlColumns &= ",SalesTaxReturnRef_FullName" : sqlParameters &= ",@SalesTaxReturnRef_FullName"
                            If vendorItem.TaxRegistrationNumber <> "" Then .Parameters.AddWithValue("@TaxRegistrationNumber", vendorItem.TaxRegistrationNumber) : sqlColumns &= ",TaxRegistrationNumber" : sqlParameters &= ",@TaxRegistrationNumber"
                            If vendorItem.ReportingPeriod <> "" Then .Parameters.AddWithValue("@ReportingPeriod", vendorItem.ReportingPeriod) : sqlColumns &= ",ReportingPeriod" : sqlParameters &= ",@ReportingPeriod"
                            If vendorItem.IsTaxTrackedOnPurchases <> "" Then .Parameters.AddWithValue("@IsTaxTrackedOnPurchases", Convert.ToBoolean(vendorItem.IsTaxTrackedOnPurchases)) : sqlColumns &= ",IsTaxTrackedOnPurchases" : sqlParameters &= ",@IsTaxTrackedOnPurchases"
                            If vendorItem.TaxOnPurchasesAccountRef_ListID <> "" Then .Parameters.AddWithValue("@TaxOnPurchasesAccountRef_ListID", vendorItem.TaxOnPurchasesAccountRef_ListID) : sqlColumns &= ",TaxOnPurchasesAccountRef_ListID" : sqlParameters &= ",@TaxOnPurchasesAccountRef_ListID"
                            If vendorItem.TaxOnPurchasesAccountRef_FullName <> "" Then .Parameters.AddWithValue("@TaxOnPurchasesAccountRef_FullName", vendorItem.TaxOnPurchasesAccountRef_FullName) : sqlColumns &= ",TaxOnPurchasesAccountRef_FullName" : sqlParameters &= ",@TaxOnPurchasesAccountRef_FullName"
                            If vendorItem.IsTaxTrackedOnSales <> "" Then .Parameters.AddWithValue("@IsTaxTrackedOnSales", Convert.ToBoolean(vendorItem.IsTaxTrackedOnSales)) : sqlColumns &= ",IsTaxTrackedOnSales" : sqlParameters &= ",@IsTaxTrackedOnSales"
                            If vendorItem.TaxOnSalesAccountRef_ListID <> "" Then .Parameters.AddWithValue("@TaxOnSalesAccountRef_ListID", vendorItem.TaxOnSalesAccountRef_ListID) : sqlColumns &= ",TaxOnSalesAccountRef_ListID" : sqlParameters &= ",@TaxOnSalesAccountRef_ListID"
                            If vendorItem.TaxOnSalesAccountRef_FullName <> "" Then .Parameters.AddWithValue("@TaxOnSalesAccountRef_FullName", vendorItem.TaxOnSalesAccountRef_FullName) : sqlColumns &= ",TaxOnSalesAccountRef_FullName" : sqlParameters &= ",@TaxOnSalesAccountRef_FullName"
                            If vendorItem.IsTaxOnTax <> "" Then .Parameters.AddWithValue("@IsTaxOnTax", Convert.ToBoolean(vendorItem.IsTaxOnTax)) : sqlColumns &= ",IsTaxOnTax" : sqlParameters &= ",@IsTaxOnTax"
                            ' The custom fields are bound as text and named only when present, so
                            ' an absent field takes the column default.
                            If vendorItem.CustomField1 <> "" Then .Parameters.AddWithValue("@CustomField1", vendorItem.CustomField1) : sqlColumns &= ",CustomField1" : sqlParameters &= ",@CustomField1"
                            If vendorItem.CustomField2 <> "" Then .Parameters.AddWithValue("@CustomField2", vendorItem.CustomField2) : sqlColumns &= ",CustomField2" : sqlParameters &= ",@CustomField2"
                            If vendorItem.CustomField3 <> "" Then .Parameters.AddWithValue("@CustomField3", vendorItem.CustomField3) : sqlColumns &= ",CustomField3" : sqlParameters &= ",@CustomField3"
                            If vendorItem.CustomField4 <> "" Then .Parameters.AddWithValue("@CustomField4", vendorItem.CustomField4) : sqlColumns &= ",CustomField4" : sqlParameters &= ",@CustomField4"
                            If vendorItem.CustomField5 <> "" Then .Parameters.AddWithValue("@CustomField5", vendorItem.CustomField5) : sqlColumns &= ",CustomField5" : sqlParameters &= ",@CustomField5"
                            If vendorItem.CustomField6 <> "" Then .Parameters.AddWithValue("@CustomField6", vendorItem.CustomField6) : sqlColumns &= ",CustomField6" : sqlParameters &= ",@CustomField6"
                            If vendorItem.CustomField7 <> "" Then .Parameters.AddWithValue("@CustomField7", vendorItem.CustomField7) : sqlColumns &= ",CustomField7" : sqlParameters &= ",@CustomField7"
                            If vendorItem.CustomField8 <> "" Then .Parameters.AddWithValue("@CustomField8", vendorItem.CustomField8) : sqlColumns &= ",CustomField8" : sqlParameters &= ",@CustomField8"
                            If vendorItem.CustomField9 <> "" Then .Parameters.AddWithValue("@CustomField9", vendorItem.CustomField9) : sqlColumns &= ",CustomField9" : sqlParameters &= ",@CustomField9"
                            If vendorItem.CustomField10 <> "" Then .Parameters.AddWithValue("@CustomField10", vendorItem.CustomField10) : sqlColumns &= ",CustomField10" : sqlParameters &= ",@CustomField10"
                            If vendorItem.CustomField11 <> "" Then .Parameters.AddWithValue("@CustomField11", vendorItem.CustomField11) : sqlColumns &= ",CustomField11" : sqlParameters &= ",@CustomField11"
                            If vendorItem.CustomField12 <> "" Then .Parameters.AddWithValue("@CustomField12", vendorItem.CustomField12) : sqlColumns &= ",CustomField12" : sqlParameters &= ",@CustomField12"
                            If vendorItem.CustomField13 <> "" Then .Parameters.AddWithValue("@CustomField13", vendorItem.CustomField13) : sqlColumns &= ",CustomField13" : sqlParameters &= ",@CustomField13"
                            If vendorItem.CustomField14 <> "" Then .Parameters.AddWithValue("@CustomField14", vendorItem.CustomField14) : sqlColumns &= ",CustomField14" : sqlParameters &= ",@CustomField14"
                            If vendorItem.CustomField15 <> "" Then .Parameters.AddWithValue("@CustomField15", vendorItem.CustomField15) : sqlColumns &= ",CustomField15" : sqlParameters &= ",@CustomField15"
                            ' A column added to the insert has to be appended before the closing
                            ' text is joined on the next line, with its column name, its
                            ' placeholder and its parameter in one statement.
                            If vendorItem.UserData <> "" Then .Parameters.AddWithValue("@UserData", vendorItem.UserData) : sqlColumns &= ",UserData" : sqlParameters &= ",@UserData"
                            ' Example: with only ListID, Name and IsActive set, the text becomes
                            ' "INSERT INTO vendor ( ListID,Name,IsActive ) VALUES (
                            ' @ListID,@Name,@IsActive )". Three parameters are bound in that same
                            ' order. Columns that are not named keep the table default.
                            sqlCommand &= sqlColumns & " ) VALUES ( " & sqlParameters & " )"
                            ' The connection is attached after the text is complete, so the insert
                            ' runs on the same oConnAccess as the lookup that chose it.
                            .Connection = oConnAccess
                            .CommandType = CommandType.Text
                            .CommandText = sqlCommand
                        End With
                        ' If the database rejects the row, the exception goes to the Catch,
                        ' gRowsAdded is not increased, and the loop moves on to the next vendor.
                        commandAccess.ExecuteNonQuery()
                        commandAccess.Dispose()
                        ' gRowsAdded counts successful inserts only. gRowsAdded plus gRowsUpdated
                        ' can be less than the rise in gRecordSent, because a failed vendor is
                        ' counted there but in neither of these.
                        gRowsAdded += 1
                    End If
                Catch ex As Exception
                    ' commandAccess may hold the existence-check command, already disposed, or the
                    ' write command that failed while being built or run, and Dispose covers
                    ' either one. The IsNot Nothing test covers a field that never held a command.
                    If commandAccess IsNot Nothing Then commandAccess.Dispose()
                    ' When the failure came from a conversion, sqlCommand is only partly built.
                    ' The logged text then shows how far the statement had got, along with the
                    ' vendor's ListID.
                    glog.LogEntry(gError, "Error Populating Access db. ListID:" & vendorItem.ListID & ". " & sqlCommand & " " & ex.Message, gMyName, False)
                    ' NewError is called once for each failed vendor, with the table name and the
                    ' exception message. The log entry above carries the fuller detail, including
                    ' the statement text.
                    NewError(TableNameQB, "Populating Access", ex.Message, "", Nothing)
                End Try
            Next
        Finally

        End Try

        ' Child tables are written only after every vendor row has been processed, in four
        ' separate passes over the same list. Each pass replaces one kind of child row per vendor.
        ' A vendor whose list for that table is empty gets only the delete, so any rows already
        ' stored for it in that table are removed.
        If gSupportSubTablesPopulate = True Then
            '#1
            Try
                ' This pass walks the whole list again from the start. That includes vendors whose
                ' main row failed to write above, and their child rows are still deleted and
                ' rewritten.
                For Each vendorItem As Vendor In _vendorList
                    ' An empty list means only the delete in the Else branch runs for this vendor.
                    If vendorItem.additionalContactList.Count > 0 Then
                        Try
                            ' The status is raised before the cancel check, so a listener sees the
                            ' pass name even when the run is cancelled at this vendor.
                            RaiseEvent StatusEvent("Sending to database: AdditionalContactRef")
                            ' The cancel check sits after the count test, so it is reached only
                            ' for vendors that have rows to write. Return also ends the passes
                            ' that follow.
                            If gCancel Then
                                RaiseEvent CancelEvent()
                                ' Returning here leaves pass #1 partly applied. Earlier vendors
                                ' already have their rows replaced, and later vendors keep theirs
                                ' unchanged.
                                Return
                            End If
                            ' Runs before any insert for this vendor. The inserts that follow add
                            ' rows without looking for existing ones.
                            DeleteChildRecordFromDB("additionalcontactret", vendorItem.ListID)
                            RaiseEvent StatusEvent("Sending to database: AdditionalContactRef")

                            Dim totalCnt As Long = 0
                            Dim totalset As Long = vendorItem.additionalContactList.Count
                            ' The inner Try wraps the whole loop. If one row fails, the rest of
                            ' this vendor's rows are skipped, while the delete and any rows
                            ' already inserted stay in place.
                            For Each additionalcontactRet As AdditionalContact In vendorItem.additionalContactList

                                sqlColumns = ""
                                sqlParameters = ""
                                sqlCommand = "INSERT INTO additionalcontactret ( "
                                ' Each row gets its own command, so parameters from the previous
                                ' row never bind into this one.
                                commandAccess = New System.Data.OleDb.OleDbCommand
                                With commandAccess
                                    .Parameters.Clear()
                                    ' ContactName leads the column list with no comma, so it must
                                    ' stay the first column appended.
                                    If additionalcontactRet.ContactName <> "" Then .Parameters.AddWithValue("@ContactName", additionalcontactRet.ContactName) : sqlColumns &= "ContactName" : sqlParameters &= "@ContactName"
                                    ' ContactValue and PARENT_IDKEY are text and are skipped when
                                    ' empty. The vendor's own ListID is never written to this row,
                                    ' so the row's link to its parent comes only from the
                                    ' PARENT_IDKEY on the item.
                                    If additionalcontactRet.ContactValue <> "" Then .Parameters.AddWithValue("@ContactValue", additionalcontactRet.ContactValue) : sqlColumns &= ",ContactValue" : sqlParameters &= ",@ContactValue"
                                    If additionalcontactRet.PARENT_IDKEY <> "" Then .Parameters.AddWithValue("@PARENT_IDKEY", additionalcontactRet.PARENT_IDKEY) : sqlColumns &= ",PARENT_IDKEY" : sqlParameters &= ",@PARENT_IDKEY"
                                    ' -1 marks an absent sequence number, and the column is then
                                    ' left out. Any other value is sent in its text form; for
                                    ' example, 3 is sent as "3".
                                    If additionalcontactRet.SeqNum <> -1 Then .Parameters.AddWithValue("@SeqNum", additionalcontactRet.SeqNum.ToString) : sqlColumns &= ",SeqNum" : sqlParameters &= ",@SeqNum"
                                    ' Example: with ContactName, ContactValue and SeqNum 2 set,
                                    ' the text is "INSERT INTO additionalcontactret (
                                    ' ContactName,ContactValue,SeqNum ) VALUES (
                                    ' @ContactName,@ContactValue,@SeqNum )". It is bound with the
                                    ' two strings and "2", in that order.
                                    sqlCommand &= sqlColumns & " ) VALUES ( " & sqlParameters & " )"
                                    .Connection = oConnAccess
                                    .CommandType = CommandType.Text
                                    .CommandText = sqlCommand
                                End With
                                ' Each row is its own statement. A vendor with n additional
                                ' contacts costs one delete plus n inserts.
                                commandAccess.ExecuteNonQuery()
                                commandAccess.Dispose()
                            Next
                        Catch ex As Exception
                            ' The message names the vendor's ListID, not the row that failed,
                            ' together with the statement text last built.
                            If commandAccess IsNot Nothing Then commandAccess.Dispose()
                            glog.LogEntry(gError, "Error Populating Access db. ListID:" & vendorItem.ListID & ". " & sqlCommand & " " & ex.Message, gMyName, False)
                            NewError(TableNameQB, "Populating Access", ex.Message, "", Nothing)
                        End Try
                    Else
                        ' Vendors with no rows get the delete alone, with no status event, no
                        ' cancel check and no inner Try. If this delete throws, the outer Try has
                        ' no Catch, and the method ends.
                        DeleteChildRecordFromDB("additionalcontactret", vendorItem.ListID)
                    End If
                Next
            Finally

            End Try
            '#2
            Try
                ' The contacts pass runs over every vendor again. A cancel during pass #1 ends the
                ' method before this point, so this pass only starts once pass #1 has finished.
                For Each vendorItem As Vendor In _vendorList
                    ' contactsRetList must not be Nothing, for the same reason as the list in pass
                    ' #1.
                    If vendorItem.contactsRetList.Count > 0 Then
                        Try
                            RaiseEvent StatusEvent("Sending to database: ContactsRet")
                            If gCancel Then
                                RaiseEvent CancelEvent()
                                Return
                            End If
                            ' Same order as pass #1: the vendor's contact rows are removed first,
                            ' then every contact in the list is inserted.
                            DeleteChildRecordFromDB("contactsret", vendorItem.ListID)
                            RaiseEvent StatusEvent("Sending to database: ContactsRet")

                            Dim totalCnt As Long = 0
                            Dim totalset As Long = vendorItem.contactsRetList.Count
                            ' Each contact row is inserted first, then that contact's additional
                            ' contacts are replaced under the contact's ListID.
                            For Each contactItem As ContactsRet In vendorItem.contactsRetList
                                ' Counts the contactsret rows with this contact's ListID and
                                ' leaves the result in numRecords. A missing ListID is looked up
                                ' as "", in the same way as the vendor check.
                                activeRecsql = "SELECT COUNT(*) FROM contactsret WHERE ListID = @ListID"
                                commandAccess = New System.Data.OleDb.OleDbCommand(activeRecsql, oConnAccess)
                                commandAccess.Parameters.AddWithValue("@ListID", If(contactItem.ListID, ""))
                                numRecords = commandAccess.ExecuteScalar()
                                commandAccess.Dispose()

                                ' The contact insert follows the vendor insert pattern. ListID
                                ' comes first with no comma, then each present field adds its
                                ' column, its placeholder and its parameter in one statement.
                                sqlColumns = ""
                                sqlParameters = ""
                                sqlCommand = "INSERT INTO contactsret ( "
                                commandAccess = New System.Data.OleDb.OleDbCommand
                                With commandAccess
                                    .Parameters.Clear()
                                    If contactItem.ListID <> "" Then .Parameters.AddWithValue("@ListID", contactItem.ListID) : sqlColumns &= "ListID" : sqlParameters &= "@ListID"
                                    ' Contact dates use the current culture, as for vendors. A
                                    ' value that cannot be read ends this vendor's remaining
                                    ' contacts at the Catch.
                                    If contactItem.TimeCreated <> "" Then .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(contactItem.TimeCreated)) : sqlColumns &= ",TimeCreated" : sqlParameters &= ",@TimeCreated"
                                    If contactItem.TimeModified <> "" Then .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(contactItem.TimeModified)) : sqlColumns &= ",TimeModified" : sqlParameters &= ",@TimeModified"
                                    If contactItem.EditSequence <> "" Then .Parameters.AddWithValue("@EditSequence", contactItem.EditSequence) : sqlColumns &= ",EditSequence" : sqlParameters &= ",@EditSequence"
                                    If contactItem.Contact <> "" Then .Parameters.AddWithValue("@Contact", contactItem.Contact) : sqlColumns &= ",Contact" : sqlParameters &= ",@Contact"
                                    If contactItem.Salutation <> "" Then .Parameters.AddWithValue("@Salutation", contactItem.Salutation) : sqlColumns &= ",Salutation" : sqlParameters &= ",@Salutation"
                                    If contactItem.FirstName <> "" Then .Parameters.AddWithValue("@FirstName", contactItem.FirstName) : sqlColumns &= ",FirstName" : sqlParameters &= ",@FirstName"
                                    If contactItem.MiddleName <> "" Then .Parameters.AddWithValue("@MiddleName", contactItem.MiddleName) : sqlColumns &= ",MiddleName" : sqlParameters &= ",@MiddleName"
                                    If contactItem.LastName <> "" Then .Parameters.AddWithValue("@LastName", contactItem.LastName) : sqlColumns &= ",LastName" : sqlParameters &= ",@LastName"
                                    If contactItem.JobTitle <> "" Then .Parameters.AddWithValue("@JobTitle", contactItem.JobTitle) : sqlColumns &= ",JobTitle" : sqlParameters &= ",@JobTitle"
                                    ' PARENT_IDKEY is whatever the contact item carries. This
                                    ' method does not fill it in from the vendor.
                                    If contactItem.PARENT_IDKEY <> "" Then .Parameters.AddWithValue("@PARENT_IDKEY", contactItem.PARENT_IDKEY) : sqlColumns &= ",PARENT_IDKEY" : sqlParameters &= ",@PARENT_IDKEY"
                                    If contactItem.SeqNum <> -1 Then .Parameters.AddWithValue("@SeqNum", contactItem.SeqNum.ToString) : sqlColumns &= ",SeqNum" : sqlParameters &= ",@SeqNum"
                                    sqlCommand &= sqlColumns & " ) VALUES ( " & sqlParameters & " )"
                                    .Connection = oConnAccess
                                    .CommandType = CommandType.Text
                                    .CommandText = sqlCommand
                                End With
                                ' The contact row is written before its additional contacts. If
                                ' one of those fails, the contact row itself stays.
                                commandAccess.ExecuteNonQuery()
                                commandAccess.Dispose()

                                ' Nested additional contacts are cleared by the contact's own
                                ' ListID, not the vendor's, so each contact's extra details are
                                ' replaced on their own. Each row is written with whatever
                                ' PARENT_IDKEY the item itself carries; the parent key is not
                                ' taken from contactItem here.
                                DeleteChildRecordFromDB("additionalcontactret", contactItem.ListID)
                                ' contactItem.additionalContactList must not be Nothing. For Each
                                ' over Nothing throws, the inner Catch logs it, and the remaining
                                ' contacts for this vendor are skipped.
                                For Each additionalcontactRet As AdditionalContact In contactItem.additionalContactList

                                    sqlColumns = ""
                                    sqlParameters = ""
                                    sqlCommand = "INSERT INTO additionalcontactret ( "
                                    commandAccess = New System.Data.OleDb.OleDbCommand
                                    With commandAccess
                                        .Parameters.Clear()
                                        If additionalcontactRet.ContactName <> "" Then .Parameters.AddWithValue("@ContactName", additionalcontactRet.ContactName) : sqlColumns &= "ContactName" : sqlParameters &= "@ContactName"
                                        If additionalcontactRet.ContactValue <> "" Then .Parameters.AddWithValue("@ContactValue", additionalcontactRet.ContactValue) : sqlColumns &= ",ContactValue" : sqlParameters &= ",@ContactValue"
                                        If additionalcontactRet.PARENT_IDKEY <> "" Then .Parameters.AddWithValue("@PARENT_IDKEY", additionalcontactRet.PARENT_IDKEY) : sqlColumns &= ",PARENT_IDKEY" : sqlParameters &= ",@PARENT_IDKEY"
                                        If additionalcontactRet.SeqNum <> -1 Then .Parameters.AddWithValue("@SeqNum", additionalcontactRet.SeqNum.ToString) : sqlColumns &= ",SeqNum" : sqlParameters &= ",@SeqNum"
                                        sqlCommand &= sqlColumns & " ) VALUES ( " & sqlParameters & " )"
                                        .Connection = oConnAccess
                                        .CommandType = CommandType.Text
                                        .CommandText = sqlCommand
                                    End With
                                    commandAccess.ExecuteNonQuery()
                                    commandAccess.Dispose()
                                Next
                            Next
                        Catch ex As Exception
                            ' The log names the vendor's ListID even when the failure came from a
                            ' nested additional contact. sqlCommand then shows which table's
                            ' statement was being built.
                            If commandAccess IsNot Nothing Then commandAccess.Dispose()
                            glog.LogEntry(gError, "Error Populating Access db. ListID:" & vendorItem.ListID & ". " & sqlCommand & " " & ex.Message, gMyName, False)
                            NewError(TableNameQB, "Populating Access", ex.Message, "", Nothing)
                        End Try
                    Else
                        ' As in pass #1, a vendor without contacts gets only the delete, outside
                        ' the inner Try.
                        DeleteChildRecordFromDB("contactsret", vendorItem.ListID)
                    End If
                Next
            Finally

            End Try
            '#3
            Try
                ' The notes pass has the same shape as pass #1. Each vendor has its rows deleted
                ' and then each note inserted, or only deleted when its list is empty.
                For Each vendorItem As Vendor In _vendorList
                    If vendorItem.AdditionalNotesRetList.Count > 0 Then
                        Try
                            RaiseEvent StatusEvent("Sending to database: AdditionalNotesRet")
                            If gCancel Then
                                RaiseEvent CancelEvent()
                                Return
                            End If
                            ' Same delete-then-insert order as the earlier passes, for the notes
                            ' table.
                            DeleteChildRecordFromDB("additionalnotesret", vendorItem.ListID)
                            RaiseEvent StatusEvent("Sending to database: AdditionalNotesRet")

                            Dim totalCnt As Long = 0
                            Dim totalset As Long = vendorItem.AdditionalNotesRetList.Count
                            ' A failure on one note skips the rest of that vendor's notes. Notes
                            ' already inserted, and the delete before them, stay in place.
                            For Each noteItem As AdditionalNotesRet In vendorItem.AdditionalNotesRetList

                                sqlColumns = ""
                                sqlParameters = ""
                                ' Fresh statement text for each note, so the columns named depend
                                ' only on this note's fields.
                                sqlCommand = "INSERT INTO additionalnotesret ( "
                                commandAccess = New System.Data.OleDb.OleDbCommand
                                With commandAccess
                                    .Parameters.Clear()
                                    ' Integer.Parse accepts only whole numbers within the Int32
                                    ' range. "12" binds as 12, while "12.0" or a value above
                                    ' 2147483647 throws and ends the notes for this vendor.
                                    If noteItem.NoteID <> "" Then .Parameters.AddWithValue("@NoteID", Integer.Parse(noteItem.NoteID)) : sqlColumns &= "NoteID" : sqlParameters &= "@NoteID"
                                    ' DateNote is parsed with the current culture, the same way as
                                    ' the vendor dates.
                                    If noteItem.DateNote <> "" Then .Parameters.AddWithValue("@DateNote", Convert.ToDateTime(noteItem.DateNote)) : sqlColumns &= ",DateNote" : sqlParameters &= ",@DateNote"
                                    If noteItem.Notes <> "" Then .Parameters.AddWithValue("@Notes", noteItem.Notes) : sqlColumns &= ",Notes" : sqlParameters &= ",@Notes"
                                    ' PARENT_IDKEY comes from the note item itself, not from the
                                    ' vendor.
                                    If noteItem.PARENT_IDKEY <> "" Then .Parameters.AddWithValue("@PARENT_IDKEY", noteItem.PARENT_IDKEY) : sqlColumns &= ",PARENT_IDKEY" : sqlParameters &= ",@PARENT_IDKEY"
                                    If noteItem.SeqNum <> -1 Then .Parameters.AddWithValue("@SeqNum", noteItem.SeqNum.ToString) : sqlColumns &= ",SeqNum" : sqlParameters &= ",@SeqNum"
                                    ' Example: with NoteID "7", Notes set and SeqNum 0, the text
                                    ' is "INSERT INTO additionalnotesret ( NoteID,Notes,SeqNum )
                                    ' VALUES ( @NoteID,@Notes,@SeqNum )". It is bound with 7 as an
                                    ' Integer, then the note text, then "0".
                                    sqlCommand &= sqlColumns & " ) VALUES ( " & sqlParameters & " )"
                                    .Connection = oConnAccess
                                    .CommandType = CommandType.Text
                                    .CommandText = sqlCommand
                                End With
                                commandAccess.ExecuteNonQuery()
                                commandAccess.Dispose()
                            Next
                        Catch ex As Exception
                            If commandAccess IsNot Nothing Then commandAccess.Dispose()
                            ' Same logging as the other passes, naming the vendor's ListID and the
                            ' statement text last built.
                            glog.LogEntry(gError, "Error Populating Access db. ListID:" & vendorItem.ListID & ". " & sqlCommand & " " & ex.Message, gMyName, False)
                            NewError(TableNameQB, "Populating Access", ex.Message, "", Nothing)
                        End Try
                    Else
                        ' Vendors without notes get only the delete, outside the inner Try.
                        DeleteChildRecordFromDB("additionalnotesret", vendorItem.ListID)
                    End If
                Next
            Finally

            End Try
            '#4
            Try
                ' The prefill pass walks every vendor once more. It is the last write this method
                ' makes, so prefill rows are replaced only after the vendor loop and the three
                ' earlier passes have finished.
                For Each vendorItem As Vendor In _vendorList
                    If vendorItem.prefillAccountRetList.Count > 0 Then
                        Try
                            RaiseEvent StatusEvent("Sending to database: PrefillAccountRef")
                            If gCancel Then
                                RaiseEvent CancelEvent()
                                Return
                            End If
                            ' Removed by the vendor's ListID. The rows inserted below carry the
                            ' account's own ListID and FullName, plus the PARENT_IDKEY set on each
                            ' item.
                            DeleteChildRecordFromDB("prefillaccountret", vendorItem.ListID)
                            RaiseEvent StatusEvent("Sending to database: PrefillAccountRef")

                            Dim totalCnt As Long = 0
                            Dim totalset As Long = vendorItem.prefillAccountRetList.Count
                            ' Each prefill account becomes one row, with ListID, FullName,
                            ' PARENT_IDKEY and SeqNum taken from the item.
                            For Each prefillItem As PrefillAccountRet In vendorItem.prefillAccountRetList
                                ' Only this pass reports per-row progress, and the counter
                                ' restarts for each vendor. A vendor with three accounts reports 1
                                ' of 3, 2 of 3, then 3 of 3. It uses the same event that carried
                                ' the vendor-level count earlier.
                                totalCnt = totalCnt + 1
                                ' RecordEvent carried gRecordSent and gtotalRecord earlier. After
                                ' this pass, the last report a listener gets is the final vendor's
                                ' prefill count, not the vendor total.
                                RaiseEvent RecordEvent(totalCnt, totalset)

                                sqlColumns = ""
                                sqlParameters = ""
                                sqlCommand = "INSERT INTO prefillaccountret ( "
                                commandAccess = New System.Data.OleDb.OleDbCommand
                                With commandAccess
                                    .Parameters.Clear()
                                    ' ListID leads the column list with no comma, so it must stay
                                    ' the first column appended.
                                    If prefillItem.ListID <> "" Then .Parameters.AddWithValue("@ListID", prefillItem.ListID) : sqlColumns &= "ListID" : sqlParameters &= "@ListID"
                                    ' FullName is bound as text, independent of ListID, so either
                                    ' can be stored without the other.
                                    If prefillItem.FullName <> "" Then .Parameters.AddWithValue("@FullName", prefillItem.FullName) : sqlColumns &= ",FullName" : sqlParameters &= ",@FullName"
                                    ' PARENT_IDKEY is taken from the item, not from the vendor
                                    ' whose ListID drove the delete above.
                                    If prefillItem.PARENT_IDKEY <> "" Then .Parameters.AddWithValue("@PARENT_IDKEY", prefillItem.PARENT_IDKEY) : sqlColumns &= ",PARENT_IDKEY" : sqlParameters &= ",@PARENT_IDKEY"
                                    If prefillItem.SeqNum <> -1 Then .Parameters.AddWithValue("@SeqNum", prefillItem.SeqNum.ToString) : sqlColumns &= ",SeqNum" : sqlParameters &= ",@SeqNum"
                                    ' Example: with ListID, FullName and SeqNum 1 set, the text is
                                    ' "INSERT INTO prefillaccountret ( ListID,FullName,SeqNum )
                                    ' VALUES ( @ListID,@FullName,@SeqNum )". It is bound in that
                                    ' order, with "1" as the last value.
                                    sqlCommand &= sqlColumns & " ) VALUES ( " & sqlParameters & " )"
                                    .Connection = oConnAccess
                                    .CommandType = CommandType.Text
                                    .CommandText = sqlCommand
                                End With
                                ' One statement per account. A failure here skips this vendor's
                                ' remaining accounts, while the rows already inserted stay.
                                commandAccess.ExecuteNonQuery()
                                commandAccess.Dispose()
                            Next
                        Catch ex As Exception
                            If commandAccess IsNot Nothing Then commandAccess.Dispose()
                            ' The log entry names the vendor's ListID and the prefill statement
                            ' that was being built.
                            glog.LogEntry(gError, "Error Populating Access db. ListID:" & vendorItem.ListID & ". " & sqlCommand & " " & ex.Message, gMyName, False)
                            NewError(TableNameQB, "Populating Access", ex.Message, "", Nothing)
                        End Try
                    Else
                        ' Vendors without prefill accounts have their stored rows deleted by the
                        ' vendor's ListID, outside the inner Try as in the other passes.
                        DeleteChildRecordFromDB("prefillaccountret", vendorItem.ListID)
                    End If
                Next
            Finally

            End Try
        End If
    End Sub

End Class
