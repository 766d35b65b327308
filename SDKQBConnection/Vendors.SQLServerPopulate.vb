Imports System.Data.SqlClient

Partial Public Class Vendors
#Region "SQLServer"


    ''' <summary>
    ''' Writes each vendor in _vendorList to the vendor table. A vendor whose ListID is already
    ''' stored is updated, and any other vendor is inserted. Then, if gSupportSubTablesPopulate is
    ''' set, four passes write additional contacts, contacts with their own details, additional
    ''' notes and prefill accounts. An empty list raises no events and writes nothing. Errors are
    ''' logged per vendor and do not stop the run; only gCancel ends it early. gRecordSent,
    ''' gRowsUpdated and gRowsAdded are accumulated, not reset, here.
    ''' </summary>
    Private Sub SQLServerPopulate(ByVal _vendorList As List(Of Vendor))
        ' command1 holds only the text of the COUNT(*) queries and is reassigned before each use:
        ' once per vendor when the existence check runs, and once per contact in the contacts
        ' pass. The method neither opens nor closes oConnSQL, so that connection must already be
        ' open when SQLServerPopulate is called. On a closed connection every ExecuteScalar and
        ' ExecuteNonQuery throws, and each vendor in turn is logged as an error instead of being
        ' written.
        Dim command1 As String = ""
        ' commandSQLText is one buffer for every statement the method builds, from the vendor
        ' UPDATE or INSERT to the child-row INSERTs. Each builder starts it afresh with its own
        ' opening words, such as "UPDATE vendor Set " or "INSERT INTO contactsret ( ", and each
        ' Catch writes its current content to the log next to the exception message.
        Dim commandSQLText As String = ""
        ' fields and values are the two halves of each INSERT: the column names and the matching @
        ' placeholders, kept in the same order. Both are declared once for the method and shared
        ' by the vendor INSERT and the three child-table builders, so every builder resets them to
        ' "" before its first column. Without that reset, a second vendor with ListID and Name set
        ' would produce the column list "ListID,NameListID,Name".
        Dim fields As String = ""
        Dim values As String = ""
        ' recordcount is declared outside the loop and is only assigned when the existence check
        ' below runs. When that check is skipped, it keeps the value it last held. It starts at 0,
        ' so a vendor reached without a check goes to the INSERT branch. It is an Object because
        ' ExecuteScalar returns one, which makes the comparison with 0 below late-bound.
        Dim recordcount As Object = 0

        ' Each vendor is handled inside its own Try, so a failure affects only that vendor's main
        ' row.
        For Each vendor1 As Vendor In _vendorList
            ' The Catch below takes every Exception type, so a date or number that fails to
            ' convert, a rejected SQL statement and a lost connection are all handled alike. The
            ' command is disposed, the failure is logged and passed to NewError, and the loop
            ' moves on to the next vendor without rethrowing.
            Try
                ' Cancellation is checked once per vendor, before any work on it. Exit Sub also
                ' skips all four child-table passes, so the vendors already written in this run
                ' keep the child rows they had before.
                If gCancel Then
                    ' CancelEvent is raised before leaving so that listeners learn the run stopped
                    ' early. The vendor rows written earlier in this loop are not undone, because
                    ' the method begins no transaction anywhere in its main loop.
                    RaiseEvent CancelEvent()
                    ' Exit Sub inside the Try bypasses the Catch, so a cancellation is neither
                    ' logged nor passed to NewError. gRecordSent, gRowsUpdated and gRowsAdded keep
                    ' the values reached before the cancelled vendor.
                    Exit Sub
                End If
                ' gRecordSent counts vendors attempted, not vendors written. It rises before any
                ' database work, so vendors that later fail are included, and RecordEvent reports
                ' it against gtotalRecord.
                gRecordSent = gRecordSent + 1

                ' Cleared so that a failure in the existence check logs an empty statement instead
                ' of the text left from the previous vendor.
                commandSQLText = ""

                ' Status and progress are raised before the database work, so the display shows
                ' the vendor being attempted even if it then fails.
                RaiseEvent StatusEvent("Sending to database: Vendor")
                ' For example, with gRecordSent at 0 on entry and three vendors, the reports are
                ' 1, 2 and 3 against gtotalRecord. This method never assigns gtotalRecord, so the
                ' total shown is whatever value it already holds when the run starts.
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                'Check first if record already in Database
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    ' The test above reads as gSupportUserDataField Or (gAppendData = "") Or
                    ' mRefreshing, because = binds tighter than Or, and Or evaluates all three
                    ' parts without short-circuiting. For example, with gAppendData "x" and both
                    ' flags False the count is skipped. With gAppendData "" the count runs
                    ' whatever the two flags are.
                    command1 = "SELECT COUNT(*) FROM vendor WHERE ListID = @ListID"
                    ' commandSQL is not declared in this method. Each statement here assigns it a
                    ' new SqlCommand, so parameters added for one statement never carry into the
                    ' next.
                    commandSQL = New SqlCommand(command1, oConnSQL)
                    ' If() turns a Nothing ListID into "", so the parameter always carries a
                    ' value. An empty ListID then counts only rows whose stored ListID is itself
                    ' empty.
                    commandSQL.Parameters.AddWithValue("@ListID", If(vendor1.ListID, ""))
                    ' COUNT(*) always returns exactly one row, so the result is an integer and
                    ' never Nothing. It is 0 when the vendor is not stored yet and 1 when it is.
                    ' If the same ListID is stored twice it is 2, and the UPDATE below then
                    ' rewrites every matching row.
                    recordcount = commandSQL.ExecuteScalar()
                    ' The count command is disposed as soon as its scalar is read. Disposing a
                    ' SqlCommand does not close its connection, so the UPDATE or INSERT built next
                    ' runs on the same open oConnSQL.
                    commandSQL.Dispose()
                End If

                ' Existing rows are patched, not replaced. Only fields that carry text are
                ' written, so an empty or Nothing value in the source leaves the stored column as
                ' it was; it is never cleared to empty or NULL by this branch.
                If recordcount > 0 Then
                    ' The SET list is built as text, with one item for each field that has a
                    ' value. Every item except TimeCreated brings its own leading comma. When
                    ' TimeCreated is missing, the first item added therefore leaves a stray comma
                    ' right after "Set ", which the Replace after the WHERE clause removes.
                    commandSQLText = "UPDATE vendor Set "
                    commandSQL = New SqlCommand
                    With commandSQL
                        .Parameters.Clear()
                        ' In Visual Basic a Nothing string compares equal to "", so this test and
                        ' every one like it skips both missing and empty fields.
                        ' Convert.ToDateTime parses with the current culture. Text it cannot read
                        ' throws, which sends this vendor to the Catch with no row written.
                        If vendor1.TimeCreated <> "" Then
                            ' Convert.ToDateTime returns a DateTime, so AddWithValue gives
                            ' @TimeCreated a SQL datetime type, and the server stores the parsed
                            ' moment rather than the original text. Text that carries a time-zone
                            ' offset is first shifted to the local time of the machine running
                            ' this code.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(vendor1.TimeCreated))
                            ' TimeCreated is the only SET item written without a leading comma, so
                            ' it has to stay the first field tested. Placed anywhere later, it
                            ' would run straight into the item before it, as in
                            ' ",Name=@NameTimeCreated =@TimeCreated".
                            commandSQLText = commandSQLText & "TimeCreated =@TimeCreated"
                        End If
                        If vendor1.TimeModified <> "" Then
                            ' When TimeCreated is empty, this is the first item added, giving
                            ' "UPDATE vendor Set ,TimeModified=@TimeModified", which is exactly
                            ' the pattern the Replace after the WHERE clause looks for. If
                            ' TimeModified is empty too, the stray comma comes from whichever
                            ' field is added next.
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(vendor1.TimeModified))
                            commandSQLText = commandSQLText & ",TimeModified=@TimeModified"
                        End If
                        If vendor1.EditSequence <> "" Then
                            ' EditSequence is stored as the text received. Being a string, it goes
                            ' to the server as an nvarchar parameter, and SQL Server converts it
                            ' if the column has another type.
                            .Parameters.AddWithValue("@EditSequence", vendor1.EditSequence)
                            commandSQLText = commandSQLText & ",EditSequence=@EditSequence"
                        End If
                        If vendor1.Name <> "" Then
                            ' Name and the other plain text fields are handed to the parameter
                            ' exactly as received, without trimming. A value made only of spaces,
                            ' such as "  ", is not equal to "" and is written. Leading or trailing
                            ' spaces around real text reach the column unchanged.
                            .Parameters.AddWithValue("@Name", vendor1.Name)
                            commandSQLText = commandSQLText & ",Name=@Name"
                        End If
                        If vendor1.IsActive <> "" Then
                            ' Convert.ToBoolean accepts only "True" or "False" in any letter case,
                            ' with surrounding white space allowed. "true" gives True, while "1"
                            ' or "yes" throws and the vendor is skipped.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(vendor1.IsActive))
                            commandSQLText = commandSQLText & ",IsActive=@IsActive"
                        End If
                        If vendor1.ClassRef_ListID <> "" Then
                            ' The ListID and FullName halves of each reference are tested
                            ' separately. If only ClassRef_ListID has text, the UPDATE changes
                            ' that column and the stored ClassRef_FullName stays as it was. After
                            ' several runs, the two halves of one reference can therefore date
                            ' from different runs.
                            .Parameters.AddWithValue("@ClassRef_ListID", vendor1.ClassRef_ListID)
                            commandSQLText = commandSQLText & ",ClassRef_ListID=@ClassRef_ListID"
                        End If
                        If vendor1.ClassRef_FullName <> "" Then
                            ' For example, an incoming vendor with ClassRef_ListID empty and
                            ' ClassRef_FullName set adds only
                            ' ",ClassRef_FullName=@ClassRef_FullName" to the SET list and a single
                            ' parameter to the command.
                            .Parameters.AddWithValue("@ClassRef_FullName", vendor1.ClassRef_FullName)
                            commandSQLText = commandSQLText & ",ClassRef_FullName=@ClassRef_FullName"
                        End If
                        If vendor1.IsTaxAgency <> "" Then
                            ' A Boolean value makes AddWithValue type the parameter as bit, so
                            ' "True" is stored as 1 and "False" as 0. The same holds for each flag
                            ' in this method that passes through Convert.ToBoolean, in both the
                            ' UPDATE and the INSERT.
                            .Parameters.AddWithValue("@IsTaxAgency", Convert.ToBoolean(vendor1.IsTaxAgency))
                            commandSQLText = commandSQLText & ",IsTaxAgency=@IsTaxAgency"
                        End If
                        If vendor1.CompanyName <> "" Then
                            ' A vendor whose CompanyName was cleared at the source keeps its old
                            ' stored company name here, since an empty CompanyName adds no SET
                            ' item. The personal name fields that follow, from Salutation to
                            ' JobTitle, behave the same way, each on its own.
                            .Parameters.AddWithValue("@CompanyName", vendor1.CompanyName)
                            commandSQLText = commandSQLText & ",CompanyName=@CompanyName"
                        End If
                        If vendor1.Salutation <> "" Then
                            .Parameters.AddWithValue("@Salutation", vendor1.Salutation)
                            commandSQLText = commandSQLText & ",Salutation=@Salutation"
                        End If
                        If vendor1.FirstName <> "" Then
                            ' FirstName, MiddleName and LastName are written separately. A middle
                            ' name removed at the source stays in the stored row, while a changed
                            ' first name in the same vendor replaces the stored one.
                            .Parameters.AddWithValue("@FirstName", vendor1.FirstName)
                            commandSQLText = commandSQLText & ",FirstName=@FirstName"
                        End If
                        If vendor1.MiddleName <> "" Then
                            .Parameters.AddWithValue("@MiddleName", vendor1.MiddleName)
                            commandSQLText = commandSQLText & ",MiddleName=@MiddleName"
                        End If
                        If vendor1.LastName <> "" Then
                            .Parameters.AddWithValue("@LastName", vendor1.LastName)
                            commandSQLText = commandSQLText & ",LastName=@LastName"
                        End If
                        If vendor1.JobTitle <> "" Then
                            .Parameters.AddWithValue("@JobTitle", vendor1.JobTitle)
                            commandSQLText = commandSQLText & ",JobTitle=@JobTitle"
                        End If
                        If vendor1.VendorAddress_Addr1 <> "" Then
                            ' Address lines are patched one by one. For example, suppose the
                            ' stored row has VendorAddress_Addr3 "Suite 5" and the incoming vendor
                            ' has Addr1 and Addr2 set but Addr3 empty. The row afterwards holds
                            ' the new first two lines and still the old "Suite 5" as its third.
                            .Parameters.AddWithValue("@VendorAddress_Addr1", vendor1.VendorAddress_Addr1)
                            commandSQLText = commandSQLText & ",VendorAddress_Addr1=@VendorAddress_Addr1"
                        End If
                        If vendor1.VendorAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr2", vendor1.VendorAddress_Addr2)
                            commandSQLText = commandSQLText & ",VendorAddress_Addr2=@VendorAddress_Addr2"
                        End If
                        If vendor1.VendorAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr3", vendor1.VendorAddress_Addr3)
                            commandSQLText = commandSQLText & ",VendorAddress_Addr3=@VendorAddress_Addr3"
                        End If
                        ' This test uses > where the others use <>, with the same outcome. Nothing
                        ' compares as "", and no string sorts before the empty string, so > "" is
                        ' true exactly when the field has text.
                        If vendor1.VendorAddress_Addr4 > "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr4", vendor1.VendorAddress_Addr4)
                            commandSQLText = commandSQLText & ",VendorAddress_Addr4=@VendorAddress_Addr4"
                        End If
                        If vendor1.VendorAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr5", vendor1.VendorAddress_Addr5)
                            commandSQLText = commandSQLText & ",VendorAddress_Addr5=@VendorAddress_Addr5"
                        End If
                        If vendor1.VendorAddress_City <> "" Then
                            ' City, State, PostalCode and Country are separate columns with
                            ' separate tests. A new city sent with an empty postal code updates
                            ' the city column and keeps the stored postal code.
                            .Parameters.AddWithValue("@VendorAddress_City", vendor1.VendorAddress_City)
                            commandSQLText = commandSQLText & ",VendorAddress_City=@VendorAddress_City"
                        End If
                        If vendor1.VendorAddress_State <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_State", vendor1.VendorAddress_State)
                            commandSQLText = commandSQLText & ",VendorAddress_State=@VendorAddress_State"
                        End If
                        If vendor1.VendorAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_PostalCode", vendor1.VendorAddress_PostalCode)
                            commandSQLText = commandSQLText & ",VendorAddress_PostalCode=@VendorAddress_PostalCode"
                        End If
                        If vendor1.VendorAddress_Country <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Country", vendor1.VendorAddress_Country)
                            commandSQLText = commandSQLText & ",VendorAddress_Country=@VendorAddress_Country"
                        End If
                        If vendor1.VendorAddress_Note <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Note", vendor1.VendorAddress_Note)
                            commandSQLText = commandSQLText & ",VendorAddress_Note=@VendorAddress_Note"
                        End If
                        If vendor1.ShipAddress_Addr1 <> "" Then
                            ' The ship address follows the same patch rule as the vendor address
                            ' but uses its own columns. Within one UPDATE, either address can
                            ' change while the other keeps every stored line.
                            .Parameters.AddWithValue("@ShipAddress_Addr1", vendor1.ShipAddress_Addr1)
                            commandSQLText = commandSQLText & ",ShipAddress_Addr1=@ShipAddress_Addr1"
                        End If
                        If vendor1.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", vendor1.ShipAddress_Addr2)
                            commandSQLText = commandSQLText & ",ShipAddress_Addr2=@ShipAddress_Addr2"
                        End If
                        If vendor1.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", vendor1.ShipAddress_Addr3)
                            commandSQLText = commandSQLText & ",ShipAddress_Addr3=@ShipAddress_Addr3"
                        End If
                        If vendor1.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", vendor1.ShipAddress_Addr4)
                            commandSQLText = commandSQLText & ",ShipAddress_Addr4=@ShipAddress_Addr4"
                        End If
                        If vendor1.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", vendor1.ShipAddress_Addr5)
                            commandSQLText = commandSQLText & ",ShipAddress_Addr5=@ShipAddress_Addr5"
                        End If
                        If vendor1.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", vendor1.ShipAddress_City)
                            commandSQLText = commandSQLText & ",ShipAddress_City=@ShipAddress_City"
                        End If
                        If vendor1.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", vendor1.ShipAddress_State)
                            commandSQLText = commandSQLText & ",ShipAddress_State=@ShipAddress_State"
                        End If
                        If vendor1.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", vendor1.ShipAddress_PostalCode)
                            commandSQLText = commandSQLText & ",ShipAddress_PostalCode=@ShipAddress_PostalCode"
                        End If
                        If vendor1.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", vendor1.ShipAddress_Country)
                            commandSQLText = commandSQLText & ",ShipAddress_Country=@ShipAddress_Country"
                        End If
                        If vendor1.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", vendor1.ShipAddress_Note)
                            commandSQLText = commandSQLText & ",ShipAddress_Note=@ShipAddress_Note"
                        End If
                        If vendor1.Phone <> "" Then
                            ' Phone numbers and the e-mail fields are stored as the text received.
                            ' Nothing here checks their format, so any non-empty string is sent to
                            ' the server as it is.
                            .Parameters.AddWithValue("@Phone", vendor1.Phone)
                            commandSQLText = commandSQLText & ",Phone=@Phone"
                        End If
                        If vendor1.Mobile <> "" Then
                            .Parameters.AddWithValue("@Mobile", vendor1.Mobile)
                            commandSQLText = commandSQLText & ",Mobile=@Mobile"
                        End If
                        If vendor1.Pager <> "" Then
                            .Parameters.AddWithValue("@Pager", vendor1.Pager)
                            commandSQLText = commandSQLText & ",Pager=@Pager"
                        End If
                        If vendor1.AltPhone <> "" Then
                            .Parameters.AddWithValue("@AltPhone", vendor1.AltPhone)
                            commandSQLText = commandSQLText & ",AltPhone=@AltPhone"
                        End If
                        If vendor1.Fax <> "" Then
                            .Parameters.AddWithValue("@Fax", vendor1.Fax)
                            commandSQLText = commandSQLText & ",Fax=@Fax"
                        End If
                        If vendor1.Email <> "" Then
                            .Parameters.AddWithValue("@Email", vendor1.Email)
                            commandSQLText = commandSQLText & ",Email=@Email"
                        End If
                        If vendor1.Cc <> "" Then
                            .Parameters.AddWithValue("@Cc", vendor1.Cc)
                            commandSQLText = commandSQLText & ",Cc=@Cc"
                        End If
                        If vendor1.Contact <> "" Then
                            ' Contact and AltContact are single text columns on the vendor row.
                            ' Full contact records for the vendor, with their own names, dates and
                            ' details, go to contactsret in the second child pass.
                            .Parameters.AddWithValue("@Contact", vendor1.Contact)
                            commandSQLText = commandSQLText & ",Contact=@Contact"
                        End If
                        If vendor1.AltContact <> "" Then
                            .Parameters.AddWithValue("@AltContact", vendor1.AltContact)
                            commandSQLText = commandSQLText & ",AltContact=@AltContact"
                        End If
                        If vendor1.NameOnCheck <> "" Then
                            .Parameters.AddWithValue("@NameOnCheck", vendor1.NameOnCheck)
                            commandSQLText = commandSQLText & ",NameOnCheck=@NameOnCheck"
                        End If
                        If vendor1.AccountNumber <> "" Then
                            ' AccountNumber is handed over as a string, so leading zeros, as in
                            ' "00123", reach the server unchanged.
                            .Parameters.AddWithValue("@AccountNumber", vendor1.AccountNumber)
                            commandSQLText = commandSQLText & ",AccountNumber=@AccountNumber"
                        End If
                        If vendor1.Notes <> "" Then
                            ' Notes is the vendor's own note column. The separate collection in
                            ' AdditionalNotesRetList goes to additionalnotesret in the third child
                            ' pass, one row per note.
                            .Parameters.AddWithValue("@Notes", vendor1.Notes)
                            commandSQLText = commandSQLText & ",Notes=@Notes"
                        End If
                        If vendor1.VendorTypeRef_ListID <> "" Then
                            ' VendorTypeRef and the other reference pairs below each carry an
                            ' identifier and a display name. Both halves are stored as text, and
                            ' neither is looked up or checked against another table by this code.
                            .Parameters.AddWithValue("@VendorTypeRef_ListID", vendor1.VendorTypeRef_ListID)
                            commandSQLText = commandSQLText & ",VendorTypeRef_ListID=@VendorTypeRef_ListID"
                        End If
                        If vendor1.VendorTypeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VendorTypeRef_FullName", vendor1.VendorTypeRef_FullName)
                            commandSQLText = commandSQLText & ",VendorTypeRef_FullName=@VendorTypeRef_FullName"
                        End If
                        If vendor1.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", vendor1.TermsRef_ListID)
                            commandSQLText = commandSQLText & ",TermsRef_ListID=@TermsRef_ListID"
                        End If
                        If vendor1.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", vendor1.TermsRef_FullName)
                            commandSQLText = commandSQLText & ",TermsRef_FullName=@TermsRef_FullName"
                        End If
                        If vendor1.CreditLimit <> "" Then
                            ' Convert.ToDecimal uses the invariant culture's separators, so
                            ' "1234.50" gives 1234.50 whatever the machine's culture.
                            .Parameters.AddWithValue("@CreditLimit", Convert.ToDecimal(vendor1.CreditLimit, System.Globalization.CultureInfo.InvariantCulture))
                            commandSQLText = commandSQLText & ",CreditLimit=@CreditLimit"
                        End If
                        If vendor1.VendorTaxIdent <> "" Then
                            ' VendorTaxIdent is stored as received, with any spaces or dashes
                            ' kept. No format check or normalisation happens here.
                            .Parameters.AddWithValue("@VendorTaxIdent", vendor1.VendorTaxIdent)
                            commandSQLText = commandSQLText & ",VendorTaxIdent=@VendorTaxIdent"
                        End If
                        If vendor1.IsVendorEligibleFor1099 <> "" Then
                            .Parameters.AddWithValue("@IsVendorEligibleFor1099", Convert.ToBoolean(vendor1.IsVendorEligibleFor1099))
                            commandSQLText = commandSQLText & ",IsVendorEligibleFor1099=@IsVendorEligibleFor1099"
                        End If
                        If vendor1.Balance <> "" Then
                            ' Balance uses the same invariant parse as CreditLimit, which accepts
                            ' a leading minus sign and comma group separators. "-250.00" gives
                            ' -250.00 and "1,250.00" gives 1250.00. Text with a currency symbol,
                            ' as in "$250", throws and sends the vendor to the Catch.
                            .Parameters.AddWithValue("@Balance", Convert.ToDecimal(vendor1.Balance, System.Globalization.CultureInfo.InvariantCulture))
                            commandSQLText = commandSQLText & ",Balance=@Balance"
                        End If
                        If vendor1.BillingRateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@BillingRateRef_ListID", vendor1.BillingRateRef_ListID)
                            commandSQLText = commandSQLText & ",BillingRateRef_ListID=@BillingRateRef_ListID"
                        End If
                        If vendor1.BillingRateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@BillingRateRef_FullName", vendor1.BillingRateRef_FullName)
                            commandSQLText = commandSQLText & ",BillingRateRef_FullName=@BillingRateRef_FullName"
                        End If
                        If vendor1.ExternalGUID <> "" Then
                            ' ExternalGUID is passed as a string, so no GUID parsing happens in
                            ' this code. If the column has a GUID type, SQL Server performs the
                            ' conversion and rejects text it cannot read.
                            .Parameters.AddWithValue("@ExternalGUID", vendor1.ExternalGUID)
                            commandSQLText = commandSQLText & ",ExternalGUID=@ExternalGUID"
                        End If
                        If vendor1.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", vendor1.SalesTaxCodeRef_ListID)
                            commandSQLText = commandSQLText & ",SalesTaxCodeRef_ListID=@SalesTaxCodeRef_ListID"
                        End If
                        If vendor1.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", vendor1.SalesTaxCodeRef_FullName)
                            commandSQLText = commandSQLText & ",SalesTaxCodeRef_FullName=@SalesTaxCodeRef_FullName"
                        End If
                        If vendor1.OpenBalanceDate <> "" Then
                            ' OpenBalanceDate is parsed like TimeCreated, with the current
                            ' culture. Date-only text becomes midnight of that day. Text whose day
                            ' and month could be swapped is read in the order the machine's
                            ' culture uses.
                            .Parameters.AddWithValue("@OpenBalanceDate", Convert.ToDateTime(vendor1.OpenBalanceDate))
                            commandSQLText = commandSQLText & ",OpenBalanceDate=@OpenBalanceDate"
                        End If
                        If vendor1.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", vendor1.CurrencyRef_ListID)
                            commandSQLText = commandSQLText & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If
                        If vendor1.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", vendor1.CurrencyRef_FullName)
                            commandSQLText = commandSQLText & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If
                        If vendor1.SalesTaxCountry <> "" Then
                            ' SalesTaxCountry and ReportingPeriod are stored as the text received,
                            ' with no conversion, unlike the flags around them that pass through
                            ' Convert.ToBoolean.
                            .Parameters.AddWithValue("@SalesTaxCountry", vendor1.SalesTaxCountry)
                            commandSQLText = commandSQLText & ",SalesTaxCountry=@SalesTaxCountry"
                        End If
                        If vendor1.IsSalesTaxAgency <> "" Then
                            .Parameters.AddWithValue("@IsSalesTaxAgency", Convert.ToBoolean(vendor1.IsSalesTaxAgency))
                            commandSQLText = commandSQLText & ",IsSalesTaxAgency=@IsSalesTaxAgency"
                        End If
                        If vendor1.SalesTaxReturnRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxReturnRef_ListID", vendor1.SalesTaxReturnRef_ListID)
                            commandSQLText = commandSQLText & ",SalesTaxReturnRef_ListID=@SalesTaxReturnRef_ListID"
                        End If
                        If vendor1.SalesTaxReturnRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxReturnRef_FullName", vendor1.SalesTaxReturnRef_FullName)
                            commandSQLText = commandSQLText & ",SalesTaxReturnRef_FullName=@SalesTaxReturnRef_FullName"
                        End If
                        If vendor1.TaxRegistrationNumber <> "" Then
                            .Parameters.AddWithValue("@TaxRegistrationNumber", vendor1.TaxRegistrationNumber)
                            commandSQLText = commandSQLText & ",TaxRegistrationNumber=@TaxRegistrationNumber"
                        End If
                        If vendor1.ReportingPeriod <> "" Then
                            .Parameters.AddWithValue("@ReportingPeriod", vendor1.ReportingPeriod)
                            commandSQLText = commandSQLText & ",ReportingPeriod=@ReportingPeriod"
                        End If
                        If vendor1.IsTaxTrackedOnPurchases <> "" Then
                            ' IsTaxTrackedOnPurchases and IsTaxTrackedOnSales are converted
                            ' independently. One can be written as bit while the other is skipped
                            ' because its source text is empty.
                            .Parameters.AddWithValue("@IsTaxTrackedOnPurchases", Convert.ToBoolean(vendor1.IsTaxTrackedOnPurchases))
                            commandSQLText = commandSQLText & ",IsTaxTrackedOnPurchases=@IsTaxTrackedOnPurchases"
                        End If
                        If vendor1.TaxOnPurchasesAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TaxOnPurchasesAccountRef_ListID", vendor1.TaxOnPurchasesAccountRef_ListID)
                            commandSQLText = commandSQLText & ",TaxOnPurchasesAccountRef_ListID=@TaxOnPurchasesAccountRef_ListID"
                        End If
                        If vendor1.TaxOnPurchasesAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TaxOnPurchasesAccountRef_FullName", vendor1.TaxOnPurchasesAccountRef_FullName)
                            commandSQLText = commandSQLText & ",TaxOnPurchasesAccountRef_FullName=@TaxOnPurchasesAccountRef_FullName"
                        End If
                        If vendor1.IsTaxTrackedOnSales <> "" Then
                            .Parameters.AddWithValue("@IsTaxTrackedOnSales", Convert.ToBoolean(vendor1.IsTaxTrackedOnSales))
                            commandSQLText = commandSQLText & ",IsTaxTrackedOnSales=@IsTaxTrackedOnSales"
                        End If
                        If vendor1.TaxOnSalesAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TaxOnSalesAccountRef_ListID", vendor1.TaxOnSalesAccountRef_ListID)
                            commandSQLText = commandSQLText & ",TaxOnSalesAccountRef_ListID=@TaxOnSalesAccountRef_ListID"
                        End If
                        If vendor1.TaxOnSalesAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TaxOnSalesAccountRef_FullName", vendor1.TaxOnSalesAccountRef_FullName)
                            commandSQLText = commandSQLText & ",TaxOnSalesAccountRef_FullName=@TaxOnSalesAccountRef_FullName"
                        End If
                        If vendor1.IsTaxOnTax <> "" Then
                            ' Every conversion runs while the statement is still being built, so a
                            ' failure in any of them, even this last flag, happens before
                            ' ExecuteNonQuery. The vendor's row is then left entirely untouched,
                            ' never partly updated.
                            .Parameters.AddWithValue("@IsTaxOnTax", Convert.ToBoolean(vendor1.IsTaxOnTax))
                            commandSQLText = commandSQLText & ",IsTaxOnTax=@IsTaxOnTax"
                        End If
                        If vendor1.CustomField1 <> "" Then
                            ' Each of the fifteen custom fields follows the patch rule. A custom
                            ' field emptied at the source keeps its old value in an existing row,
                            ' while for a new row the INSERT branch leaves that column out.
                            .Parameters.AddWithValue("@CustomField1", vendor1.CustomField1)
                            commandSQLText = commandSQLText & ",CustomField1=@CustomField1"
                        End If
                        If vendor1.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", vendor1.CustomField2)
                            commandSQLText = commandSQLText & ",CustomField2=@CustomField2"
                        End If
                        If vendor1.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", vendor1.CustomField3)
                            commandSQLText = commandSQLText & ",CustomField3=@CustomField3"
                        End If
                        If vendor1.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", vendor1.CustomField4)
                            commandSQLText = commandSQLText & ",CustomField4=@CustomField4"
                        End If
                        If vendor1.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", vendor1.CustomField5)
                            commandSQLText = commandSQLText & ",CustomField5=@CustomField5"
                        End If
                        If vendor1.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", vendor1.CustomField6)
                            commandSQLText = commandSQLText & ",CustomField6=@CustomField6"
                        End If
                        If vendor1.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", vendor1.CustomField7)
                            commandSQLText = commandSQLText & ",CustomField7=@CustomField7"
                        End If
                        If vendor1.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", vendor1.CustomField8)
                            commandSQLText = commandSQLText & ",CustomField8=@CustomField8"
                        End If
                        If vendor1.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", vendor1.CustomField9)
                            commandSQLText = commandSQLText & ",CustomField9=@CustomField9"
                        End If
                        If vendor1.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", vendor1.CustomField10)
                            commandSQLText = commandSQLText & ",CustomField10=@CustomField10"
                        End If
                        If vendor1.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", vendor1.CustomField11)
                            commandSQLText = commandSQLText & ",CustomField11=@CustomField11"
                        End If
                        If vendor1.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", vendor1.CustomField12)
                            commandSQLText = commandSQLText & ",CustomField12=@CustomField12"
                        End If
                        If vendor1.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", vendor1.CustomField13)
                            commandSQLText = commandSQLText & ",CustomField13=@CustomField13"
                        End If
                        If vendor1.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", vendor1.CustomField14)
                            commandSQLText = commandSQLText & ",CustomField14=@CustomField14"
                        End If
                        If vendor1.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", vendor1.CustomField15)
                            commandSQLText = commandSQLText & ",CustomField15=@CustomField15"
                        End If
                        ' LSData is set to an empty string on every update, whatever the incoming
                        ' vendor holds. The INSERT branch writes no LSData at all, so a new row
                        ' gets whatever the table supplies for that column when it is omitted.
                        .Parameters.AddWithValue("@LSData", "")
                        commandSQLText = commandSQLText & ",LSData=@LSData"
                        If vendor1.UserData <> "" Then
                            ' UserData is written only when it has text, so, unlike LSData above,
                            ' an update never clears a stored UserData.
                            .Parameters.AddWithValue("@UserData", vendor1.UserData)
                            commandSQLText = commandSQLText & ",UserData=@UserData"
                        End If
                        ' The WHERE clause is appended after all SET items. A new column
                        ' assignment must therefore be added above this block; anything appended
                        ' after it would land behind the WHERE clause.
                        .Parameters.AddWithValue("@ListID", If(vendor1.ListID, ""))
                        commandSQLText = commandSQLText & " WHERE ListID=@ListID"
                        ' Worked example: a vendor with only Name set builds "UPDATE vendor Set
                        ' ,Name=@Name,LSData=@LSData WHERE ListID=@ListID". This Replace turns it
                        ' into "UPDATE vendor Set Name=@Name,LSData=@LSData WHERE ListID=@ListID".
                        ' When TimeCreated is present, there is no comma after "Set " and the
                        ' Replace changes nothing. Because LSData is always added, the SET list is
                        ' never empty.
                        commandSQLText = commandSQLText.Replace("UPDATE vendor Set ,", "UPDATE vendor Set ")

                        ' Connection and text are set only after every parameter is added. Each If
                        ' adds the @name to the text and the matching entry to Parameters
                        ' together. A placeholder left without its parameter makes SQL Server
                        ' reject the statement, so the two halves of every block must stay paired.
                        .Connection = oConnSQL
                        ' CommandType.Text marks the command text as a plain SQL statement rather
                        ' than the name of a stored procedure.
                        .CommandType = Data.CommandType.Text
                        ' CommandText is assigned from commandSQLText as the very last step, so
                        ' the text sent to SQL Server is exactly the text the Catch logs if this
                        ' statement fails.
                        .CommandText = commandSQLText

                    End With
                    ' This method begins no transaction before this statement. BEGIN TRANSACTION
                    ' text appears only in the child passes, after every vendor row has been
                    ' handled.
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    ' The count rises whenever ExecuteNonQuery returns, including when the UPDATE
                    ' matched no row, since the affected-row count is not read. An exception skips
                    ' this line.
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    ' Apart from ListID and LSData, both branches handle the same columns in the
                    ' same order. ListID is inserted by this branch and used as the key by the
                    ' UPDATE, and LSData is written only by the UPDATE. A column added to one
                    ' branch has to be added to the other, or new and existing vendors end up with
                    ' different columns filled.
                    fields = ""
                    values = ""
                    ' The fields and values lists grow in step. Each block adds a column name to
                    ' fields and the matching @name to values, so both lists keep the same order
                    ' and count.
                    commandSQLText = "INSERT INTO vendor ( "

                    commandSQL = New SqlCommand

                    With commandSQL
                        .Parameters.Clear()
                        ' ListID is written only when it has text. It opens both lists with no
                        ' leading comma, and every column after it brings its own comma, so ListID
                        ' has to stay the first field tested in this branch.
                        If vendor1.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", vendor1.ListID)
                            fields = fields & "ListID"
                            values = values & "@ListID"
                        End If
                        If vendor1.TimeCreated <> "" Then
                            ' The INSERT applies the same conversions as the UPDATE, so text that
                            ' fails to convert in one branch fails in the other as well. A change
                            ' to how a field is converted has to be made in both places to keep
                            ' new and existing vendors consistent.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(vendor1.TimeCreated))
                            fields = fields & ",TimeCreated"
                            values = values & ",@TimeCreated"
                        End If
                        If vendor1.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(vendor1.TimeModified))
                            fields = fields & ",TimeModified"
                            values = values & ",@TimeModified"
                        End If
                        If vendor1.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", vendor1.EditSequence)
                            fields = fields & ",EditSequence"
                            values = values & ",@EditSequence"
                        End If
                        If vendor1.Name <> "" Then
                            .Parameters.AddWithValue("@Name", vendor1.Name)
                            fields = fields & ",Name"
                            values = values & ",@Name"
                        End If
                        If vendor1.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(vendor1.IsActive))
                            fields = fields & ",IsActive"
                            values = values & ",@IsActive"
                        End If
                        If vendor1.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", vendor1.ClassRef_ListID)
                            fields = fields & ",ClassRef_ListID"
                            values = values & ",@ClassRef_ListID"
                        End If
                        If vendor1.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", vendor1.ClassRef_FullName)
                            fields = fields & ",ClassRef_FullName"
                            values = values & ",@ClassRef_FullName"
                        End If
                        If vendor1.IsTaxAgency <> "" Then
                            .Parameters.AddWithValue("@IsTaxAgency", Convert.ToBoolean(vendor1.IsTaxAgency))
                            fields = fields & ",IsTaxAgency"
                            values = values & ",@IsTaxAgency"
                        End If
                        If vendor1.CompanyName <> "" Then
                            .Parameters.AddWithValue("@CompanyName", vendor1.CompanyName)
                            fields = fields & ",CompanyName"
                            values = values & ",@CompanyName"
                        End If
                        If vendor1.Salutation <> "" Then
                            .Parameters.AddWithValue("@Salutation", vendor1.Salutation)
                            fields = fields & ",Salutation"
                            values = values & ",@Salutation"
                        End If
                        If vendor1.FirstName <> "" Then
                            .Parameters.AddWithValue("@FirstName", vendor1.FirstName)
                            fields = fields & ",FirstName"
                            values = values & ",@FirstName"
                        End If
                        If vendor1.MiddleName <> "" Then
                            .Parameters.AddWithValue("@MiddleName", vendor1.MiddleName)
                            fields = fields & ",MiddleName"
                            values = values & ",@MiddleName"
                        End If
                        If vendor1.LastName <> "" Then
                            .Parameters.AddWithValue("@LastName", vendor1.LastName)
                            fields = fields & ",LastName"
                            values = values & ",@LastName"
                        End If
                        If vendor1.JobTitle <> "" Then
                            .Parameters.AddWithValue("@JobTitle", vendor1.JobTitle)
                            fields = fields & ",JobTitle"
                            values = values & ",@JobTitle"
                        End If
                        ' Columns left out of the INSERT take the table's default, or NULL where
                        ' there is none. An empty address line therefore ends up as NULL or the
                        ' default, never as an empty string written by this code.
                        If vendor1.VendorAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr1", vendor1.VendorAddress_Addr1)
                            fields = fields & ",VendorAddress_Addr1"
                            values = values & ",@VendorAddress_Addr1"
                        End If
                        If vendor1.VendorAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr2", vendor1.VendorAddress_Addr2)
                            fields = fields & ",VendorAddress_Addr2"
                            values = values & ",@VendorAddress_Addr2"
                        End If
                        If vendor1.VendorAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr3", vendor1.VendorAddress_Addr3)
                            fields = fields & ",VendorAddress_Addr3"
                            values = values & ",@VendorAddress_Addr3"
                        End If
                        ' Here the test is <>, while the UPDATE uses > for the same field; as
                        ' noted there, both are true exactly when the field has text.
                        If vendor1.VendorAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr4", vendor1.VendorAddress_Addr4)
                            fields = fields & ",VendorAddress_Addr4"
                            values = values & ",@VendorAddress_Addr4"
                        End If
                        If vendor1.VendorAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Addr5", vendor1.VendorAddress_Addr5)
                            fields = fields & ",VendorAddress_Addr5"
                            values = values & ",@VendorAddress_Addr5"
                        End If
                        If vendor1.VendorAddress_City <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_City", vendor1.VendorAddress_City)
                            fields = fields & ",VendorAddress_City"
                            values = values & ",@VendorAddress_City"
                        End If
                        If vendor1.VendorAddress_State <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_State", vendor1.VendorAddress_State)
                            fields = fields & ",VendorAddress_State"
                            values = values & ",@VendorAddress_State"
                        End If
                        If vendor1.VendorAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_PostalCode", vendor1.VendorAddress_PostalCode)
                            fields = fields & ",VendorAddress_PostalCode"
                            values = values & ",@VendorAddress_PostalCode"
                        End If
                        If vendor1.VendorAddress_Country <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Country", vendor1.VendorAddress_Country)
                            fields = fields & ",VendorAddress_Country"
                            values = values & ",@VendorAddress_Country"
                        End If
                        If vendor1.VendorAddress_Note <> "" Then
                            .Parameters.AddWithValue("@VendorAddress_Note", vendor1.VendorAddress_Note)
                            fields = fields & ",VendorAddress_Note"
                            values = values & ",@VendorAddress_Note"
                        End If
                        If vendor1.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", vendor1.ShipAddress_Addr1)
                            fields = fields & ",ShipAddress_Addr1"
                            values = values & ",@ShipAddress_Addr1"
                        End If
                        If vendor1.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", vendor1.ShipAddress_Addr2)
                            fields = fields & ",ShipAddress_Addr2"
                            values = values & ",@ShipAddress_Addr2"
                        End If
                        If vendor1.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", vendor1.ShipAddress_Addr3)
                            fields = fields & ",ShipAddress_Addr3"
                            values = values & ",@ShipAddress_Addr3"
                        End If
                        If vendor1.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", vendor1.ShipAddress_Addr4)
                            fields = fields & ",ShipAddress_Addr4"
                            values = values & ",@ShipAddress_Addr4"
                        End If
                        If vendor1.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", vendor1.ShipAddress_Addr5)
                            fields = fields & ",ShipAddress_Addr5"
                            values = values & ",@ShipAddress_Addr5"
                        End If
                        If vendor1.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", vendor1.ShipAddress_City)
                            fields = fields & ",ShipAddress_City"
                            values = values & ",@ShipAddress_City"
                        End If
                        If vendor1.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", vendor1.ShipAddress_State)
                            fields = fields & ",ShipAddress_State"
                            values = values & ",@ShipAddress_State"
                        End If
                        If vendor1.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", vendor1.ShipAddress_PostalCode)
                            fields = fields & ",ShipAddress_PostalCode"
                            values = values & ",@ShipAddress_PostalCode"
                        End If
                        If vendor1.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", vendor1.ShipAddress_Country)
                            fields = fields & ",ShipAddress_Country"
                            values = values & ",@ShipAddress_Country"
                        End If
                        If vendor1.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", vendor1.ShipAddress_Note)
                            fields = fields & ",ShipAddress_Note"
                            values = values & ",@ShipAddress_Note"
                        End If
                        If vendor1.Phone <> "" Then
                            .Parameters.AddWithValue("@Phone", vendor1.Phone)
                            fields = fields & ",Phone"
                            values = values & ",@Phone"
                        End If
                        If vendor1.Mobile <> "" Then
                            .Parameters.AddWithValue("@Mobile", vendor1.Mobile)
                            fields = fields & ",Mobile"
                            values = values & ",@Mobile"
                        End If
                        If vendor1.Pager <> "" Then
                            .Parameters.AddWithValue("@Pager", vendor1.Pager)
                            fields = fields & ",Pager"
                            values = values & ",@Pager"
                        End If
                        If vendor1.AltPhone <> "" Then
                            .Parameters.AddWithValue("@AltPhone", vendor1.AltPhone)
                            fields = fields & ",AltPhone"
                            values = values & ",@AltPhone"
                        End If
                        If vendor1.Fax <> "" Then
                            .Parameters.AddWithValue("@Fax", vendor1.Fax)
                            fields = fields & ",Fax"
                            values = values & ",@Fax"
                        End If
                        If vendor1.Email <> "" Then
                            .Parameters.AddWithValue("@Email", vendor1.Email)
                            fields = fields & ",Email"
                            values = values & ",@Email"
                        End If
                        If vendor1.Cc <> "" Then
                            .Parameters.AddWithValue("@Cc", vendor1.Cc)
                            fields = fields & ",Cc"
                            values = values & ",@Cc"
                        End If
                        If vendor1.Contact <> "" Then
                            .Parameters.AddWithValue("@Contact", vendor1.Contact)
                            fields = fields & ",Contact"
                            values = values & ",@Contact"
                        End If
                        If vendor1.AltContact <> "" Then
                            .Parameters.AddWithValue("@AltContact", vendor1.AltContact)
                            fields = fields & ",AltContact"
                            values = values & ",@AltContact"
                        End If
                        If vendor1.NameOnCheck <> "" Then
                            .Parameters.AddWithValue("@NameOnCheck", vendor1.NameOnCheck)
                            fields = fields & ",NameOnCheck"
                            values = values & ",@NameOnCheck"
                        End If
                        If vendor1.AccountNumber <> "" Then
                            .Parameters.AddWithValue("@AccountNumber", vendor1.AccountNumber)
                            fields = fields & ",AccountNumber"
                            values = values & ",@AccountNumber"
                        End If
                        If vendor1.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", vendor1.Notes)
                            fields = fields & ",Notes"
                            values = values & ",@Notes"
                        End If
                        If vendor1.VendorTypeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@VendorTypeRef_ListID", vendor1.VendorTypeRef_ListID)
                            fields = fields & ",VendorTypeRef_ListID"
                            values = values & ",@VendorTypeRef_ListID"
                        End If
                        If vendor1.VendorTypeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@VendorTypeRef_FullName", vendor1.VendorTypeRef_FullName)
                            fields = fields & ",VendorTypeRef_FullName"
                            values = values & ",@VendorTypeRef_FullName"
                        End If
                        If vendor1.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", vendor1.TermsRef_ListID)
                            fields = fields & ",TermsRef_ListID"
                            values = values & ",@TermsRef_ListID"
                        End If
                        If vendor1.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", vendor1.TermsRef_FullName)
                            fields = fields & ",TermsRef_FullName"
                            values = values & ",@TermsRef_FullName"
                        End If
                        If vendor1.CreditLimit <> "" Then
                            .Parameters.AddWithValue("@CreditLimit", Convert.ToDecimal(vendor1.CreditLimit, System.Globalization.CultureInfo.InvariantCulture))
                            fields = fields & ",CreditLimit"
                            values = values & ",@CreditLimit"
                        End If
                        If vendor1.VendorTaxIdent <> "" Then
                            .Parameters.AddWithValue("@VendorTaxIdent", vendor1.VendorTaxIdent)
                            fields = fields & ",VendorTaxIdent"
                            values = values & ",@VendorTaxIdent"
                        End If
                        If vendor1.IsVendorEligibleFor1099 <> "" Then
                            .Parameters.AddWithValue("@IsVendorEligibleFor1099", Convert.ToBoolean(vendor1.IsVendorEligibleFor1099))
                            fields = fields & ",IsVendorEligibleFor1099"
                            values = values & ",@IsVendorEligibleFor1099"
                        End If
                        If vendor1.Balance <> "" Then
                            .Parameters.AddWithValue("@Balance", Convert.ToDecimal(vendor1.Balance, System.Globalization.CultureInfo.InvariantCulture))
                            fields = fields & ",Balance"
                            values = values & ",@Balance"
                        End If
                        If vendor1.BillingRateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@BillingRateRef_ListID", vendor1.BillingRateRef_ListID)
                            fields = fields & ",BillingRateRef_ListID"
                            values = values & ",@BillingRateRef_ListID"
                        End If
                        If vendor1.BillingRateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@BillingRateRef_FullName", vendor1.BillingRateRef_FullName)
                            fields = fields & ",BillingRateRef_FullName"
                            values = values & ",@BillingRateRef_FullName"
                        End If
                        If vendor1.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", vendor1.ExternalGUID)
                            fields = fields & ",ExternalGUID"
                            values = values & ",@ExternalGUID"
                        End If
                        If vendor1.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", vendor1.SalesTaxCodeRef_ListID)
                            fields = fields & ",SalesTaxCodeRef_ListID"
                            values = values & ",@SalesTaxCodeRef_ListID"
                        End If
                        If vendor1.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", vendor1.SalesTaxCodeRef_FullName)
                            fields = fields & ",SalesTaxCodeRef_FullName"
                            values = values & ",@SalesTaxCodeRef_FullName"
                        End If
                        If vendor1.OpenBalanceDate <> "" Then
                            .Parameters.AddWithValue("@OpenBalanceDate", Convert.ToDateTime(vendor1.OpenBalanceDate))
                            fields = fields & ",OpenBalanceDate"
                            values = values & ",@OpenBalanceDate"
                        End If
                        If vendor1.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", vendor1.CurrencyRef_ListID)
                            fields = fields & ",CurrencyRef_ListID"
                            values = values & ",@CurrencyRef_ListID"
                        End If
                        If vendor1.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", vendor1.CurrencyRef_FullName)
                            fields = fields & ",CurrencyRef_FullName"
                            values = values & ",@CurrencyRef_FullName"
                        End If
                        If vendor1.SalesTaxCountry <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCountry", vendor1.SalesTaxCountry)
                            fields = fields & ",SalesTaxCountry"
                            values = values & ",@SalesTaxCountry"
                        End If
                        If vendor1.IsSalesTaxAgency <> "" Then
                            .Parameters.AddWithValue("@IsSalesTaxAgency", Convert.ToBoolean(vendor1.IsSalesTaxAgency))
                            fields = fields & ",IsSalesTaxAgency"
                            values = values & ",@IsSalesTaxAgency"
                        End If
                        If vendor1.SalesTaxReturnRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxReturnRef_ListID", vendor1.SalesTaxReturnRef_ListID)
                            fields = fields & ",SalesTaxReturnRef_ListID"
                            values = values & ",@SalesTaxReturnRef_ListID"
                        End If
                        If vendor1.SalesTaxReturnRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxReturnRef_FullName", vendor1.SalesTaxReturnRef_FullName)
                            fields = fields & ",SalesTaxReturnRef_FullName"
                            values = values & ",@SalesTaxReturnRef_FullName"
                        End If
                        If vendor1.TaxRegistrationNumber <> "" Then
                            .Parameters.AddWithValue("@TaxRegistrationNumber", vendor1.TaxRegistrationNumber)
                            fields = fields & ",TaxRegistrationNumber"
                            values = values & ",@TaxRegistrationNumber"
                        End If
                        If vendor1.ReportingPeriod <> "" Then
                            .Parameters.AddWithValue("@ReportingPeriod", vendor1.ReportingPeriod)
                            fields = fields & ",ReportingPeriod"
                            values = values & ",@ReportingPeriod"
                        End If
                        If vendor1.IsTaxTrackedOnPurchases <> "" Then
                            .Parameters.AddWithValue("@IsTaxTrackedOnPurchases", Convert.ToBoolean(vendor1.IsTaxTrackedOnPurchases))
                            fields = fields & ",IsTaxTrackedOnPurchases"
                            values = values & ",@IsTaxTrackedOnPurchases"
                        End If
                        If vendor1.TaxOnPurchasesAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TaxOnPurchasesAccountRef_ListID", vendor1.TaxOnPurchasesAccountRef_ListID)
                            fields = fields & ",TaxOnPurchasesAccountRef_ListID"
                            values = values & ",@TaxOnPurchasesAccountRef_ListID"
                        End If
                        If vendor1.TaxOnPurchasesAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TaxOnPurchasesAccountRef_FullName", vendor1.TaxOnPurchasesAccountRef_FullName)
                            fields = fields & ",TaxOnPurchasesAccountRef_FullName"
                            values = values & ",@TaxOnPurchasesAccountRef_FullName"
                        End If
                        If vendor1.IsTaxTrackedOnSales <> "" Then
                            .Parameters.AddWithValue("@IsTaxTrackedOnSales", Convert.ToBoolean(vendor1.IsTaxTrackedOnSales))
                            fields = fields & ",IsTaxTrackedOnSales"
                            values = values & ",@IsTaxTrackedOnSales"
                        End If
                        If vendor1.TaxOnSalesAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TaxOnSalesAccountRef_ListID", vendor1.TaxOnSalesAccountRef_ListID)
                            fields = fields & ",TaxOnSalesAccountRef_ListID"
                            values = values & ",@TaxOnSalesAccountRef_ListID"
                        End If
                        If vendor1.TaxOnSalesAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TaxOnSalesAccountRef_FullName", vendor1.TaxOnSalesAccountRef_FullName)
                            fields = fields & ",TaxOnSalesAccountRef_FullName"
                            values = values & ",@TaxOnSalesAccountRef_FullName"
                        End If
                        If vendor1.IsTaxOnTax <> "" Then
                            .Parameters.AddWithValue("@IsTaxOnTax", Convert.ToBoolean(vendor1.IsTaxOnTax))
                            fields = fields & ",IsTaxOnTax"
                            values = values & ",@IsTaxOnTax"
                        End If
                        ' Only the names added to fields have to match real columns of the vendor
                        ' table. The @ names are local to this command and only need to agree
                        ' between values and the AddWithValue call in the same block.
                        If vendor1.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", vendor1.CustomField1)
                            fields = fields & ",CustomField1"
                            values = values & ",@CustomField1"
                        End If
                        If vendor1.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", vendor1.CustomField2)
                            fields = fields & ",CustomField2"
                            values = values & ",@CustomField2"
                        End If
                        If vendor1.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", vendor1.CustomField3)
                            fields = fields & ",CustomField3"
                            values = values & ",@CustomField3"
                        End If
                        If vendor1.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", vendor1.CustomField4)
                            fields = fields & ",CustomField4"
                            values = values & ",@CustomField4"
                        End If
                        If vendor1.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", vendor1.CustomField5)
                            fields = fields & ",CustomField5"
                            values = values & ",@CustomField5"
                        End If
                        If vendor1.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", vendor1.CustomField6)
                            fields = fields & ",CustomField6"
                            values = values & ",@CustomField6"
                        End If
                        If vendor1.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", vendor1.CustomField7)
                            fields = fields & ",CustomField7"
                            values = values & ",@CustomField7"
                        End If
                        If vendor1.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", vendor1.CustomField8)
                            fields = fields & ",CustomField8"
                            values = values & ",@CustomField8"
                        End If
                        If vendor1.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", vendor1.CustomField9)
                            fields = fields & ",CustomField9"
                            values = values & ",@CustomField9"
                        End If
                        If vendor1.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", vendor1.CustomField10)
                            fields = fields & ",CustomField10"
                            values = values & ",@CustomField10"
                        End If
                        If vendor1.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", vendor1.CustomField11)
                            fields = fields & ",CustomField11"
                            values = values & ",@CustomField11"
                        End If
                        If vendor1.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", vendor1.CustomField12)
                            fields = fields & ",CustomField12"
                            values = values & ",@CustomField12"
                        End If
                        If vendor1.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", vendor1.CustomField13)
                            fields = fields & ",CustomField13"
                            values = values & ",@CustomField13"
                        End If
                        If vendor1.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", vendor1.CustomField14)
                            fields = fields & ",CustomField14"
                            values = values & ",@CustomField14"
                        End If
                        If vendor1.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", vendor1.CustomField15)
                            fields = fields & ",CustomField15"
                            values = values & ",@CustomField15"
                        End If
                        If vendor1.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", vendor1.UserData)
                            fields = fields & ",UserData"
                            values = values & ",@UserData"
                        End If

                        ' Example: a vendor with only ListID, Name and Phone set gives "INSERT
                        ' INTO vendor ( ListID,Name,Phone ) VALUES ( @ListID,@Name,@Phone )".
                        commandSQLText = commandSQLText & fields & " ) VALUES ( " & values & " )"
                        ' The INSERT runs on the same oConnSQL as the existence check; every
                        ' command in this method shares that one connection.
                        .Connection = oConnSQL
                        .CommandType = Data.CommandType.Text
                        .CommandText = commandSQLText
                    End With
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    ' gRowsAdded rises only after ExecuteNonQuery returns; a failed insert goes to
                    ' the Catch without counting.
                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception
                ' commandSQL refers to the command that was being built or run, or to one already
                ' disposed if the failure came after its Dispose. Calling Dispose again on a
                ' SqlCommand has no further effect.
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                ' An exception for one vendor is logged with its ListID and the SQL text built so
                ' far, then passed to NewError, and the loop goes on with the next vendor. When a
                ' conversion throws partway through, the text is incomplete. For an UPDATE it
                ' holds the SET items added before the failing field. For an INSERT it is still
                ' just "INSERT INTO vendor ( ", since the column list is only joined in at the
                ' end.
                glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & vendor1.ListID & ". " & commandSQLText & " " & ex.Message, gMyName, False)
                ' Both logging calls run for each failed vendor: the log line carries the vendor's
                ' ListID and SQL text, while NewError receives only the exception message. Neither
                ' row counter is raised. Over one run, gRecordSent therefore rises by more than
                ' gRowsUpdated and gRowsAdded together, by the number of vendors that failed.
                Call NewError(TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)
            End Try
        Next

        '-------------------------------------------------------------------------'
        '                       ADDITIONALCONTACTRETS
        '-------------------------------------------------------------------------'
        If gSupportSubTablesPopulate Then

            ' Child tables are written in four separate passes over the whole list, after every
            ' vendor row has been handled, and only when gSupportSubTablesPopulate is set. These
            ' passes do not look at whether a vendor's main row was written, so a vendor whose
            ' UPDATE or INSERT failed above still has its child rows processed here.
            For Each vendor1 As Vendor In _vendorList
                ' A vendor with an empty list gets only the delete call, in the Else branch. Rows
                ' stored earlier for it in additionalcontactret are therefore removed.
                If vendor1.additionalContactList.Count > 0 Then
                    Try
                        ' The status is raised only for vendors that have rows in this list. If no
                        ' vendor has additional contacts, this pass runs through the Else calls
                        ' without showing any status of its own.
                        RaiseEvent StatusEvent("Sending to database: AdditionalContactRef")

                        ' The cancel check sits inside the list test, so in this pass it is
                        ' reached only for vendors that have rows to write.
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            ' The check comes before BEGIN TRANSACTION, so leaving here never
                            ' leaves a transaction open. As in the main loop, Exit Sub bypasses
                            ' the Catch, so nothing is logged, and the contacts, notes and prefill
                            ' passes do not run at all.
                            Exit Sub
                        End If

                        ' DeleteChildRecordFromDB runs before any insert for this vendor, keyed by
                        ' the vendor's ListID, and the rows below are only inserted, never matched
                        ' or updated. The delete and the inserts run in one transaction: if an
                        ' insert fails after this call, the Catch rolls them back, so the vendor
                        ' keeps its stored rows, and moves on to the next vendor.
                        ExecSQLServerTxnText("BEGIN TRANSACTION")
                        Call DeleteChildRecordFromDB("additionalcontactret", vendor1.ListID)

                        RaiseEvent StatusEvent("Sending to database: AdditionalContactRef")
                        Dim count As Long = 0
                        Dim tCount As Long = vendor1.additionalContactList.Count
                        ' This pass raises no RecordEvent, so the progress display keeps whatever
                        ' the previous step last reported.
                        For Each ac As AdditionalContact In vendor1.additionalContactList
                            fields = ""
                            values = ""
                            ' fields, values and the command are rebuilt for each row, so nothing
                            ' from the previous row's statement carries over.
                            commandSQLText = "INSERT INTO additionalcontactret ( "

                            commandSQL = New SqlCommand

                            With commandSQL
                                .Parameters.Clear()
                                ' ContactName starts both lists, so it is the one column added
                                ' without a leading comma.
                                If ac.ContactName <> "" Then
                                    .Parameters.AddWithValue("@ContactName", ac.ContactName)
                                    fields = fields & "ContactName"
                                    values = values & "@ContactName"
                                End If
                                If ac.ContactValue <> "" Then
                                    .Parameters.AddWithValue("@ContactValue", ac.ContactValue)
                                    fields = fields & ",ContactValue"
                                    values = values & ",@ContactValue"
                                End If
                                ' PARENT_IDKEY comes from the row object, not from vendor1.ListID,
                                ' so the stored link is whatever the row carries. This holds even
                                ' though DeleteChildRecordFromDB above was called with the
                                ' vendor's ListID.
                                If ac.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", ac.PARENT_IDKEY)
                                    fields = fields & ",PARENT_IDKEY"
                                    values = values & ",@PARENT_IDKEY"
                                End If

                                ' A SeqNum of -1 means there is no sequence number, and the column
                                ' is left out of the insert. Otherwise the number is sent as text,
                                ' and SQL Server converts it to the column's type.
                                If ac.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", ac.SeqNum.ToString)
                                    fields = fields & ",SeqNum"
                                    values = values & ",@SeqNum"
                                End If

                                ' For example, take a row with ContactName and ContactValue set,
                                ' an empty PARENT_IDKEY and SeqNum 0. It gives "INSERT INTO
                                ' additionalcontactret ( ContactName,ContactValue,SeqNum ) VALUES
                                ' ( @ContactName,@ContactValue,@SeqNum )". SeqNum 0 is kept
                                ' because only -1 is skipped.
                                commandSQLText = commandSQLText & fields & " ) VALUES ( " & values & " )"
                                .Connection = oConnSQL
                                .CommandType = Data.CommandType.Text
                                .CommandText = commandSQLText
                            End With
                            ' Each row is its own statement, so a vendor with four additional
                            ' contacts sends one DeleteChildRecordFromDB call and then four
                            ' INSERTs before the COMMIT text.
                            commandSQL.ExecuteNonQuery()
                            commandSQL.Dispose()

                        Next
                        ' The COMMIT TRANSACTION text is sent once per vendor, after that vendor's
                        ' last row, so each vendor's rows are committed separately from the next
                        ' vendor's.
                        ExecSQLServerTxnText("COMMIT TRANSACTION")
                    Catch ex As Exception
                        If commandSQL IsNot Nothing Then commandSQL.Dispose()
                        ' The logged statement is whatever commandSQLText held last. If the delete
                        ' call fails, that is the text from an earlier statement, possibly one for
                        ' another vendor.
                        RollbackSQLServerTxn()
                        glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & vendor1.ListID & ". " & commandSQLText & " " & ex.Message, gMyName, False)
                        ' NewError gets the same TableNameQB and operation text in every Catch of
                        ' this method, so a child-row failure is reported exactly like a
                        ' vendor-row failure. Only the log line's SQL text tells them apart.
                        Call NewError(TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)
                    End Try
                Else
                    ' This DeleteChildRecordFromDB call is not inside any Try in this method,
                    ' unlike the one in the If branch. An exception from it is not logged or
                    ' reported per vendor. It leaves SQLServerPopulate at once, and the remaining
                    ' vendors of this pass and the passes after it are not processed.
                    Call DeleteChildRecordFromDB("additionalcontactret", vendor1.ListID)
                End If
            Next

            '-------------------------------------------------------------------------'
            '                       CONTACTS RETURN
            '-------------------------------------------------------------------------'

            For Each vendor1 As Vendor In _vendorList
                ' As in the previous pass, a vendor with no contacts gets only the delete call, so
                ' contacts stored for it earlier are removed, though not their extra details.
                If vendor1.contactsRetList.Count > 0 Then
                    Try
                        RaiseEvent StatusEvent("Sending to database: ContactsRet")

                        If gCancel Then
                            ' Cancelling here happens between vendors. The additional contacts
                            ' pass has already run for every vendor, and the vendors earlier in
                            ' this list have been through the contacts pass. Those later in the
                            ' list keep whatever contacts were stored before.
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' The contacts stored for this vendor are handled by ListID here, before
                        ' any contact row is inserted. A failure partway through rolls back the
                        ' delete and the contacts already written, with their extra details.
                        ExecSQLServerTxnText("BEGIN TRANSACTION")
                        Call DeleteChildRecordFromDB("contactsret", vendor1.ListID)

                        RaiseEvent StatusEvent("Sending to database: ContactsRet")
                        Dim count As Long = 0
                        Dim tCount As Long = vendor1.contactsRetList.Count
                        ' RecordEvent counts contacts of the current vendor, so progress restarts
                        ' for each vendor. For example, a vendor with 3 contacts reports 1 of 3, 2
                        ' of 3, 3 of 3.
                        For Each contactRet As ContactsRet In vendor1.contactsRetList
                            count = count + 1
                            RaiseEvent RecordEvent(count, tCount)

                            command1 = "SELECT COUNT(*) FROM contactsret WHERE ListID = @ListID"
                            ' This command receives its text and connection through the
                            ' constructor because the query is fixed. Each INSERT command below
                            ' gets both only after its column lists are built.
                            commandSQL = New SqlCommand(command1, oConnSQL)
                            commandSQL.Parameters.AddWithValue("@ListID", If(contactRet.ListID, ""))
                            ' The count is read on the contact's ListID before the contact row is
                            ' inserted.
                            recordcount = commandSQL.ExecuteScalar()  'check if record already exist
                            commandSQL.Dispose()

                            fields = ""
                            values = ""
                            commandSQLText = "INSERT INTO contactsret ( "

                            commandSQL = New SqlCommand

                            With commandSQL
                                .Parameters.Clear()
                                ' Inserted contacts carry their own ListID. That is also the key
                                ' used below for the contact's extra contact details.
                                If contactRet.ListID <> "" Then
                                    .Parameters.AddWithValue("@ListID", contactRet.ListID)
                                    fields = fields & "ListID"
                                    values = values & "@ListID"
                                End If
                                If contactRet.TimeCreated <> "" Then
                                    ' Contact dates are parsed with the current culture, as the
                                    ' vendor's dates are, so the same text gives the same value in
                                    ' both tables on one machine.
                                    .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(contactRet.TimeCreated))
                                    fields = fields & ",TimeCreated"
                                    values = values & ",@TimeCreated"
                                End If
                                If contactRet.TimeModified <> "" Then
                                    .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(contactRet.TimeModified))
                                    fields = fields & ",TimeModified"
                                    values = values & ",@TimeModified"
                                End If
                                If contactRet.EditSequence <> "" Then
                                    .Parameters.AddWithValue("@EditSequence", contactRet.EditSequence)
                                    fields = fields & ",EditSequence"
                                    values = values & ",@EditSequence"
                                End If
                                ' Contact, Salutation and the name fields of a contact are plain
                                ' text, each left out of the INSERT when empty, like the vendor's
                                ' own name fields.
                                If contactRet.Contact <> "" Then
                                    .Parameters.AddWithValue("@Contact", contactRet.Contact)
                                    fields = fields & ",Contact"
                                    values = values & ",@Contact"
                                End If
                                If contactRet.Salutation <> "" Then
                                    .Parameters.AddWithValue("@Salutation", contactRet.Salutation)
                                    fields = fields & ",Salutation"
                                    values = values & ",@Salutation"
                                End If
                                If contactRet.FirstName <> "" Then
                                    .Parameters.AddWithValue("@FirstName", contactRet.FirstName)
                                    fields = fields & ",FirstName"
                                    values = values & ",@FirstName"
                                End If
                                If contactRet.MiddleName <> "" Then
                                    .Parameters.AddWithValue("@MiddleName", contactRet.MiddleName)
                                    fields = fields & ",MiddleName"
                                    values = values & ",@MiddleName"
                                End If
                                If contactRet.LastName <> "" Then
                                    .Parameters.AddWithValue("@LastName", contactRet.LastName)
                                    fields = fields & ",LastName"
                                    values = values & ",@LastName"
                                End If
                                If contactRet.JobTitle <> "" Then
                                    .Parameters.AddWithValue("@JobTitle", contactRet.JobTitle)
                                    fields = fields & ",JobTitle"
                                    values = values & ",@JobTitle"
                                End If
                                ' The contact's PARENT_IDKEY is taken from the object and written
                                ' only when it has text; this code does not fill it from
                                ' vendor1.ListID.
                                If contactRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", contactRet.PARENT_IDKEY)
                                    fields = fields & ",PARENT_IDKEY"
                                    values = values & ",@PARENT_IDKEY"
                                End If
                                If contactRet.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", contactRet.SeqNum.ToString)
                                    fields = fields & ",SeqNum"
                                    values = values & ",@SeqNum"
                                End If
                                ' For example, take a contact with ListID, FirstName and LastName
                                ' set, every other field empty and SeqNum -1. It gives "INSERT
                                ' INTO contactsret ( ListID,FirstName,LastName ) VALUES (
                                ' @ListID,@FirstName,@LastName )".
                                commandSQLText = commandSQLText & fields & " ) VALUES ( " & values & " )"
                                .Connection = oConnSQL
                                .CommandType = Data.CommandType.Text
                                .CommandText = commandSQLText
                            End With
                            ' The contact row is sent before its detail rows. Both are part of the
                            ' same vendor's round between the BEGIN TRANSACTION and COMMIT
                            ' TRANSACTION texts.
                            commandSQL.ExecuteNonQuery()
                            commandSQL.Dispose()

                            ' A contact's own extra contact details go into the same
                            ' additionalcontactret table as the vendor-level ones, handled under
                            ' the contact's ListID instead of the vendor's. As in the vendor
                            ' pass, this call is made for every contact, even one whose
                            ' additionalContactList is empty. It runs after the contact's own row
                            ' has been inserted.
                            Call DeleteChildRecordFromDB("additionalcontactret", contactRet.ListID)

                            ' One Try covers the whole vendor. An error in any contact or its
                            ' details stops the remaining contacts of this vendor, while the next
                            ' vendor is still processed.
                            For Each ac As AdditionalContact In contactRet.additionalContactList
                                fields = ""
                                values = ""
                                commandSQLText = "INSERT INTO additionalcontactret ( "

                                commandSQL = New SqlCommand

                                With commandSQL
                                    .Parameters.Clear()
                                    If ac.ContactName <> "" Then
                                        .Parameters.AddWithValue("@ContactName", ac.ContactName)
                                        fields = fields & "ContactName"
                                        values = values & "@ContactName"
                                    End If
                                    If ac.ContactValue <> "" Then
                                        .Parameters.AddWithValue("@ContactValue", ac.ContactValue)
                                        fields = fields & ",ContactValue"
                                        values = values & ",@ContactValue"
                                    End If
                                    ' PARENT_IDKEY is written only when it has text; an empty
                                    ' value leaves the column to the table.
                                    If ac.PARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", ac.PARENT_IDKEY)
                                        fields = fields & ",PARENT_IDKEY"
                                        values = values & ",@PARENT_IDKEY"
                                    End If
                                    If ac.SeqNum <> -1 Then
                                        .Parameters.AddWithValue("@SeqNum", ac.SeqNum.ToString)
                                        fields = fields & ",SeqNum"
                                        values = values & ",@SeqNum"
                                    End If
                                    ' For example, a detail with only ContactName and ContactValue
                                    ' set and SeqNum -1 gives "INSERT INTO additionalcontactret (
                                    ' ContactName,ContactValue ) VALUES (
                                    ' @ContactName,@ContactValue )". That is the same shape as the
                                    ' vendor-level rows of the first pass.
                                    commandSQLText = commandSQLText & fields & " ) VALUES ( " & values & " )"
                                    .Connection = oConnSQL
                                    .CommandType = Data.CommandType.Text
                                    .CommandText = commandSQLText
                                End With
                                ' Detail rows are sent one by one, so a contact with two details
                                ' adds two INSERTs to the vendor's round, right after the
                                ' contact's own row.
                                commandSQL.ExecuteNonQuery()
                                commandSQL.Dispose()

                            Next

                        Next
                        ExecSQLServerTxnText("COMMIT TRANSACTION")
                    Catch ex As Exception
                        If commandSQL IsNot Nothing Then commandSQL.Dispose()
                        ' The logged ListID is always the vendor's, even when the failing row is
                        ' one of its contacts or a contact's detail.
                        RollbackSQLServerTxn()
                        glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & vendor1.ListID & ". " & commandSQLText & " " & ex.Message, gMyName, False)
                        Call NewError(TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)
                    End Try
                Else
                    ' As in the first pass, this call runs outside the Try. An exception here is
                    ' not logged per vendor; it leaves the method, and every step after it is
                    ' skipped.
                    Call DeleteChildRecordFromDB("contactsret", vendor1.ListID)
                End If
            Next

            '-------------------------------------------------------------------------'
            '                       ADDITIONALNOTESRET
            '-------------------------------------------------------------------------'
            For Each vendor1 As Vendor In _vendorList
                ' Vendors with no notes get only the delete call, so notes stored for them
                ' earlier are removed.
                If vendor1.AdditionalNotesRetList.Count > 0 Then
                    Try
                        RaiseEvent StatusEvent("Sending to database: AdditionalNotesRet")

                        If gCancel Then
                            ' For example, suppose gCancel is first seen at the third vendor that
                            ' has notes. Every vendor has then been through the additional
                            ' contacts and contacts passes, the vendors before it have been
                            ' through this pass, and the prefill pass does not run at all.
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' Notes for this vendor are handled by the vendor's ListID before the
                        ' inserts, and each note is then inserted as a new row.
                        ExecSQLServerTxnText("BEGIN TRANSACTION")
                        Call DeleteChildRecordFromDB("additionalnotesret", vendor1.ListID)

                        RaiseEvent StatusEvent("Sending to database: AdditionalNotesRet")
                        Dim count As Long = 0
                        Dim tCount As Long = vendor1.AdditionalNotesRetList.Count
                        ' Progress restarts per vendor, with count running from 1 to the vendor's
                        ' number of notes.
                        For Each an As AdditionalNotesRet In vendor1.AdditionalNotesRetList
                            count = count + 1
                            RaiseEvent RecordEvent(count, tCount)

                            fields = ""
                            values = ""
                            'update additional notes table
                            commandSQLText = "INSERT INTO additionalnotesret ( "

                            commandSQL = New SqlCommand

                            With commandSQL
                                .Parameters.Clear()

                                ' NoteID starts both lists, so it is the one column added without
                                ' a leading comma.
                                If an.NoteID <> "" Then
                                    ' NoteID must be plain integer text: "12" gives 12, while
                                    ' "12.0" or "12a" throws. That ends this vendor's notes pass
                                    ' at that note, and the notes before it are rolled back.
                                    .Parameters.AddWithValue("@NoteID", Integer.Parse(an.NoteID))
                                    fields = fields & "NoteID"
                                    values = values & "@NoteID"
                                End If
                                If an.DateNote <> "" Then
                                    ' DateNote is parsed with the current culture, like the vendor
                                    ' dates. Unreadable text throws and ends this vendor's notes
                                    ' pass.
                                    .Parameters.AddWithValue("@DateNote", Convert.ToDateTime(an.DateNote))
                                    fields = fields & ",DateNote"
                                    values = values & ",@DateNote"
                                End If
                                If an.Notes <> "" Then
                                    ' A note is still inserted when its Notes text is empty. The
                                    ' row then holds only the other columns that have values, such
                                    ' as NoteID and SeqNum.
                                    .Parameters.AddWithValue("@Notes", an.Notes)
                                    fields = fields & ",Notes"
                                    values = values & ",@Notes"
                                End If
                                ' PARENT_IDKEY ties the note to its vendor and is left out when
                                ' empty.
                                If an.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", an.PARENT_IDKEY)
                                    fields = fields & ",PARENT_IDKEY"
                                    values = values & ",@PARENT_IDKEY"
                                End If
                                ' -1 marks a note with no sequence number, and the column is then
                                ' omitted.
                                If an.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", an.SeqNum.ToString)
                                    fields = fields & ",SeqNum"
                                    values = values & ",@SeqNum"
                                End If

                                ' For example, take a note with NoteID "7", Notes set, no date or
                                ' PARENT_IDKEY and SeqNum 2. It gives "INSERT INTO
                                ' additionalnotesret ( NoteID,Notes,SeqNum ) VALUES (
                                ' @NoteID,@Notes,@SeqNum )", with @NoteID sent as the integer 7
                                ' and @SeqNum as the text "2".
                                commandSQLText = commandSQLText & fields & " ) VALUES ( " & values & " )"
                                .Connection = oConnSQL
                                .CommandType = Data.CommandType.Text
                                .CommandText = commandSQLText
                            End With
                            ' Notes are inserted one statement at a time in list order, so a
                            ' vendor with three notes sends three INSERTs after its
                            ' DeleteChildRecordFromDB call.
                            commandSQL.ExecuteNonQuery()
                            commandSQL.Dispose()

                        Next
                        ExecSQLServerTxnText("COMMIT TRANSACTION")
                    Catch ex As Exception
                        If commandSQL IsNot Nothing Then commandSQL.Dispose()
                        ' The logged text is the last statement built. A failure in the delete
                        ' call or in Integer.Parse can therefore log the text of an earlier note.
                        RollbackSQLServerTxn()
                        glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & vendor1.ListID & ". " & commandSQLText & " " & ex.Message, gMyName, False)
                        Call NewError(TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)
                    End Try
                Else
                    ' For a vendor without notes, this call is the only step the pass takes, and
                    ' like the other Else calls it runs outside the Try.
                    Call DeleteChildRecordFromDB("additionalnotesret", vendor1.ListID)
                End If
            Next

            '-------------------------------------------------------------------------'
            '                       PREFILLACCOUNTRET
            '-------------------------------------------------------------------------'
            For Each vendor1 As Vendor In _vendorList
                ' Vendors with no prefill accounts get only the delete call, so stored rows for
                ' them are removed.
                If vendor1.prefillAccountRetList.Count > 0 Then
                    Try
                        RaiseEvent StatusEvent("Sending to database: PrefillAccountRef")

                        If gCancel Then
                            ' This is the last cancel check of the run. Once a vendor has passed
                            ' it, that vendor's prefill rows are written whatever gCancel becomes
                            ' meanwhile. The check is met again only at the next vendor that has
                            ' prefill accounts.
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' Prefill accounts for this vendor are handled by the vendor's ListID
                        ' before the inserts.
                        ExecSQLServerTxnText("BEGIN TRANSACTION")
                        Call DeleteChildRecordFromDB("prefillaccountret", vendor1.ListID)

                        RaiseEvent StatusEvent("Sending to database: PrefillAccountRef")
                        Dim count As Long = 0
                        Dim tCount As Long = vendor1.prefillAccountRetList.Count
                        ' count and tCount give per-vendor progress. For example, 2 prefill
                        ' accounts report 1 of 2, then 2 of 2.
                        For Each PrefillAc As PrefillAccountRet In vendor1.prefillAccountRetList
                            count = count + 1
                            RaiseEvent RecordEvent(count, tCount)

                            fields = ""
                            values = ""
                            commandSQLText = "INSERT INTO prefillaccountret ( "

                            commandSQL = New SqlCommand

                            With commandSQL
                                .Parameters.Clear()

                                ' This ListID belongs to the prefill account, not the vendor; the
                                ' link to the vendor is carried by PARENT_IDKEY.
                                If PrefillAc.ListID <> "" Then
                                    .Parameters.AddWithValue("@ListID", PrefillAc.ListID)
                                    ' ListID starts both lists, so it is the one column added
                                    ' without a leading comma.
                                    fields = fields & "ListID"
                                    values = values & "@ListID"
                                End If
                                If PrefillAc.FullName <> "" Then
                                    ' FullName and ListID are tested separately, so a prefill row
                                    ' may carry either one without the other.
                                    .Parameters.AddWithValue("@FullName", PrefillAc.FullName)
                                    fields = fields & ",FullName"
                                    values = values & ",@FullName"
                                End If
                                ' PARENT_IDKEY is written only when it has text.
                                If PrefillAc.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", PrefillAc.PARENT_IDKEY)
                                    fields = fields & ",PARENT_IDKEY"
                                    values = values & ",@PARENT_IDKEY"
                                End If
                                ' -1 marks a missing sequence number, and the column is omitted.
                                ' Otherwise the number is sent as text.
                                If PrefillAc.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", PrefillAc.SeqNum.ToString)
                                    fields = fields & ",SeqNum"
                                    values = values & ",@SeqNum"
                                End If

                                ' For example, take a prefill account with ListID and FullName
                                ' set, every other field empty and SeqNum 0. It gives "INSERT INTO
                                ' prefillaccountret ( ListID,FullName,SeqNum ) VALUES (
                                ' @ListID,@FullName,@SeqNum )".
                                commandSQLText = commandSQLText & fields & " ) VALUES ( " & values & " )"
                                .Connection = oConnSQL
                                .CommandType = Data.CommandType.Text
                                .CommandText = commandSQLText
                            End With
                            ' Each prefill row is sent as soon as it is built. The rows before a
                            ' failing one have already reached the server inside the open round
                            ' when the error occurs.
                            commandSQL.ExecuteNonQuery()
                            commandSQL.Dispose()

                        Next
                        ExecSQLServerTxnText("COMMIT TRANSACTION")
                    Catch ex As Exception
                        If commandSQL IsNot Nothing Then commandSQL.Dispose()
                        ' One failing prefill row stops the rest for this vendor, and the next
                        ' vendor continues.
                        RollbackSQLServerTxn()
                        ' The log line names the vendor's ListID, not the prefill account's, so
                        ' the failing row is identified only by the SQL text and message that
                        ' follow it.
                        glog.LogEntry(gError, "Error Populating Sql server db. ListID:" & vendor1.ListID & ". " & commandSQLText & " " & ex.Message, gMyName, False)
                        Call NewError(TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)
                    End Try
                Else
                    ' After the last vendor, the method returns with no closing StatusEvent or
                    ' RecordEvent, so the display keeps whatever the prefill pass reported last.
                    Call DeleteChildRecordFromDB("prefillaccountret", vendor1.ListID)
                End If
            Next
        End If

    End Sub
#End Region

End Class
