Imports System.Data.OleDb
Imports Oracle.ManagedDataAccess.Client
Imports Oracle.ManagedDataAccess.Types
Imports DataProcessingBlocks
Imports DataProcessingBlocks.CSVProcessing
Imports DataProcessingBlocks.XMLProcessing
Imports EDI.Constant
Imports EDI.MAP
Imports EDI.File
Imports EDI.DB
Imports EDI.OracleDB
Imports System.Data.SqlClient
Imports Newtonsoft.Json.Linq

Partial Public Class Vendors


#Region "Populating Database"
    ''' <summary>
    ''' Writes each vendor to the vendor table, updating the row whose ListID already exists and
    ''' inserting one otherwise. When sub-table population is on, it then rewrites the four child
    ''' tables in four separate passes over the same list. A failure on one vendor is logged,
    ''' reported through NewError, and the loop goes on to the next vendor, so one bad record never
    ''' stops the batch. Cancelling returns at once, and rows already written stay in the database.
    ''' </summary>
    Private Sub MySQLServerPopulate(ByVal _vendorList As List(Of Vendor))
        ' strSQL holds only the COUNT lookups that decide between insert and update. The
        ' statements that write are built in ActionsString instead, so a change to a lookup never
        ' alters the text the catch blocks log.
        Dim strSQL As String = ""
        ' ActionsString holds the statement under construction. It is declared outside every Try
        ' because each catch logs it. It is reassigned at the start of each vendor and each child
        ' row, so the logged text normally belongs to the record being written when the failure
        ' happened.
        Dim ActionsString As String = ""
        ' sFieldStr and sValueStr are used only by INSERT statements: the vendor insert and every
        ' child-table insert. The UPDATE branch writes its SET list straight into ActionsString
        ' and leaves these two alone.
        Dim sFieldStr As String = ""
        Dim sValueStr As String = ""
        ' recCount is declared once, outside the loop, and starts at 0. It is not reset per
        ' vendor. A vendor that skips the existence check is routed by whatever count the last
        ' checked vendor left behind. For the first vendor that value is 0, which selects the
        ' insert.
        Dim recCount As Object = 0
        ' Vendors are written in list order, one statement each, and this loop opens no
        ' transaction. An empty list writes nothing here and gives the child passes nothing to do.
        ' A list that is Nothing throws at this For Each, before any Try, so that error reaches
        ' the caller instead of NewError.
        For Each objVendor In _vendorList
            ' The Try covers everything done for one vendor: the lookup, the parsing of typed
            ' fields and the single write. Parse errors and database errors are handled the same
            ' way, so in the log they differ only by their messages.
            Try
                ' Cancel is checked only between vendors, so a vendor already being written always
                ' finishes. Returning here also skips every child-table pass.
                If gCancel = True Then
                    ' The caller learns of the cancel through CancelEvent before the method
                    ' returns. Nothing is left half-done at this point, because each earlier
                    ' vendor was written by its own completed statement and no statement is
                    ' running.
                    RaiseEvent CancelEvent()
                    Return
                End If
                ' gRecordSent is raised before the write, so it counts attempted vendors,
                ' including ones that then fail.
                gRecordSent += 1
                ' Clearing ActionsString here matters for the log. If the lookup below throws, the
                ' catch records an empty statement rather than the SQL left over from the previous
                ' vendor.
                ActionsString = ""
                ' StatusEvent is raised with the same text for every vendor, so listeners get one
                ' message per vendor, not one per field or statement.
                RaiseEvent StatusEvent("Sending to database: Vendor")
                ' Progress reports gRecordSent against gtotalRecord. This method reads
                ' gtotalRecord but never sets it.
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' The existence check runs only when user data fields are supported, gAppendData
                ' is empty or a refresh is writing.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    ' Any count above zero sends the vendor to the update. If the table held two
                    ' rows with the same ListID, the count would be 2, the update would be chosen,
                    ' and its WHERE clause would change both rows.
                    strSQL = "SELECT COUNT(*) FROM vendor WHERE ListID = @ListID"
                    ' commandMySQL is a shared field. Each new command built in this method
                    ' replaces the previous reference.
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(strSQL, oConnMySQL)
                    ' The ListID travels as a parameter, so quotes or other SQL characters inside
                    ' it cannot alter the query text.
                    commandMySQL.Parameters.AddWithValue("@ListID", objVendor.ListID)
                    ' COUNT(*) comes back boxed in an Object. The comparison below relies on late
                    ' binding to compare it with zero.
                    recCount = commandMySQL.ExecuteScalar
                    ' The command is disposed as soon as the scalar is read. recCount already
                    ' holds the boxed result, so nothing from this command is needed afterwards.
                    commandMySQL.Dispose()
                End If
                ' A count above zero means a row with this ListID exists and is updated. Otherwise
                ' a new row is inserted.
                If recCount > 0 Then
                    ' The SET clause starts with a trailing space and no column. The first
                    ' fragment appended is either TimeCreated without a comma, or a later field
                    ' that brings its own leading comma. The Replace call near the end of this
                    ' branch removes that stray comma in the second case.
                    ActionsString = "UPDATE vendor Set "

                    ' A bare command is created with no connection and no text. Parameters are
                    ' attached while the SET list grows. Connection, command type and text are
                    ' assigned only after the whole statement is known.
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand

                    With commandMySQL
                        ' The command was just created, so Clear finds nothing to remove. The
                        ' parameter list starts empty for each vendor in any case.
                        .Parameters.Clear()


                        ' Each field below is added only when its text is not empty, so an empty
                        ' value from the accounting system leaves the stored column as it was
                        ' instead of clearing it. Each parameter and its "name=@name" fragment are
                        ' added together. A placeholder without its parameter, or a parameter
                        ' without its placeholder, breaks the command.
                        If objVendor.TimeCreated <> "" Then
                            ' Convert.ToDateTime, ToBoolean and ToDecimal throw on text they
                            ' cannot parse. The catch at the end of this vendor then logs the
                            ' error, and no row is written for the vendor. Date parsing follows
                            ' the current culture, so the same text can give another date, or
                            ' fail, on a machine with different regional settings.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(objVendor.TimeCreated))
                            ' TimeCreated is the only fragment without a leading comma, because it
                            ' is the only field that can come directly after "Set ". The space
                            ' before its equals sign is ignored by SQL, so it behaves like the
                            ' other fragments.
                            ActionsString = ActionsString & "TimeCreated =@TimeCreated"
                        End If


                        If objVendor.TimeModified <> "" Then
                            ' TimeModified is parsed the same way as TimeCreated, so both dates in
                            ' one row follow the same culture rules and fail on the same kinds of
                            ' text.
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(objVendor.TimeModified))
                            ActionsString = ActionsString & ",TimeModified=@TimeModified"
                        End If


                        If objVendor.EditSequence <> "" Then
                            ' EditSequence is passed as text exactly as received. Nothing here
                            ' parses it or compares it with the stored value before overwriting.
                            .Parameters.AddWithValue("@EditSequence", objVendor.EditSequence)
                            ActionsString = ActionsString & ",EditSequence=@EditSequence"
                        End If


                        If objVendor.Name <> "" Then
                            ' Name and the other plain text fields go to the parameter unchanged.
                            ' AddWithValue takes the parameter type from the .NET value, so these
                            ' travel as strings, while the converted fields travel as DateTime,
                            ' Boolean or Decimal.
                            .Parameters.AddWithValue("@Name", objVendor.Name)
                            ActionsString = ActionsString & ",Name=@Name"
                        End If


                        ' Convert.ToBoolean accepts only "True" or "False", in any case and with
                        ' surrounding white space. Text such as "1" or "yes" throws and drops this
                        ' vendor.
                        If objVendor.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(objVendor.IsActive))
                            ActionsString = ActionsString & ",IsActive=@IsActive"
                        End If


                        If objVendor.ClassRef_ListID <> "" Then
                            ' ClassRef_ListID and ClassRef_FullName are tested separately. If only
                            ' one arrives, only that column changes, and the row can end up with a
                            ' ListID from this sync beside a FullName from an earlier one. The
                            ' other ListID and FullName pairs further down follow the same rule.
                            .Parameters.AddWithValue("@ClassRef_ListID", objVendor.ClassRef_ListID)
                            ActionsString = ActionsString & ",ClassRef_ListID=@ClassRef_ListID"
                        End If


                        If objVendor.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", objVendor.ClassRef_FullName)
                            ActionsString = ActionsString & ",ClassRef_FullName=@ClassRef_FullName"
                        End If


                        If objVendor.IsTaxAgency <> "" Then
                            ' IsTaxAgency goes through Convert.ToBoolean like IsActive. Text such
                            ' as "false" stores false. An empty value leaves the column untouched
                            ' rather than setting it to false.
                            .Parameters.AddWithValue("@IsTaxAgency", Convert.ToBoolean(objVendor.IsTaxAgency))
                            ActionsString = ActionsString & ",IsTaxAgency=@IsTaxAgency"
                        End If


                        If objVendor.CompanyName <> "" Then
                            ' CompanyName begins the name and title fields. Each is checked alone,
                            ' so a sync can change FirstName while a stored MiddleName stays as it
                            ' was.
                            .Parameters.AddWithValue("@CompanyName", objVendor.CompanyName)
                            ActionsString = ActionsString & ",CompanyName=@CompanyName"
                        End If


                        If objVendor.Salutation <> "" Then
                            .Parameters.AddWithValue("@Salutation", objVendor.Salutation)
                            ActionsString = ActionsString & ",Salutation=@Salutation"
                        End If


                        If objVendor.FirstName <> "" Then
                            .Parameters.AddWithValue("@FirstName", objVendor.FirstName)
                            ActionsString = ActionsString & ",FirstName=@FirstName"
                        End If


                        If objVendor.MiddleName <> "" Then
                            .Parameters.AddWithValue("@MiddleName", objVendor.MiddleName)
                            ActionsString = ActionsString & ",MiddleName=@MiddleName"
                        End If


                        If objVendor.LastName <> "" Then
                            .Parameters.AddWithValue("@LastName", objVendor.LastName)
                            ActionsString = ActionsString & ",LastName=@LastName"
                        End If


                        If objVendor.JobTitle <> "" Then
                            .Parameters.AddWithValue("@JobTitle", objVendor.JobTitle)
                            ActionsString = ActionsString & ",JobTitle=@JobTitle"
                        End If


                        If objVendor.VendorAddress_Addr1 <> "" Then
                            ' Each address line is tested on its own. For example, a stored
                            ' VendorAddress_Addr2 of "Suite 4" with an empty incoming Addr2 stays
                            ' "Suite 4", because no fragment for that column is added.
                            .Parameters.AddWithValue("@VendorAddress_Addr1", objVendor.VendorAddress_Addr1)
                            ActionsString = ActionsString & ",VendorAddress_Addr1=@VendorAddress_Addr1"
                        End If


                        If objVendor.VendorAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr2", objVendor.VendorAddress_Addr2)
                            ActionsString = ActionsString & ",VendorAddress_Addr2=@VendorAddress_Addr2"
                        End If

                        If objVendor.VendorAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr3", objVendor.VendorAddress_Addr3)
                            ActionsString = ActionsString & ",VendorAddress_Addr3=@VendorAddress_Addr3"
                        End If


                        ' For a String, > "" is true for every non-empty value and false for both
                        ' "" and Nothing. This test therefore selects the same cases as the <> ""
                        ' used on the neighbouring fields.
                        If objVendor.VendorAddress_Addr4 > "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr4", objVendor.VendorAddress_Addr4)
                            ActionsString = ActionsString & ",VendorAddress_Addr4=@VendorAddress_Addr4"
                        End If


                        If objVendor.VendorAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr5", objVendor.VendorAddress_Addr5)
                            ActionsString = ActionsString & ",VendorAddress_Addr5=@VendorAddress_Addr5"
                        End If


                        If objVendor.VendorAddress_City <> "" Then
                            ' City, State, PostalCode and Country are passed as strings.
                            ' PostalCode is never converted to a number, so a code such as "01234"
                            ' keeps its leading zero.
                            .Parameters.AddWithValue("@VendorAddress_City", objVendor.VendorAddress_City)
                            ActionsString = ActionsString & ",VendorAddress_City=@VendorAddress_City"
                        End If


                        If objVendor.VendorAddress_State <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_State", objVendor.VendorAddress_State)
                            ActionsString = ActionsString & ",VendorAddress_State=@VendorAddress_State"
                        End If


                        If objVendor.VendorAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_PostalCode", objVendor.VendorAddress_PostalCode)
                            ActionsString = ActionsString & ",VendorAddress_PostalCode=@VendorAddress_PostalCode"
                        End If


                        If objVendor.VendorAddress_Country <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Country", objVendor.VendorAddress_Country)
                            ActionsString = ActionsString & ",VendorAddress_Country=@VendorAddress_Country"
                        End If


                        If objVendor.VendorAddress_Note <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Note", objVendor.VendorAddress_Note)
                            ActionsString = ActionsString & ",VendorAddress_Note=@VendorAddress_Note"
                        End If

                        If objVendor.ShipAddress_Addr1 <> "" Then
                            ' The ship address block repeats the vendor address block column for
                            ' column under the ShipAddress_ prefix. Its fields are likewise kept
                            ' when the incoming value is empty.
                            .Parameters.AddWithValue("@ShipAddress_Addr1", objVendor.ShipAddress_Addr1)
                            ActionsString = ActionsString & ",ShipAddress_Addr1=@ShipAddress_Addr1"
                        End If


                        If objVendor.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", objVendor.ShipAddress_Addr2)
                            ActionsString = ActionsString & ",ShipAddress_Addr2=@ShipAddress_Addr2"
                        End If


                        If objVendor.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", objVendor.ShipAddress_Addr3)
                            ActionsString = ActionsString & ",ShipAddress_Addr3=@ShipAddress_Addr3"
                        End If


                        If objVendor.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", objVendor.ShipAddress_Addr4)
                            ActionsString = ActionsString & ",ShipAddress_Addr4=@ShipAddress_Addr4"
                        End If


                        If objVendor.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", objVendor.ShipAddress_Addr5)
                            ActionsString = ActionsString & ",ShipAddress_Addr5=@ShipAddress_Addr5"
                        End If


                        If objVendor.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", objVendor.ShipAddress_City)
                            ActionsString = ActionsString & ",ShipAddress_City=@ShipAddress_City"
                        End If


                        If objVendor.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", objVendor.ShipAddress_State)
                            ActionsString = ActionsString & ",ShipAddress_State=@ShipAddress_State"
                        End If


                        If objVendor.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", objVendor.ShipAddress_PostalCode)
                            ActionsString = ActionsString & ",ShipAddress_PostalCode=@ShipAddress_PostalCode"
                        End If


                        If objVendor.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", objVendor.ShipAddress_Country)
                            ActionsString = ActionsString & ",ShipAddress_Country=@ShipAddress_Country"
                        End If


                        If objVendor.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", objVendor.ShipAddress_Note)
                            ActionsString = ActionsString & ",ShipAddress_Note=@ShipAddress_Note"
                        End If


                        If objVendor.Phone <> "" Then
                            ' Phone, Mobile, Pager, AltPhone and Fax are stored as the text
                            ' received. This method does no formatting or validation on them.
                            .Parameters.AddWithValue("@Phone", objVendor.Phone)
                            ActionsString = ActionsString & ",Phone=@Phone"
                        End If


                        If objVendor.Mobile <> "" Then
                            .Parameters.AddWithValue("@Mobile", objVendor.Mobile)
                            ActionsString = ActionsString & ",Mobile=@Mobile"
                        End If


                        If objVendor.Pager <> "" Then
                            .Parameters.AddWithValue("@Pager", objVendor.Pager)
                            ActionsString = ActionsString & ",Pager=@Pager"
                        End If


                        If objVendor.AltPhone <> "" Then
                            .Parameters.AddWithValue("@AltPhone", objVendor.AltPhone)
                            ActionsString = ActionsString & ",AltPhone=@AltPhone"
                        End If


                        If objVendor.Fax <> "" Then
                            .Parameters.AddWithValue("@Fax", objVendor.Fax)
                            ActionsString = ActionsString & ",Fax=@Fax"
                        End If


                        If objVendor.Email <> "" Then
                            ' Email and Cc are plain text columns. Nothing in this method checks
                            ' their form before writing.
                            .Parameters.AddWithValue("@Email", objVendor.Email)
                            ActionsString = ActionsString & ",Email=@Email"
                        End If


                        If objVendor.Cc <> "" Then
                            .Parameters.AddWithValue("@Cc", objVendor.Cc)
                            ActionsString = ActionsString & ",Cc=@Cc"
                        End If


                        If objVendor.Contact <> "" Then
                            .Parameters.AddWithValue("@Contact", objVendor.Contact)
                            ActionsString = ActionsString & ",Contact=@Contact"
                        End If


                        If objVendor.AltContact <> "" Then
                            .Parameters.AddWithValue("@AltContact", objVendor.AltContact)
                            ActionsString = ActionsString & ",AltContact=@AltContact"
                        End If


                        If objVendor.NameOnCheck <> "" Then
                            ' NameOnCheck and AccountNumber are written as text. AccountNumber is
                            ' never converted, so its digits and any leading zeros reach the
                            ' column unchanged.
                            .Parameters.AddWithValue("@NameOnCheck", objVendor.NameOnCheck)
                            ActionsString = ActionsString & ",NameOnCheck=@NameOnCheck"
                        End If


                        If objVendor.AccountNumber <> "" Then
                            .Parameters.AddWithValue("@AccountNumber", objVendor.AccountNumber)
                            ActionsString = ActionsString & ",AccountNumber=@AccountNumber"
                        End If


                        If objVendor.Notes <> "" Then
                            ' Notes on the vendor row is one text column. It is separate from the
                            ' additionalnotesret rows written in the third child pass.
                            .Parameters.AddWithValue("@Notes", objVendor.Notes)
                            ActionsString = ActionsString & ",Notes=@Notes"
                        End If


                        If objVendor.VendorTypeRef_ListID <> "" Then
                            ' VendorTypeRef and TermsRef are ListID and FullName pairs. Each
                            ' member is tested and written on its own, as with ClassRef.
                            .Parameters.AddWithValue("@VendorTypeRef_ListID", objVendor.VendorTypeRef_ListID)
                            ActionsString = ActionsString & ",VendorTypeRef_ListID=@VendorTypeRef_ListID"
                        End If


                        If objVendor.VendorTypeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VendorTypeRef_FullName", objVendor.VendorTypeRef_FullName)
                            ActionsString = ActionsString & ",VendorTypeRef_FullName=@VendorTypeRef_FullName"
                        End If


                        If objVendor.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", objVendor.TermsRef_ListID)
                            ActionsString = ActionsString & ",TermsRef_ListID=@TermsRef_ListID"
                        End If


                        If objVendor.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", objVendor.TermsRef_FullName)
                            ActionsString = ActionsString & ",TermsRef_FullName=@TermsRef_FullName"
                        End If


                        If objVendor.CreditLimit <> "" Then
                            ' Convert.ToDecimal follows the invariant culture, so "1,500.00"
                            ' parses the same whatever the machine's decimal and group separators.
                            .Parameters.AddWithValue("@CreditLimit", Convert.ToDecimal(objVendor.CreditLimit, System.Globalization.CultureInfo.InvariantCulture))
                            ActionsString = ActionsString & ",CreditLimit=@CreditLimit"
                        End If


                        If objVendor.VendorTaxIdent <> "" Then
                            ' VendorTaxIdent is passed as text with no conversion.
                            .Parameters.AddWithValue("@VendorTaxIdent", objVendor.VendorTaxIdent)
                            ActionsString = ActionsString & ",VendorTaxIdent=@VendorTaxIdent"
                        End If


                        If objVendor.IsVendorEligibleFor1099 <> "" Then
                            ' IsVendorEligibleFor1099 is one of the fields converted with
                            ' Convert.ToBoolean, so it accepts and rejects the same text as
                            ' IsActive.
                            .Parameters.AddWithValue("@IsVendorEligibleFor1099", Convert.ToBoolean(objVendor.IsVendorEligibleFor1099))
                            ActionsString = ActionsString & ",IsVendorEligibleFor1099=@IsVendorEligibleFor1099"
                        End If


                        If objVendor.Balance <> "" Then
                            ' Balance uses the same invariant-culture parse as CreditLimit. For
                            ' example, "-250.75" becomes the decimal -250.75 on any machine,
                            ' because the number style used allows a leading sign.
                            .Parameters.AddWithValue("@Balance", Convert.ToDecimal(objVendor.Balance, System.Globalization.CultureInfo.InvariantCulture))
                            ActionsString = ActionsString & ",Balance=@Balance"
                        End If


                        If objVendor.BillingRateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@BillingRateRef_ListID", objVendor.BillingRateRef_ListID)
                            ActionsString = ActionsString & ",BillingRateRef_ListID=@BillingRateRef_ListID"
                        End If


                        If objVendor.BillingRateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@BillingRateRef_FullName", objVendor.BillingRateRef_FullName)
                            ActionsString = ActionsString & ",BillingRateRef_FullName=@BillingRateRef_FullName"
                        End If


                        If objVendor.ExternalGUID <> "" Then
                            ' ExternalGUID is passed as the string received, not parsed into a
                            ' Guid. Its text format is whatever the source supplied.
                            .Parameters.AddWithValue("@ExternalGUID", objVendor.ExternalGUID)
                            ActionsString = ActionsString & ",ExternalGUID=@ExternalGUID"
                        End If


                        If objVendor.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", objVendor.SalesTaxCodeRef_ListID)
                            ActionsString = ActionsString & ",SalesTaxCodeRef_ListID=@SalesTaxCodeRef_ListID"
                        End If


                        If objVendor.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", objVendor.SalesTaxCodeRef_FullName)
                            ActionsString = ActionsString & ",SalesTaxCodeRef_FullName=@SalesTaxCodeRef_FullName"
                        End If


                        If objVendor.OpenBalanceDate <> "" Then
                            ' OpenBalanceDate is the third field parsed with Convert.ToDateTime,
                            ' after TimeCreated and TimeModified. It shares their dependence on
                            ' the current culture.
                            .Parameters.AddWithValue("@OpenBalanceDate", Convert.ToDateTime(objVendor.OpenBalanceDate))
                            ActionsString = ActionsString & ",OpenBalanceDate=@OpenBalanceDate"
                        End If


                        If objVendor.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", objVendor.CurrencyRef_ListID)
                            ActionsString = ActionsString & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If


                        If objVendor.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", objVendor.CurrencyRef_FullName)
                            ActionsString = ActionsString & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If


                        If objVendor.SalesTaxCountry <> "" Then
                            ' SalesTaxCountry and the tax fields after it keep the
                            ' empty-means-keep rule. The Is fields among them are converted to
                            ' Boolean, and the rest are sent as text.
                            .Parameters.AddWithValue("@SalesTaxCountry", objVendor.SalesTaxCountry)
                            ActionsString = ActionsString & ",SalesTaxCountry=@SalesTaxCountry"
                        End If


                        If objVendor.IsSalesTaxAgency <> "" Then
                            .Parameters.AddWithValue("@IsSalesTaxAgency", Convert.ToBoolean(objVendor.IsSalesTaxAgency))
                            ActionsString = ActionsString & ",IsSalesTaxAgency=@IsSalesTaxAgency"
                        End If


                        If objVendor.SalesTaxReturnRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxReturnRef_ListID", objVendor.SalesTaxReturnRef_ListID)
                            ActionsString = ActionsString & ",SalesTaxReturnRef_ListID=@SalesTaxReturnRef_ListID"
                        End If


                        If objVendor.SalesTaxReturnRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxReturnRef_FullName", objVendor.SalesTaxReturnRef_FullName)
                            ActionsString = ActionsString & ",SalesTaxReturnRef_FullName=@SalesTaxReturnRef_FullName"
                        End If


                        If objVendor.TaxRegistrationNumber <> "" Then
                            .Parameters.AddWithValue("@TaxRegistrationNumber", objVendor.TaxRegistrationNumber)
                            ActionsString = ActionsString & ",TaxRegistrationNumber=@TaxRegistrationNumber"
                        End If


                        If objVendor.ReportingPeriod <> "" Then
                            ' ReportingPeriod is stored as text exactly as received, with no
                            ' parsing into a number or date.
                            .Parameters.AddWithValue("@ReportingPeriod", objVendor.ReportingPeriod)
                            ActionsString = ActionsString & ",ReportingPeriod=@ReportingPeriod"
                        End If


                        If objVendor.IsTaxTrackedOnPurchases <> "" Then
                            ' IsTaxTrackedOnPurchases, IsTaxTrackedOnSales and IsTaxOnTax are the
                            ' last Boolean conversions in this branch. A bad value in any of them
                            ' drops the whole vendor.
                            .Parameters.AddWithValue("@IsTaxTrackedOnPurchases", Convert.ToBoolean(objVendor.IsTaxTrackedOnPurchases))
                            ActionsString = ActionsString & ",IsTaxTrackedOnPurchases=@IsTaxTrackedOnPurchases"
                        End If


                        If objVendor.TaxOnPurchasesAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TaxOnPurchasesAccountRef_ListID", objVendor.TaxOnPurchasesAccountRef_ListID)
                            ActionsString = ActionsString & ",TaxOnPurchasesAccountRef_ListID=@TaxOnPurchasesAccountRef_ListID"
                        End If


                        If objVendor.TaxOnPurchasesAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TaxOnPurchasesAccountRef_FullName", objVendor.TaxOnPurchasesAccountRef_FullName)
                            ActionsString = ActionsString & ",TaxOnPurchasesAccountRef_FullName=@TaxOnPurchasesAccountRef_FullName"
                        End If


                        If objVendor.IsTaxTrackedOnSales <> "" Then
                            .Parameters.AddWithValue("@IsTaxTrackedOnSales", Convert.ToBoolean(objVendor.IsTaxTrackedOnSales))
                            ActionsString = ActionsString & ",IsTaxTrackedOnSales=@IsTaxTrackedOnSales"
                        End If


                        If objVendor.TaxOnSalesAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TaxOnSalesAccountRef_ListID", objVendor.TaxOnSalesAccountRef_ListID)
                            ActionsString = ActionsString & ",TaxOnSalesAccountRef_ListID=@TaxOnSalesAccountRef_ListID"
                        End If


                        If objVendor.TaxOnSalesAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TaxOnSalesAccountRef_FullName", objVendor.TaxOnSalesAccountRef_FullName)
                            ActionsString = ActionsString & ",TaxOnSalesAccountRef_FullName=@TaxOnSalesAccountRef_FullName"
                        End If


                        If objVendor.IsTaxOnTax <> "" Then
                            .Parameters.AddWithValue("@IsTaxOnTax", Convert.ToBoolean(objVendor.IsTaxOnTax))
                            ActionsString = ActionsString & ",IsTaxOnTax=@IsTaxOnTax"
                        End If


                        If objVendor.CustomField1 <> "" Then
                            ' CustomField1 to CustomField15 are plain text, each checked alone. An
                            ' empty custom field at the source never clears the stored one through
                            ' this update.
                            .Parameters.AddWithValue("@CustomField1", objVendor.CustomField1)
                            ActionsString = ActionsString & ",CustomField1=@CustomField1"
                        End If


                        If objVendor.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", objVendor.CustomField2)
                            ActionsString = ActionsString & ",CustomField2=@CustomField2"
                        End If


                        If objVendor.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", objVendor.CustomField3)
                            ActionsString = ActionsString & ",CustomField3=@CustomField3"
                        End If


                        If objVendor.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", objVendor.CustomField4)
                            ActionsString = ActionsString & ",CustomField4=@CustomField4"
                        End If


                        If objVendor.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", objVendor.CustomField5)
                            ActionsString = ActionsString & ",CustomField5=@CustomField5"
                        End If


                        If objVendor.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", objVendor.CustomField6)
                            ActionsString = ActionsString & ",CustomField6=@CustomField6"
                        End If


                        If objVendor.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", objVendor.CustomField7)
                            ActionsString = ActionsString & ",CustomField7=@CustomField7"
                        End If


                        If objVendor.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", objVendor.CustomField8)
                            ActionsString = ActionsString & ",CustomField8=@CustomField8"
                        End If


                        If objVendor.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", objVendor.CustomField9)
                            ActionsString = ActionsString & ",CustomField9=@CustomField9"
                        End If


                        If objVendor.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", objVendor.CustomField10)
                            ActionsString = ActionsString & ",CustomField10=@CustomField10"
                        End If


                        If objVendor.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", objVendor.CustomField11)
                            ActionsString = ActionsString & ",CustomField11=@CustomField11"
                        End If


                        If objVendor.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", objVendor.CustomField12)
                            ActionsString = ActionsString & ",CustomField12=@CustomField12"
                        End If


                        If objVendor.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", objVendor.CustomField13)
                            ActionsString = ActionsString & ",CustomField13=@CustomField13"
                        End If


                        If objVendor.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", objVendor.CustomField14)
                            ActionsString = ActionsString & ",CustomField14=@CustomField14"
                        End If


                        If objVendor.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", objVendor.CustomField15)
                            ActionsString = ActionsString & ",CustomField15=@CustomField15"
                        End If


                        ' LSData is set to an empty string on every update, whatever the vendor
                        ' holds. The insert branch never sets it.
                        .Parameters.AddWithValue("@LSData", "")
                        ' This fragment is added unconditionally, so the SET clause always has at
                        ' least one assignment, even when every other field of the vendor is
                        ' empty.
                        ActionsString = ActionsString & ",LSData=@LSData"
                        ' UserData is written only when present, so a stored value survives a sync
                        ' that brings none.
                        If objVendor.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", objVendor.UserData)
                            ActionsString = ActionsString & ",UserData=@UserData"
                        End If


                        ' The row to change is found by ListID alone. The same key drives the
                        ' existence check above and the child-table deletes further down.
                        .Parameters.AddWithValue("@ListID", If(objVendor.ListID, ""))
                        ' The WHERE clause is appended last and starts with a space, because no
                        ' fragment ends with one. When ListID is Nothing, If() supplies "" as the
                        ' parameter value, so the placeholder always has a matching parameter.
                        ActionsString = ActionsString & " WHERE ListID=@ListID"
                        ' Worked example: with TimeCreated empty and Name "Vendor A", the text is
                        ' "UPDATE vendor Set ,Name=@Name,LSData=@LSData WHERE ListID=@ListID". The
                        ' Replace turns it into "UPDATE vendor Set Name=@Name,LSData=@LSData WHERE
                        ' ListID=@ListID". When TimeCreated is set, no comma follows "Set " and
                        ' nothing changes.
                        ActionsString = ActionsString.Replace("UPDATE vendor Set ,", "UPDATE vendor Set ")

                        ' ExecuteNonQuery needs oConnMySQL to be open already. This method never
                        ' opens or closes it.
                        .Connection = oConnMySQL
                        ' CommandType.Text makes the driver treat CommandText as a SQL statement,
                        ' not as the name of a stored procedure.
                        .CommandType = CommandType.Text
                        ' CommandText is assigned only after every parameter is in place, so the
                        ' placeholders and the parameter collection come from the same pass over
                        ' the fields.
                        .CommandText = ActionsString
                    End With

                    ' gRowsUpdated is raised once the statement executes without throwing. It does
                    ' not count rows the server reports as changed.
                    commandMySQL.ExecuteNonQuery()
                    ' If ExecuteNonQuery throws, control jumps to the catch, and neither this
                    ' Dispose nor the counter below runs. The catch disposes the command instead.
                    commandMySQL.Dispose()
                    gRowsUpdated = gRowsUpdated + 1

                Else

                    ' Both lists are cleared for each vendor so that no columns from the previous
                    ' insert carry into this one.
                    sFieldStr = ""
                    sValueStr = ""
                    ' The column list and the value list are built side by side and must grow in
                    ' the same order, so that the nth column lines up with the nth placeholder.
                    ' For example, with only ListID and Name set, the statement becomes "INSERT
                    ' INTO vendor ( ListID,Name ) VALUES ( @ListID,@Name )".
                    ActionsString = "INSERT INTO vendor ( "
                    ' A fresh command is built for the insert. The lookup command was already
                    ' disposed and is not reused.
                    commandMySQL = New MySql.Data.MySqlClient.MySqlCommand

                    With commandMySQL
                        ' Clear on the new command has nothing to remove. The parameter list is
                        ' empty for every insert.
                        .Parameters.Clear()


                        ' ListID is the first entry and takes no leading comma. Every later field
                        ' adds its own comma before its name.
                        If objVendor.ListID <> "" Then

                            ' When set, ListID is written to the new row. It is the same key the
                            ' lookup searched for, so a later sync of this vendor finds the row
                            ' and updates it.
                            .Parameters.AddWithValue("@ListID", objVendor.ListID)
                            sFieldStr = sFieldStr & "ListID"
                            sValueStr = sValueStr & "@ListID"

                        End If

                        If objVendor.TimeCreated <> "" Then

                            ' The insert parses dates, Booleans and decimals exactly as the update
                            ' branch does. A value that fails in one branch fails in the other,
                            ' and the vendor is logged rather than written.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(objVendor.TimeCreated))
                            sFieldStr = sFieldStr & ",TimeCreated"
                            sValueStr = sValueStr & ",@TimeCreated"

                        End If


                        If objVendor.TimeModified <> "" Then

                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(objVendor.TimeModified))
                            sFieldStr = sFieldStr & ",TimeModified"
                            sValueStr = sValueStr & ",@TimeModified"

                        End If

                        If objVendor.EditSequence <> "" Then

                            ' EditSequence is stored as received, so the new row holds the value
                            ' the source sent.
                            .Parameters.AddWithValue("@EditSequence", objVendor.EditSequence)
                            sFieldStr = sFieldStr & ",EditSequence"
                            sValueStr = sValueStr & ",@EditSequence"

                        End If

                        If objVendor.Name <> "" Then

                            ' Name is added only when it is not empty. A vendor with no Name gets
                            ' a row without that column, which then holds whatever default the
                            ' table defines.
                            .Parameters.AddWithValue("@Name", objVendor.Name)
                            sFieldStr = sFieldStr & ",Name"
                            sValueStr = sValueStr & ",@Name"

                        End If

                        If objVendor.IsActive <> "" Then

                            ' Boolean fields reach the driver as Boolean values, not text, because
                            ' AddWithValue takes its type from the converted value.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(objVendor.IsActive))
                            sFieldStr = sFieldStr & ",IsActive"
                            sValueStr = sValueStr & ",@IsActive"

                        End If

                        If objVendor.ClassRef_ListID <> "" Then

                            ' ClassRef_ListID and ClassRef_FullName are independent here as well.
                            ' A new row can receive one without the other.
                            .Parameters.AddWithValue("@ClassRef_ListID", objVendor.ClassRef_ListID)
                            sFieldStr = sFieldStr & ",ClassRef_ListID"
                            sValueStr = sValueStr & ",@ClassRef_ListID"

                        End If

                        If objVendor.ClassRef_FullName <> "" Then

                            .Parameters.AddWithValue("@ClassRef_FullName", objVendor.ClassRef_FullName)
                            sFieldStr = sFieldStr & ",ClassRef_FullName"
                            sValueStr = sValueStr & ",@ClassRef_FullName"

                        End If

                        If objVendor.IsTaxAgency <> "" Then

                            .Parameters.AddWithValue("@IsTaxAgency", Convert.ToBoolean(objVendor.IsTaxAgency))
                            sFieldStr = sFieldStr & ",IsTaxAgency"
                            sValueStr = sValueStr & ",@IsTaxAgency"

                        End If

                        If objVendor.CompanyName <> "" Then

                            ' CompanyName through JobTitle repeat the name fields of the update
                            ' branch in the same order. Each block appends its column and its
                            ' placeholder together, which keeps the two lists matched.
                            .Parameters.AddWithValue("@CompanyName", objVendor.CompanyName)
                            sFieldStr = sFieldStr & ",CompanyName"
                            sValueStr = sValueStr & ",@CompanyName"

                        End If

                        If objVendor.Salutation <> "" Then

                            .Parameters.AddWithValue("@Salutation", objVendor.Salutation)
                            sFieldStr = sFieldStr & ",Salutation"
                            sValueStr = sValueStr & ",@Salutation"

                        End If

                        If objVendor.FirstName <> "" Then

                            .Parameters.AddWithValue("@FirstName", objVendor.FirstName)
                            sFieldStr = sFieldStr & ",FirstName"
                            sValueStr = sValueStr & ",@FirstName"

                        End If

                        If objVendor.MiddleName <> "" Then

                            .Parameters.AddWithValue("@MiddleName", objVendor.MiddleName)
                            sFieldStr = sFieldStr & ",MiddleName"
                            sValueStr = sValueStr & ",@MiddleName"

                        End If

                        If objVendor.LastName <> "" Then

                            .Parameters.AddWithValue("@LastName", objVendor.LastName)
                            sFieldStr = sFieldStr & ",LastName"
                            sValueStr = sValueStr & ",@LastName"

                        End If

                        If objVendor.JobTitle <> "" Then

                            .Parameters.AddWithValue("@JobTitle", objVendor.JobTitle)
                            sFieldStr = sFieldStr & ",JobTitle"
                            sValueStr = sValueStr & ",@JobTitle"

                        End If

                        If objVendor.VendorAddress_Addr1 <> "" Then

                            ' Each address column and its placeholder are appended in the same
                            ' block. That is what keeps the lists aligned. Moving either line into
                            ' another block would put later values into the wrong columns.
                            .Parameters.AddWithValue("@VendorAddress_Addr1", objVendor.VendorAddress_Addr1)
                            sFieldStr = sFieldStr & ",VendorAddress_Addr1"
                            sValueStr = sValueStr & ",@VendorAddress_Addr1"

                        End If

                        If objVendor.VendorAddress_Addr2 <> "" Then

                            .Parameters.AddWithValue("@VendorAddress_Addr2", objVendor.VendorAddress_Addr2)
                            sFieldStr = sFieldStr & ",VendorAddress_Addr2"
                            sValueStr = sValueStr & ",@VendorAddress_Addr2"

                        End If

                        If objVendor.VendorAddress_Addr3 <> "" Then

                            .Parameters.AddWithValue("@VendorAddress_Addr3", objVendor.VendorAddress_Addr3)
                            sFieldStr = sFieldStr & ",VendorAddress_Addr3"
                            sValueStr = sValueStr & ",@VendorAddress_Addr3"

                        End If

                        If objVendor.VendorAddress_Addr4 <> "" Then

                            .Parameters.AddWithValue("@VendorAddress_Addr4", objVendor.VendorAddress_Addr4)
                            sFieldStr = sFieldStr & ",VendorAddress_Addr4"
                            sValueStr = sValueStr & ",@VendorAddress_Addr4"

                        End If

                        If objVendor.VendorAddress_Addr5 <> "" Then

                            .Parameters.AddWithValue("@VendorAddress_Addr5", objVendor.VendorAddress_Addr5)
                            sFieldStr = sFieldStr & ",VendorAddress_Addr5"
                            sValueStr = sValueStr & ",@VendorAddress_Addr5"

                        End If

                        If objVendor.VendorAddress_City <> "" Then

                            .Parameters.AddWithValue("@VendorAddress_City", objVendor.VendorAddress_City)
                            sFieldStr = sFieldStr & ",VendorAddress_City"
                            sValueStr = sValueStr & ",@VendorAddress_City"

                        End If

                        If objVendor.VendorAddress_State <> "" Then

                            .Parameters.AddWithValue("@VendorAddress_State", objVendor.VendorAddress_State)
                            sFieldStr = sFieldStr & ",VendorAddress_State"
                            sValueStr = sValueStr & ",@VendorAddress_State"

                        End If

                        If objVendor.VendorAddress_PostalCode <> "" Then

                            .Parameters.AddWithValue("@VendorAddress_PostalCode", objVendor.VendorAddress_PostalCode)
                            sFieldStr = sFieldStr & ",VendorAddress_PostalCode"
                            sValueStr = sValueStr & ",@VendorAddress_PostalCode"

                        End If

                        If objVendor.VendorAddress_Country <> "" Then

                            .Parameters.AddWithValue("@VendorAddress_Country", objVendor.VendorAddress_Country)
                            sFieldStr = sFieldStr & ",VendorAddress_Country"
                            sValueStr = sValueStr & ",@VendorAddress_Country"

                        End If

                        If objVendor.VendorAddress_Note <> "" Then

                            .Parameters.AddWithValue("@VendorAddress_Note", objVendor.VendorAddress_Note)
                            sFieldStr = sFieldStr & ",VendorAddress_Note"
                            sValueStr = sValueStr & ",@VendorAddress_Note"

                        End If

                        If objVendor.ShipAddress_Addr1 <> "" Then

                            ' The ship address columns follow the vendor address columns and use
                            ' the same per-field test.
                            .Parameters.AddWithValue("@ShipAddress_Addr1", objVendor.ShipAddress_Addr1)
                            sFieldStr = sFieldStr & ",ShipAddress_Addr1"
                            sValueStr = sValueStr & ",@ShipAddress_Addr1"

                        End If

                        If objVendor.ShipAddress_Addr2 <> "" Then

                            .Parameters.AddWithValue("@ShipAddress_Addr2", objVendor.ShipAddress_Addr2)
                            sFieldStr = sFieldStr & ",ShipAddress_Addr2"
                            sValueStr = sValueStr & ",@ShipAddress_Addr2"

                        End If

                        If objVendor.ShipAddress_Addr3 <> "" Then

                            .Parameters.AddWithValue("@ShipAddress_Addr3", objVendor.ShipAddress_Addr3)
                            sFieldStr = sFieldStr & ",ShipAddress_Addr3"
                            sValueStr = sValueStr & ",@ShipAddress_Addr3"

                        End If

                        If objVendor.ShipAddress_Addr4 <> "" Then

                            .Parameters.AddWithValue("@ShipAddress_Addr4", objVendor.ShipAddress_Addr4)
                            sFieldStr = sFieldStr & ",ShipAddress_Addr4"
                            sValueStr = sValueStr & ",@ShipAddress_Addr4"

                        End If

                        If objVendor.ShipAddress_Addr5 <> "" Then

                            .Parameters.AddWithValue("@ShipAddress_Addr5", objVendor.ShipAddress_Addr5)
                            sFieldStr = sFieldStr & ",ShipAddress_Addr5"
                            sValueStr = sValueStr & ",@ShipAddress_Addr5"

                        End If

                        If objVendor.ShipAddress_City <> "" Then

                            .Parameters.AddWithValue("@ShipAddress_City", objVendor.ShipAddress_City)
                            sFieldStr = sFieldStr & ",ShipAddress_City"
                            sValueStr = sValueStr & ",@ShipAddress_City"

                        End If

                        If objVendor.ShipAddress_State <> "" Then

                            .Parameters.AddWithValue("@ShipAddress_State", objVendor.ShipAddress_State)
                            sFieldStr = sFieldStr & ",ShipAddress_State"
                            sValueStr = sValueStr & ",@ShipAddress_State"

                        End If

                        If objVendor.ShipAddress_PostalCode <> "" Then

                            .Parameters.AddWithValue("@ShipAddress_PostalCode", objVendor.ShipAddress_PostalCode)
                            sFieldStr = sFieldStr & ",ShipAddress_PostalCode"
                            sValueStr = sValueStr & ",@ShipAddress_PostalCode"

                        End If

                        If objVendor.ShipAddress_Country <> "" Then

                            .Parameters.AddWithValue("@ShipAddress_Country", objVendor.ShipAddress_Country)
                            sFieldStr = sFieldStr & ",ShipAddress_Country"
                            sValueStr = sValueStr & ",@ShipAddress_Country"

                        End If

                        If objVendor.ShipAddress_Note <> "" Then

                            .Parameters.AddWithValue("@ShipAddress_Note", objVendor.ShipAddress_Note)
                            sFieldStr = sFieldStr & ",ShipAddress_Note"
                            sValueStr = sValueStr & ",@ShipAddress_Note"

                        End If

                        If objVendor.Phone <> "" Then

                            ' The phone numbers are inserted as text, exactly as received.
                            .Parameters.AddWithValue("@Phone", objVendor.Phone)
                            sFieldStr = sFieldStr & ",Phone"
                            sValueStr = sValueStr & ",@Phone"

                        End If

                        If objVendor.Mobile <> "" Then

                            .Parameters.AddWithValue("@Mobile", objVendor.Mobile)
                            sFieldStr = sFieldStr & ",Mobile"
                            sValueStr = sValueStr & ",@Mobile"

                        End If

                        If objVendor.Pager <> "" Then

                            .Parameters.AddWithValue("@Pager", objVendor.Pager)
                            sFieldStr = sFieldStr & ",Pager"
                            sValueStr = sValueStr & ",@Pager"

                        End If

                        If objVendor.AltPhone <> "" Then

                            .Parameters.AddWithValue("@AltPhone", objVendor.AltPhone)
                            sFieldStr = sFieldStr & ",AltPhone"
                            sValueStr = sValueStr & ",@AltPhone"

                        End If

                        If objVendor.Fax <> "" Then

                            .Parameters.AddWithValue("@Fax", objVendor.Fax)
                            sFieldStr = sFieldStr & ",Fax"
                            sValueStr = sValueStr & ",@Fax"

                        End If

                        If objVendor.Email <> "" Then

                            .Parameters.AddWithValue("@Email", objVendor.Email)
                            sFieldStr = sFieldStr & ",Email"
                            sValueStr = sValueStr & ",@Email"

                        End If

                        If objVendor.Cc <> "" Then

                            .Parameters.AddWithValue("@Cc", objVendor.Cc)
                            sFieldStr = sFieldStr & ",Cc"
                            sValueStr = sValueStr & ",@Cc"

                        End If

                        If objVendor.Contact <> "" Then

                            .Parameters.AddWithValue("@Contact", objVendor.Contact)
                            sFieldStr = sFieldStr & ",Contact"
                            sValueStr = sValueStr & ",@Contact"

                        End If

                        If objVendor.AltContact <> "" Then

                            .Parameters.AddWithValue("@AltContact", objVendor.AltContact)
                            sFieldStr = sFieldStr & ",AltContact"
                            sValueStr = sValueStr & ",@AltContact"

                        End If

                        If objVendor.NameOnCheck <> "" Then

                            .Parameters.AddWithValue("@NameOnCheck", objVendor.NameOnCheck)
                            sFieldStr = sFieldStr & ",NameOnCheck"
                            sValueStr = sValueStr & ",@NameOnCheck"

                        End If

                        If objVendor.AccountNumber <> "" Then

                            ' AccountNumber is inserted as text, so leading zeros survive.
                            .Parameters.AddWithValue("@AccountNumber", objVendor.AccountNumber)
                            sFieldStr = sFieldStr & ",AccountNumber"
                            sValueStr = sValueStr & ",@AccountNumber"

                        End If

                        If objVendor.Notes <> "" Then

                            .Parameters.AddWithValue("@Notes", objVendor.Notes)
                            sFieldStr = sFieldStr & ",Notes"
                            sValueStr = sValueStr & ",@Notes"

                        End If

                        If objVendor.VendorTypeRef_ListID <> "" Then

                            .Parameters.AddWithValue("@VendorTypeRef_ListID", objVendor.VendorTypeRef_ListID)
                            sFieldStr = sFieldStr & ",VendorTypeRef_ListID"
                            sValueStr = sValueStr & ",@VendorTypeRef_ListID"

                        End If

                        If objVendor.VendorTypeRef_FullName <> "" Then

                            .Parameters.AddWithValue("@VendorTypeRef_FullName", objVendor.VendorTypeRef_FullName)
                            sFieldStr = sFieldStr & ",VendorTypeRef_FullName"
                            sValueStr = sValueStr & ",@VendorTypeRef_FullName"

                        End If

                        If objVendor.TermsRef_ListID <> "" Then

                            .Parameters.AddWithValue("@TermsRef_ListID", objVendor.TermsRef_ListID)
                            sFieldStr = sFieldStr & ",TermsRef_ListID"
                            sValueStr = sValueStr & ",@TermsRef_ListID"

                        End If

                        If objVendor.TermsRef_FullName <> "" Then

                            .Parameters.AddWithValue("@TermsRef_FullName", objVendor.TermsRef_FullName)
                            sFieldStr = sFieldStr & ",TermsRef_FullName"
                            sValueStr = sValueStr & ",@TermsRef_FullName"

                        End If

                        If objVendor.CreditLimit <> "" Then

                            ' CreditLimit uses the invariant culture here too. For example, "2500"
                            ' becomes 2500 and "2500.50" becomes 2500.50.
                            .Parameters.AddWithValue("@CreditLimit", Convert.ToDecimal(objVendor.CreditLimit, System.Globalization.CultureInfo.InvariantCulture))
                            sFieldStr = sFieldStr & ",CreditLimit"
                            sValueStr = sValueStr & ",@CreditLimit"

                        End If

                        If objVendor.VendorTaxIdent <> "" Then

                            .Parameters.AddWithValue("@VendorTaxIdent", objVendor.VendorTaxIdent)
                            sFieldStr = sFieldStr & ",VendorTaxIdent"
                            sValueStr = sValueStr & ",@VendorTaxIdent"

                        End If

                        If objVendor.IsVendorEligibleFor1099 <> "" Then

                            ' IsVendorEligibleFor1099 is converted to Boolean as in the update
                            ' branch.
                            .Parameters.AddWithValue("@IsVendorEligibleFor1099", Convert.ToBoolean(objVendor.IsVendorEligibleFor1099))
                            sFieldStr = sFieldStr & ",IsVendorEligibleFor1099"
                            sValueStr = sValueStr & ",@IsVendorEligibleFor1099"

                        End If

                        If objVendor.Balance <> "" Then

                            ' Balance is parsed with the invariant culture like CreditLimit.
                            .Parameters.AddWithValue("@Balance", Convert.ToDecimal(objVendor.Balance, System.Globalization.CultureInfo.InvariantCulture))
                            sFieldStr = sFieldStr & ",Balance"
                            sValueStr = sValueStr & ",@Balance"

                        End If

                        If objVendor.BillingRateRef_ListID <> "" Then

                            .Parameters.AddWithValue("@BillingRateRef_ListID", objVendor.BillingRateRef_ListID)
                            sFieldStr = sFieldStr & ",BillingRateRef_ListID"
                            sValueStr = sValueStr & ",@BillingRateRef_ListID"

                        End If

                        If objVendor.BillingRateRef_FullName <> "" Then

                            .Parameters.AddWithValue("@BillingRateRef_FullName", objVendor.BillingRateRef_FullName)
                            sFieldStr = sFieldStr & ",BillingRateRef_FullName"
                            sValueStr = sValueStr & ",@BillingRateRef_FullName"

                        End If

                        If objVendor.ExternalGUID <> "" Then

                            ' ExternalGUID is inserted as the received string.
                            .Parameters.AddWithValue("@ExternalGUID", objVendor.ExternalGUID)
                            sFieldStr = sFieldStr & ",ExternalGUID"
                            sValueStr = sValueStr & ",@ExternalGUID"

                        End If

                        If objVendor.SalesTaxCodeRef_ListID <> "" Then

                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", objVendor.SalesTaxCodeRef_ListID)
                            sFieldStr = sFieldStr & ",SalesTaxCodeRef_ListID"
                            sValueStr = sValueStr & ",@SalesTaxCodeRef_ListID"

                        End If

                        If objVendor.SalesTaxCodeRef_FullName <> "" Then

                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", objVendor.SalesTaxCodeRef_FullName)
                            sFieldStr = sFieldStr & ",SalesTaxCodeRef_FullName"
                            sValueStr = sValueStr & ",@SalesTaxCodeRef_FullName"

                        End If

                        If objVendor.OpenBalanceDate <> "" Then

                            ' OpenBalanceDate depends on the current culture, like the other
                            ' vendor dates.
                            .Parameters.AddWithValue("@OpenBalanceDate", Convert.ToDateTime(objVendor.OpenBalanceDate))
                            sFieldStr = sFieldStr & ",OpenBalanceDate"
                            sValueStr = sValueStr & ",@OpenBalanceDate"

                        End If

                        If objVendor.CurrencyRef_ListID <> "" Then

                            .Parameters.AddWithValue("@CurrencyRef_ListID", objVendor.CurrencyRef_ListID)
                            sFieldStr = sFieldStr & ",CurrencyRef_ListID"
                            sValueStr = sValueStr & ",@CurrencyRef_ListID"

                        End If

                        If objVendor.CurrencyRef_FullName <> "" Then

                            .Parameters.AddWithValue("@CurrencyRef_FullName", objVendor.CurrencyRef_FullName)
                            sFieldStr = sFieldStr & ",CurrencyRef_FullName"
                            sValueStr = sValueStr & ",@CurrencyRef_FullName"

                        End If

                        If objVendor.SalesTaxCountry <> "" Then

                            ' SalesTaxCountry and the following tax fields mirror the update
                            ' branch field for field.
                            .Parameters.AddWithValue("@SalesTaxCountry", objVendor.SalesTaxCountry)
                            sFieldStr = sFieldStr & ",SalesTaxCountry"
                            sValueStr = sValueStr & ",@SalesTaxCountry"

                        End If

                        If objVendor.IsSalesTaxAgency <> "" Then

                            .Parameters.AddWithValue("@IsSalesTaxAgency", Convert.ToBoolean(objVendor.IsSalesTaxAgency))
                            sFieldStr = sFieldStr & ",IsSalesTaxAgency"
                            sValueStr = sValueStr & ",@IsSalesTaxAgency"

                        End If

                        If objVendor.SalesTaxReturnRef_ListID <> "" Then

                            .Parameters.AddWithValue("@SalesTaxReturnRef_ListID", objVendor.SalesTaxReturnRef_ListID)
                            sFieldStr = sFieldStr & ",SalesTaxReturnRef_ListID"
                            sValueStr = sValueStr & ",@SalesTaxReturnRef_ListID"

                        End If

                        If objVendor.SalesTaxReturnRef_FullName <> "" Then

                            .Parameters.AddWithValue("@SalesTaxReturnRef_FullName", objVendor.SalesTaxReturnRef_FullName)
                            sFieldStr = sFieldStr & ",SalesTaxReturnRef_FullName"
                            sValueStr = sValueStr & ",@SalesTaxReturnRef_FullName"

                        End If

                        If objVendor.TaxRegistrationNumber <> "" Then

                            .Parameters.AddWithValue("@TaxRegistrationNumber", objVendor.TaxRegistrationNumber)
                            sFieldStr = sFieldStr & ",TaxRegistrationNumber"
                            sValueStr = sValueStr & ",@TaxRegistrationNumber"

                        End If

                        If objVendor.ReportingPeriod <> "" Then

                            .Parameters.AddWithValue("@ReportingPeriod", objVendor.ReportingPeriod)
                            sFieldStr = sFieldStr & ",ReportingPeriod"
                            sValueStr = sValueStr & ",@ReportingPeriod"

                        End If

                        If objVendor.IsTaxTrackedOnPurchases <> "" Then

                            ' IsTaxTrackedOnPurchases and the other tax flags are Boolean
                            ' conversions, so unparseable text drops the insert for this vendor.
                            .Parameters.AddWithValue("@IsTaxTrackedOnPurchases", Convert.ToBoolean(objVendor.IsTaxTrackedOnPurchases))
                            sFieldStr = sFieldStr & ",IsTaxTrackedOnPurchases"
                            sValueStr = sValueStr & ",@IsTaxTrackedOnPurchases"

                        End If

                        If objVendor.TaxOnPurchasesAccountRef_ListID <> "" Then

                            .Parameters.AddWithValue("@TaxOnPurchasesAccountRef_ListID", objVendor.TaxOnPurchasesAccountRef_ListID)
                            sFieldStr = sFieldStr & ",TaxOnPurchasesAccountRef_ListID"
                            sValueStr = sValueStr & ",@TaxOnPurchasesAccountRef_ListID"

                        End If

                        If objVendor.TaxOnPurchasesAccountRef_FullName <> "" Then

                            .Parameters.AddWithValue("@TaxOnPurchasesAccountRef_FullName", objVendor.TaxOnPurchasesAccountRef_FullName)
                            sFieldStr = sFieldStr & ",TaxOnPurchasesAccountRef_FullName"
                            sValueStr = sValueStr & ",@TaxOnPurchasesAccountRef_FullName"

                        End If

                        If objVendor.IsTaxTrackedOnSales <> "" Then

                            .Parameters.AddWithValue("@IsTaxTrackedOnSales", Convert.ToBoolean(objVendor.IsTaxTrackedOnSales))
                            sFieldStr = sFieldStr & ",IsTaxTrackedOnSales"
                            sValueStr = sValueStr & ",@IsTaxTrackedOnSales"

                        End If

                        If objVendor.TaxOnSalesAccountRef_ListID <> "" Then

                            .Parameters.AddWithValue("@TaxOnSalesAccountRef_ListID", objVendor.TaxOnSalesAccountRef_ListID)
                            sFieldStr = sFieldStr & ",TaxOnSalesAccountRef_ListID"
                            sValueStr = sValueStr & ",@TaxOnSalesAccountRef_ListID"

                        End If

                        If objVendor.TaxOnSalesAccountRef_FullName <> "" Then

                            .Parameters.AddWithValue("@TaxOnSalesAccountRef_FullName", objVendor.TaxOnSalesAccountRef_FullName)
                            sFieldStr = sFieldStr & ",TaxOnSalesAccountRef_FullName"
                            sValueStr = sValueStr & ",@TaxOnSalesAccountRef_FullName"

                        End If

                        If objVendor.IsTaxOnTax <> "" Then

                            .Parameters.AddWithValue("@IsTaxOnTax", Convert.ToBoolean(objVendor.IsTaxOnTax))
                            sFieldStr = sFieldStr & ",IsTaxOnTax"
                            sValueStr = sValueStr & ",@IsTaxOnTax"

                        End If

                        If objVendor.CustomField1 <> "" Then

                            ' The fifteen custom fields are inserted as text, each only when
                            ' present.
                            .Parameters.AddWithValue("@CustomField1", objVendor.CustomField1)
                            sFieldStr = sFieldStr & ",CustomField1"
                            sValueStr = sValueStr & ",@CustomField1"

                        End If

                        If objVendor.CustomField2 <> "" Then

                            .Parameters.AddWithValue("@CustomField2", objVendor.CustomField2)
                            sFieldStr = sFieldStr & ",CustomField2"
                            sValueStr = sValueStr & ",@CustomField2"

                        End If

                        If objVendor.CustomField3 <> "" Then

                            .Parameters.AddWithValue("@CustomField3", objVendor.CustomField3)
                            sFieldStr = sFieldStr & ",CustomField3"
                            sValueStr = sValueStr & ",@CustomField3"

                        End If

                        If objVendor.CustomField4 <> "" Then

                            .Parameters.AddWithValue("@CustomField4", objVendor.CustomField4)
                            sFieldStr = sFieldStr & ",CustomField4"
                            sValueStr = sValueStr & ",@CustomField4"

                        End If

                        If objVendor.CustomField5 <> "" Then

                            .Parameters.AddWithValue("@CustomField5", objVendor.CustomField5)
                            sFieldStr = sFieldStr & ",CustomField5"
                            sValueStr = sValueStr & ",@CustomField5"

                        End If

                        If objVendor.CustomField6 <> "" Then

                            .Parameters.AddWithValue("@CustomField6", objVendor.CustomField6)
                            sFieldStr = sFieldStr & ",CustomField6"
                            sValueStr = sValueStr & ",@CustomField6"

                        End If

                        If objVendor.CustomField7 <> "" Then

                            .Parameters.AddWithValue("@CustomField7", objVendor.CustomField7)
                            sFieldStr = sFieldStr & ",CustomField7"
                            sValueStr = sValueStr & ",@CustomField7"

                        End If

                        If objVendor.CustomField8 <> "" Then

                            .Parameters.AddWithValue("@CustomField8", objVendor.CustomField8)
                            sFieldStr = sFieldStr & ",CustomField8"
                            sValueStr = sValueStr & ",@CustomField8"

                        End If

                        If objVendor.CustomField9 <> "" Then

                            .Parameters.AddWithValue("@CustomField9", objVendor.CustomField9)
                            sFieldStr = sFieldStr & ",CustomField9"
                            sValueStr = sValueStr & ",@CustomField9"

                        End If

                        If objVendor.CustomField10 <> "" Then

                            .Parameters.AddWithValue("@CustomField10", objVendor.CustomField10)
                            sFieldStr = sFieldStr & ",CustomField10"
                            sValueStr = sValueStr & ",@CustomField10"

                        End If

                        If objVendor.CustomField11 <> "" Then

                            .Parameters.AddWithValue("@CustomField11", objVendor.CustomField11)
                            sFieldStr = sFieldStr & ",CustomField11"
                            sValueStr = sValueStr & ",@CustomField11"

                        End If

                        If objVendor.CustomField12 <> "" Then

                            .Parameters.AddWithValue("@CustomField12", objVendor.CustomField12)
                            sFieldStr = sFieldStr & ",CustomField12"
                            sValueStr = sValueStr & ",@CustomField12"

                        End If

                        If objVendor.CustomField13 <> "" Then

                            .Parameters.AddWithValue("@CustomField13", objVendor.CustomField13)
                            sFieldStr = sFieldStr & ",CustomField13"
                            sValueStr = sValueStr & ",@CustomField13"

                        End If

                        If objVendor.CustomField14 <> "" Then

                            .Parameters.AddWithValue("@CustomField14", objVendor.CustomField14)
                            sFieldStr = sFieldStr & ",CustomField14"
                            sValueStr = sValueStr & ",@CustomField14"

                        End If

                        If objVendor.CustomField15 <> "" Then

                            .Parameters.AddWithValue("@CustomField15", objVendor.CustomField15)
                            sFieldStr = sFieldStr & ",CustomField15"
                            sValueStr = sValueStr & ",@CustomField15"

                        End If

                        ' UserData is the last column of the insert. Unlike the update, the insert
                        ' never names LSData.
                        If objVendor.UserData <> "" Then

                            .Parameters.AddWithValue("@UserData", objVendor.UserData)
                            sFieldStr = sFieldStr & ",UserData"
                            sValueStr = sValueStr & ",@UserData"

                        End If

                        ' Both lists are closed into one statement. Field values travel only as
                        ' parameters and never appear in the SQL text.
                        ActionsString = ActionsString + sFieldStr + " ) VALUES ( " + sValueStr + " )"

                        ' As in the update, the connection must already be open when the insert
                        ' runs.
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        ' The finished text has only placeholders. Every value is bound through
                        ' the parameter collection built above.
                        .CommandText = ActionsString
                    End With

                    ' A throw here skips the Dispose and the counter below. The catch then logs
                    ' the complete insert text for this vendor.
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    ' gRowsAdded rises only after ExecuteNonQuery returns without throwing.
                    gRowsAdded = gRowsAdded + 1
                End If
            Catch excepError As Exception
                ' commandMySQL still refers to the last command created. That may be the one that
                ' failed, or one already disposed earlier for this vendor.
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                ' The log line carries the ListID and the SQL text built so far, with placeholders
                ' instead of values. The catch covers the whole vendor, including parse failures
                ' before any SQL ran. In that case the logged text is only the start of a
                ' statement.
                glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & objVendor.ListID & ". " & ActionsString & " " & excepError.Message, gMyName, False)
                ' NewError records only the exception message under TableNameQB. The SQL text goes
                ' to the log alone.
                NewError(TableNameQB, "Populating MySQL server db", excepError.Message, "",
                         Nothing)
            End Try
        Next
        ' Child tables are written only after every vendor row has been processed, in four passes:
        ' vendor-level additional contacts, then contacts with their own additional contacts, then
        ' notes, then prefill accounts. A cancel inside a pass leaves the earlier passes complete
        ' and the later ones not run.
        If gSupportSubTablesPopulate Then
            ' The first child pass walks the same list again from the start. It does not know
            ' which vendors failed in the loop above, so a vendor whose row was not written still
            ' has its child rows replaced.
            For Each objVendor In _vendorList
                ' Vendors with an empty list get only the delete, in the Else branch, so any rows
                ' they already had in this table are removed.
                If objVendor.additionalContactList.Count > 0 Then
                    ' The try wraps one vendor's whole list. An error on one item drops the rest
                    ' of that vendor's items, and the pass continues with the next vendor.
                    Try
                        ' StatusEvent is raised before the cancel check, so a cancelled run still
                        ' shows this pass's status once.
                        RaiseEvent StatusEvent("Sending to database: AdditionalContactRef")
                        ' Here cancel is checked once per vendor in each pass, after the list
                        ' check and before the delete. A vendor's table is therefore never left
                        ' deleted by a cancel.
                        If gCancel = True Then
                            ' Returning here ends the whole method, including the later passes.
                            ' Vendors already handled in this pass keep their rewritten rows.
                            RaiseEvent CancelEvent()
                            Return
                        End If
                        ' The delete runs before any insert so that the rows written below become
                        ' the vendor's full set for this table instead of being added to what was
                        ' there. If an insert later throws, the delete and the inserts made before
                        ' the failure are rolled back, so the vendor keeps its stored list.
                        ExecMySQLTxnText("START TRANSACTION")
                        ' DeleteChildRecordFromDB receives the table name and the vendor's ListID.
                        ' It runs after START TRANSACTION and before any insert for this vendor.
                        DeleteChildRecordFromDB("additionalcontactret", objVendor.ListID)
                        ' The same status text is raised a second time once the delete has run.
                        RaiseEvent StatusEvent("Sending to database: AdditionalContactRef")
                        ' addedRec only feeds RecordEvent. It plays no part in the SQL.
                        Dim addedRec As Long = 0
                        ' addedRec and recTotal are per vendor, so progress restarts for each
                        ' vendor. A vendor with three items reports 1 of 3, 2 of 3, then 3 of 3.
                        Dim recTotal As Long = objVendor.additionalContactList.Count
                        ' Items are inserted in list order, one statement each, all inside this
                        ' vendor's transaction.
                        For Each itm In objVendor.additionalContactList
                            addedRec += 1
                            RaiseEvent RecordEvent(addedRec, recTotal)


                            ' The lists are cleared for each item, so each insert names only that
                            ' item's columns.
                            sFieldStr = ""
                            sValueStr = ""
                            ' Each item gets its own command, so parameters from the previous item
                            ' cannot carry over.
                            ActionsString = "INSERT INTO additionalcontactret ( "
                            ' Each item gets a newly built command. The connection is attached
                            ' once the text is complete.
                            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand

                            With commandMySQL
                                ' Clear is again a no-op on a fresh command.
                                .Parameters.Clear()


                                ' ContactName is the first column in this table and takes no
                                ' leading comma. The later fields each add their own comma.
                                If itm.ContactName <> "" Then

                                    ' ContactName is bound as text.
                                    .Parameters.AddWithValue("@ContactName", itm.ContactName)
                                    sFieldStr = sFieldStr & "ContactName"
                                    sValueStr = sValueStr & "@ContactName"

                                End If

                                If itm.ContactValue <> "" Then

                                    ' ContactValue is bound as text, exactly as received.
                                    .Parameters.AddWithValue("@ContactValue", itm.ContactValue)
                                    sFieldStr = sFieldStr & ",ContactValue"
                                    sValueStr = sValueStr & ",@ContactValue"

                                End If

                                ' PARENT_IDKEY is taken from the item as it stands. This method
                                ' never fills it in from the vendor.
                                If itm.PARENT_IDKEY <> "" Then

                                    .Parameters.AddWithValue("@PARENT_IDKEY", itm.PARENT_IDKEY)
                                    sFieldStr = sFieldStr & ",PARENT_IDKEY"
                                    sValueStr = sValueStr & ",@PARENT_IDKEY"

                                End If
                                ' A SeqNum of -1 means there is no sequence number, and the column
                                ' is then left out. Any other value is sent as text through
                                ' ToString.
                                If itm.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", itm.SeqNum.ToString())
                                    ' SeqNum's column and placeholder are appended together. A
                                    ' SeqNum of 0 is written, and only -1 leaves the column out.
                                    sFieldStr += ",SeqNum"
                                    sValueStr += ",@SeqNum"
                                End If
                                ' Example: with ContactName and ContactValue set, PARENT_IDKEY
                                ' empty and SeqNum 2, the text is "INSERT INTO
                                ' additionalcontactret ( ContactName,ContactValue,SeqNum ) VALUES
                                ' ( @ContactName,@ContactValue,@SeqNum )".
                                ActionsString = ActionsString + sFieldStr + " ) VALUES ( " + sValueStr + " )"

                                ' The connection is set last, just before the text, as in the
                                ' vendor statements.
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = ActionsString
                            End With

                            ' A throw here abandons the remaining items of this vendor and goes to
                            ' the catch.
                            commandMySQL.ExecuteNonQuery()
                            ' Each item's command is disposed before the next item builds its own.
                            commandMySQL.Dispose()

                        Next
                        ' COMMIT is reached only when every item of the vendor was inserted
                        ' without throwing.
                        ExecMySQLTxnText("COMMIT")
                    Catch excepError As Exception
                        ' The command disposed here may be the failed insert or an earlier one.
                        If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                        ' The rollback runs first in the catch, before the log entry and NewError,
                        ' so it is done before the next vendor issues its own START TRANSACTION.
                        RollbackMySQLTxn()
                        ' If START TRANSACTION or the delete throws, ActionsString still holds the
                        ' last statement built earlier, which may belong to another record.
                        glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & objVendor.ListID & ". " & ActionsString & " " & excepError.Message, gMyName, False)
                        ' NewError gets the same arguments as in the vendor loop, so it does not
                        ' say which child table failed. Only the logged statement shows that.
                        NewError(TableNameQB, "Populating MySQL server db", excepError.Message, "",
                                 Nothing)
                    End Try
                Else
                    ' This delete runs outside the Try and outside any transaction opened here, so
                    ' an exception from it is not handled per vendor and leaves the method.
                    ' gCancel is not checked on this path.
                    DeleteChildRecordFromDB("additionalcontactret", objVendor.ListID)
                End If
            Next

            ' The second pass writes contactsret rows and, for each contact, that contact's own
            ' additional contacts.
            For Each objVendor In _vendorList
                ' A vendor with contacts takes the transactional path. A vendor with none goes to
                ' the Else branch, which only deletes.
                If objVendor.contactsRetList.Count > 0 Then
                    Try
                        ' The status is raised before the cancel check, as in the first pass.
                        RaiseEvent StatusEvent("Sending to database: ContactsRet")
                        If gCancel = True Then
                            ' A cancel here leaves the first pass complete and the notes and
                            ' prefill passes not run.
                            RaiseEvent CancelEvent()
                            Return
                        End If
                        ' Contacts are rewritten like the vendor-level additional contacts. The
                        ' vendor's rows go first, then each contact is inserted along with its own
                        ' additional contacts.
                        ExecMySQLTxnText("START TRANSACTION")
                        ' The vendor's contactsret rows are deleted by the vendor's ListID before
                        ' the contacts are reinserted.
                        DeleteChildRecordFromDB("contactsret", objVendor.ListID)
                        ' The same status text is raised again after the delete.
                        RaiseEvent StatusEvent("Sending to database: ContactsRet")
                        Dim addedRec As Long = 0
                        ' recTotal counts contacts only. Nested additional contacts are not part
                        ' of the total passed to RecordEvent.
                        Dim recTotal As Long = objVendor.contactsRetList.Count
                        For Each itm In objVendor.contactsRetList
                            addedRec += 1
                            ' Progress moves once per contact, before that contact's row is
                            ' written.
                            RaiseEvent RecordEvent(addedRec, recTotal)

                            strSQL = "SELECT COUNT(*) FROM contactsret WHERE ListID = @ListID"
                            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand(strSQL, oConnMySQL)
                            commandMySQL.Parameters.AddWithValue("@ListID", itm.ListID)
                            recCount = commandMySQL.ExecuteScalar
                            commandMySQL.Dispose()
                            ' The lists are cleared for each contact before the contact's insert
                            ' is built.
                            sFieldStr = ""
                            sValueStr = ""
                            ' The contact insert starts with its own table name. Its column list
                            ' opens with ListID.
                            ActionsString = "INSERT INTO contactsret ( "
                            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand

                            With commandMySQL
                                .Parameters.Clear()


                                ' This is the contact's own ListID. The same value is the key used
                                ' to replace the contact's nested additional contacts below.
                                If itm.ListID <> "" Then

                                    .Parameters.AddWithValue("@ListID", itm.ListID)
                                    sFieldStr = sFieldStr & "ListID"
                                    sValueStr = sValueStr & "@ListID"

                                End If

                                If itm.TimeCreated <> "" Then

                                    ' Contact dates are parsed with the current culture, like
                                    ' vendor dates. A bad date ends this vendor's contact pass at
                                    ' that contact.
                                    .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(itm.TimeCreated))
                                    sFieldStr = sFieldStr & ",TimeCreated"
                                    sValueStr = sValueStr & ",@TimeCreated"

                                End If


                                If itm.TimeModified <> "" Then

                                    .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(itm.TimeModified))
                                    sFieldStr = sFieldStr & ",TimeModified"
                                    sValueStr = sValueStr & ",@TimeModified"

                                End If

                                If itm.EditSequence <> "" Then

                                    ' EditSequence of the contact is stored as the text received.
                                    .Parameters.AddWithValue("@EditSequence", itm.EditSequence)
                                    sFieldStr = sFieldStr & ",EditSequence"
                                    sValueStr = sValueStr & ",@EditSequence"

                                End If

                                If itm.Contact <> "" Then

                                    ' Contact, Salutation, FirstName, MiddleName, LastName and
                                    ' JobTitle are bound as plain text, each only when present.
                                    .Parameters.AddWithValue("@Contact", itm.Contact)
                                    sFieldStr = sFieldStr & ",Contact"
                                    sValueStr = sValueStr & ",@Contact"

                                End If

                                If itm.Salutation <> "" Then

                                    .Parameters.AddWithValue("@Salutation", itm.Salutation)
                                    sFieldStr = sFieldStr & ",Salutation"
                                    sValueStr = sValueStr & ",@Salutation"

                                End If

                                If itm.FirstName <> "" Then

                                    .Parameters.AddWithValue("@FirstName", itm.FirstName)
                                    sFieldStr = sFieldStr & ",FirstName"
                                    sValueStr = sValueStr & ",@FirstName"

                                End If

                                If itm.MiddleName <> "" Then

                                    .Parameters.AddWithValue("@MiddleName", itm.MiddleName)
                                    sFieldStr = sFieldStr & ",MiddleName"
                                    sValueStr = sValueStr & ",@MiddleName"

                                End If

                                If itm.LastName <> "" Then

                                    .Parameters.AddWithValue("@LastName", itm.LastName)
                                    sFieldStr = sFieldStr & ",LastName"
                                    sValueStr = sValueStr & ",@LastName"

                                End If

                                If itm.JobTitle <> "" Then

                                    .Parameters.AddWithValue("@JobTitle", itm.JobTitle)
                                    sFieldStr = sFieldStr & ",JobTitle"
                                    sValueStr = sValueStr & ",@JobTitle"

                                End If

                                If itm.PARENT_IDKEY <> "" Then

                                    ' PARENT_IDKEY of the contact is written as it stands on the
                                    ' item.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", itm.PARENT_IDKEY)
                                    sFieldStr = sFieldStr & ",PARENT_IDKEY"
                                    sValueStr = sValueStr & ",@PARENT_IDKEY"

                                End If
                                If itm.SeqNum <> -1 Then
                                    ' SeqNum follows the same -1 rule as the additional contacts.
                                    .Parameters.AddWithValue("@SeqNum", itm.SeqNum.ToString())
                                    sFieldStr += ",SeqNum"
                                    sValueStr += ",@SeqNum"
                                End If
                                ' Example: a contact with ListID, FirstName and SeqNum 1 gives
                                ' "INSERT INTO contactsret ( ListID,FirstName,SeqNum ) VALUES (
                                ' @ListID,@FirstName,@SeqNum )".
                                ActionsString = ActionsString + sFieldStr + " ) VALUES ( " + sValueStr + " )"

                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = ActionsString
                            End With

                            ' The contact row is written before its nested additional contacts are
                            ' deleted and rewritten.
                            commandMySQL.ExecuteNonQuery()
                            commandMySQL.Dispose()
                            ' A contact's own additional contacts go into the same
                            ' additionalcontactret table as the vendor-level ones. They are
                            ' replaced by the contact's ListID, not the vendor's. This delete runs
                            ' for every contact, even one with an empty list, so such a contact
                            ' ends with no rows in that table.
                            DeleteChildRecordFromDB("additionalcontactret", itm.ListID)
                            ' These nested inserts raise no RecordEvent, so progress moves only
                            ' once per contact.
                            For Each itm2 In itm.additionalContactList
                                ' The lists are cleared for each nested item, so nothing carries
                                ' over from the contact insert or the previous nested item.
                                sFieldStr = ""
                                sValueStr = ""
                                ' Nested rows go to additionalcontactret, the same table the first
                                ' pass wrote.
                                ActionsString = "INSERT INTO additionalcontactret ( "
                                commandMySQL = New MySql.Data.MySqlClient.MySqlCommand

                                With commandMySQL
                                    .Parameters.Clear()


                                    ' Nested additional contacts use the same column order and
                                    ' SeqNum rule as the vendor-level ones.
                                    If itm2.ContactName <> "" Then

                                        ' ContactName opens the nested column list without a
                                        ' comma.
                                        .Parameters.AddWithValue("@ContactName", itm2.ContactName)
                                        sFieldStr = sFieldStr & "ContactName"
                                        sValueStr = sValueStr & "@ContactName"

                                    End If

                                    If itm2.ContactValue <> "" Then

                                        .Parameters.AddWithValue("@ContactValue", itm2.ContactValue)
                                        sFieldStr = sFieldStr & ",ContactValue"
                                        sValueStr = sValueStr & ",@ContactValue"

                                    End If

                                    ' PARENT_IDKEY of the nested item is taken from the item as it
                                    ' stands.
                                    If itm2.PARENT_IDKEY <> "" Then

                                        .Parameters.AddWithValue("@PARENT_IDKEY", itm2.PARENT_IDKEY)
                                        sFieldStr = sFieldStr & ",PARENT_IDKEY"
                                        sValueStr = sValueStr & ",@PARENT_IDKEY"

                                    End If
                                    If itm2.SeqNum <> -1 Then
                                        ' A SeqNum other than -1 is bound as its text. For
                                        ' example, 4 is sent as "4".
                                        .Parameters.AddWithValue("@SeqNum", itm2.SeqNum.ToString())
                                        sFieldStr += ",SeqNum"
                                        sValueStr += ",@SeqNum"
                                    End If
                                    ' The nested insert text is closed exactly as in the first
                                    ' pass.
                                    ActionsString = ActionsString + sFieldStr + " ) VALUES ( " + sValueStr + " )"

                                    .Connection = oConnMySQL
                                    .CommandType = CommandType.Text
                                    .CommandText = ActionsString
                                End With

                                ' A failure on a nested additional contact is caught by the
                                ' vendor-level catch. The remaining contacts of this vendor are
                                ' then skipped as well.
                                commandMySQL.ExecuteNonQuery()
                                commandMySQL.Dispose()
                            Next
                        Next
                        ' One COMMIT covers the vendor's contacts and all their nested additional
                        ' contacts, so they are kept or dropped together.
                        ExecMySQLTxnText("COMMIT")
                    Catch excepError As Exception
                        If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                        ' The rollback comes before logging, as in the first pass.
                        RollbackMySQLTxn()
                        ' The logged ListID is the vendor's, even when a contact or nested row
                        ' failed.
                        glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & objVendor.ListID & ". " & ActionsString & " " & excepError.Message, gMyName, False)
                        NewError(TableNameQB, "Populating MySQL server db", excepError.Message, "",
                                 Nothing)
                    End Try
                Else
                    ' This Else delete is outside the Try and any transaction, like the one in the
                    ' first pass.
                    DeleteChildRecordFromDB("contactsret", objVendor.ListID)
                End If
            Next

            ' The third pass replaces each vendor's additionalnotesret rows.
            For Each objVendor In _vendorList
                If objVendor.AdditionalNotesRetList.Count > 0 Then
                    Try
                        RaiseEvent StatusEvent("Sending to database: AdditionalNotesRet")
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Return
                        End If
                        ' Notes follow the same delete-then-insert rule as the contact tables,
                        ' keyed by the vendor's ListID.
                        ExecMySQLTxnText("START TRANSACTION")
                        ' Notes are deleted by the vendor's ListID inside the transaction just
                        ' opened.
                        DeleteChildRecordFromDB("additionalnotesret", objVendor.ListID)
                        RaiseEvent StatusEvent("Sending to database: AdditionalNotesRet")
                        Dim addedRec As Long = 0
                        Dim recTotal As Long = objVendor.AdditionalNotesRetList.Count
                        ' Notes are inserted in list order, one statement each.
                        For Each itm In objVendor.AdditionalNotesRetList
                            addedRec += 1
                            RaiseEvent RecordEvent(addedRec, recTotal)
                            ' The lists are cleared for each note.
                            sFieldStr = ""
                            sValueStr = ""
                            ActionsString = "INSERT INTO additionalnotesret ( "
                            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand

                            With commandMySQL
                                .Parameters.Clear()


                                ' NoteID is the first column for notes and takes no leading comma.
                                If itm.NoteID <> "" Then

                                    ' Int32.Parse throws on text that is not a whole number or
                                    ' lies outside -2147483648 to 2147483647. The rest of this
                                    ' vendor's notes are then skipped.
                                    .Parameters.AddWithValue("@NoteID", Int32.Parse(itm.NoteID))
                                    ' NoteID is bound as an Int32 parameter, not as text.
                                    sFieldStr = sFieldStr & "NoteID"
                                    sValueStr = sValueStr & "@NoteID"

                                End If

                                If itm.DateNote <> "" Then

                                    ' Like the vendor dates, DateNote is parsed with the current
                                    ' culture's date format.
                                    .Parameters.AddWithValue("@DateNote", Convert.ToDateTime(itm.DateNote))
                                    sFieldStr = sFieldStr & ",DateNote"
                                    sValueStr = sValueStr & ",@DateNote"

                                End If


                                If itm.Notes <> "" Then

                                    ' Notes text is stored as received.
                                    .Parameters.AddWithValue("@Notes", itm.Notes)
                                    sFieldStr = sFieldStr & ",Notes"
                                    sValueStr = sValueStr & ",@Notes"

                                End If


                                If itm.PARENT_IDKEY <> "" Then

                                    ' PARENT_IDKEY of the note is taken from the item.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", itm.PARENT_IDKEY)
                                    sFieldStr = sFieldStr & ",PARENT_IDKEY"
                                    sValueStr = sValueStr & ",@PARENT_IDKEY"

                                End If
                                If itm.SeqNum <> -1 Then
                                    ' SeqNum is sent as text unless it is -1.
                                    .Parameters.AddWithValue("@SeqNum", itm.SeqNum.ToString())
                                    sFieldStr += ",SeqNum"
                                    sValueStr += ",@SeqNum"
                                End If
                                ' Example: with NoteID, DateNote and Notes set, PARENT_IDKEY empty
                                ' and SeqNum -1, the text is "INSERT INTO additionalnotesret (
                                ' NoteID,DateNote,Notes ) VALUES ( @NoteID,@DateNote,@Notes )".
                                ActionsString = ActionsString + sFieldStr + " ) VALUES ( " + sValueStr + " )"

                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = ActionsString
                            End With

                            commandMySQL.ExecuteNonQuery()
                            commandMySQL.Dispose()

                        Next
                        ' COMMIT keeps the deleted and reinserted notes together.
                        ExecMySQLTxnText("COMMIT")
                    Catch excepError As Exception
                        If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                        ' The rollback runs before the log entry and NewError.
                        RollbackMySQLTxn()
                        glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & objVendor.ListID & ". " & ActionsString & " " & excepError.Message, gMyName, False)
                        NewError(TableNameQB, "Populating MySQL server db", excepError.Message, "",
                                 Nothing)
                    End Try
                Else
                    ' Vendors with no notes only get the delete, outside any Try.
                    DeleteChildRecordFromDB("additionalnotesret", objVendor.ListID)
                End If
            Next

            ' The fourth and last pass replaces prefillaccountret rows.
            For Each objVendor In _vendorList
                If objVendor.prefillAccountRetList.Count > 0 Then
                    Try
                        RaiseEvent StatusEvent("Sending to database: PrefillAccountRef")
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Return
                        End If
                        ' Prefill accounts are replaced the same way: the vendor's rows are
                        ' deleted first, then each account is inserted.
                        ExecMySQLTxnText("START TRANSACTION")
                        ' The delete uses the vendor's ListID, inside the transaction.
                        DeleteChildRecordFromDB("prefillaccountret", objVendor.ListID)
                        RaiseEvent StatusEvent("Sending to database: PrefillAccountRef")
                        Dim addedRec As Long = 0
                        Dim recTotal As Long = objVendor.prefillAccountRetList.Count
                        ' Each prefill account is inserted in list order.
                        For Each prefillAccount In objVendor.prefillAccountRetList
                            addedRec += 1
                            RaiseEvent RecordEvent(addedRec, recTotal)
                            sFieldStr = ""
                            sValueStr = ""
                            ActionsString = "INSERT INTO prefillaccountret ( "
                            commandMySQL = New MySql.Data.MySqlClient.MySqlCommand

                            With commandMySQL
                                .Parameters.Clear()

                                ' ListID here is the prefill account's own ListID, taken from the
                                ' item. The delete above used the vendor's ListID.
                                If prefillAccount.ListID <> "" Then
                                    .Parameters.AddWithValue("@ListID", prefillAccount.ListID)
                                    ' ListID opens the column list without a comma.
                                    sFieldStr += "ListID"
                                    sValueStr += "@ListID"

                                End If

                                ' FullName, PARENT_IDKEY and SeqNum each add a leading comma,
                                ' since ListID opens the list.
                                If prefillAccount.FullName <> "" Then
                                    ' FullName is bound as text.
                                    .Parameters.AddWithValue("@FullName", prefillAccount.FullName)
                                    sFieldStr += ",FullName"
                                    sValueStr += ",@FullName"

                                End If
                                If prefillAccount.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", prefillAccount.PARENT_IDKEY)
                                    sFieldStr += ",PARENT_IDKEY"
                                    sValueStr += ",@PARENT_IDKEY"
                                End If

                                ' SeqNum follows the same -1 rule.
                                If prefillAccount.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", prefillAccount.SeqNum.ToString())
                                    sFieldStr += ",SeqNum"
                                    sValueStr += ",@SeqNum"
                                End If

                                ' Example: with ListID, FullName and SeqNum 0, the text is "INSERT
                                ' INTO prefillaccountret ( ListID,FullName,SeqNum ) VALUES (
                                ' @ListID,@FullName,@SeqNum )".
                                ActionsString = ActionsString + sFieldStr + " ) VALUES ( " + sValueStr + " )"
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = ActionsString
                            End With

                            commandMySQL.ExecuteNonQuery()
                            commandMySQL.Dispose()

                        Next
                        ' COMMIT covers the vendor's delete and all its prefill inserts.
                        ExecMySQLTxnText("COMMIT")
                    Catch excepError As Exception
                        ' The command disposed here may be the failing insert or one already
                        ' disposed.
                        If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                        ' The logged ListID is always the vendor's, even when the failing row is a
                        ' nested item.
                        RollbackMySQLTxn()
                        ' The logged statement is the last prefill insert built for this vendor,
                        ' unless the failure came before any insert was built.
                        glog.LogEntry(gError, "Error Populating MySQL server db. ListID:" & objVendor.ListID & ". " & ActionsString & " " & excepError.Message, gMyName, False)
                        NewError(TableNameQB, "Populating MySQL server db", excepError.Message, "",
                                 Nothing)
                    End Try
                Else
                    ' This delete is outside the Try, as in the earlier passes.
                    DeleteChildRecordFromDB("prefillaccountret", objVendor.ListID)
                End If

            Next
        End If
    End Sub


#End Region
End Class
