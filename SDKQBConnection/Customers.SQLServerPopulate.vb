Option Explicit On

Imports System.Data.SqlClient
Imports Oracle.ManagedDataAccess.Client
Imports MySql.Data.MySqlClient

Partial Public Class Customers

#Region "Events"

    ' Cancel Event.

    ' Error Event.

    ' Success Event.  Provides count.

    ' Status event.  Provides message.

#End Region

    ''' <summary>
    ''' Fill Data Rows if the table is to be populated to db.
    ''' </summary>
    Private Sub SQLServerPopulate(ByVal _customerList As List(Of Customer))

        ' These strings are declared once, outside every loop. sSQLCmd keeps its last text from
        ' one customer and one pass to the next, so the Catch logs whatever was built most
        ' recently. A failure in the existence lookup, before this customer's command is started,
        ' logs the SQL left over from the previous customer.
        Dim sRecords As String = ""
        ' sSQLCmd is the only one of these strings that reaches the log. sRecords holds the fixed
        ' lookup text, and the update path builds its whole statement in sSQLCmd without touching
        ' the two lists below.
        Dim sSQLCmd As String = ""
        ' Column names for an INSERT, joined by commas. Each insert resets it to empty before
        ' adding its first column, so it never carries names over from another record or another
        ' table.
        Dim sSQLfields As String = ""
        ' Placeholders for an INSERT, one per entry in sSQLfields and in the same order. The two
        ' lists must gain an entry together. If one grows without the other, the column count and
        ' the value count differ and SQL Server rejects the statement.
        Dim sSQLvalues As String = ""
        ' iCount is an Object holding the boxed Int32 that COUNT(*) returns, so the test against
        ' zero below is late-bound. It starts at 0 and only the existence lookup reassigns it; the
        ' update-or-insert choice reads whatever it holds at that point.
        Dim iCount As Object = 0

        ' In the main pass each customer gets its own Try, so one failing record is logged and the
        ' loop continues with the next. All customer rows are written before any child-table rows,
        ' because the sub-table passes below start only after this loop ends.
        For Each cust As Customer In _customerList
            ' The Try spans the existence lookup, the statement build with its type conversions,
            ' and the execute. A failure at any of these stages reaches the same Catch with the
            ' same log format, and the loop then moves on to the next customer.
            Try
                ' The status message is raised again for every customer, not once per run.
                RaiseEvent StatusEvent("Sending to database: Customer")

                ' Cancellation is checked before each customer is written. Exit Sub also skips
                ' every sub-table pass. Rows already written stay in the database, because nothing
                ' here is wrapped in a transaction.
                If gCancel Then
                    ' CancelEvent is raised before leaving because this Sub returns nothing.
                    ' Listeners and the shared gCancel flag are the only ways a caller learns that
                    ' the pass stopped early.
                    RaiseEvent CancelEvent()
                    ' The exit comes before gRecordSent is raised, so the customer that was about
                    ' to be written when the cancel was seen is not counted in the progress
                    ' figures.
                    Exit Sub
                End If

                ' gRecordSent goes up before the write is tried, so progress counts attempts:
                ' records that later fail are included in the count reported with gtotalRecord.
                gRecordSent += 1
                ' Both figures are globals, and this method never resets gRecordSent, so the count
                ' runs on across calls. For example, with gtotalRecord at 2500 and 1000 customers
                ' counted before this one, the next event reports 1001 of 2500.
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' check if exist in sql server db...
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    ' The existence lookup runs only when gSupportUserDataField is set or
                    ' gAppendData is empty. The result decides whether this customer is updated or
                    ' inserted.
                    sRecords = "SELECT COUNT(*) FROM customer WHERE ListID = @ListID"
                    ' The lookup runs on oConnSQL with the table name customer written into its
                    ' text. The UPDATE and INSERT below use the same name, so the lookup checks
                    ' the table those statements write to, whatever TableNameDB holds.
                    commandSQL = New SqlCommand(sRecords, oConnSQL)
                    ' A Nothing ListID becomes an empty string here, so the parameter always
                    ' carries a string value. An empty ListID therefore counts rows whose stored
                    ' ListID is empty.
                    commandSQL.Parameters.AddWithValue("@ListID", If(cust.ListID, ""))
                    ' ExecuteScalar needs oConnSQL to be open already. This method never opens or
                    ' closes it; a closed connection throws, and that only fails this customer
                    ' inside the Try.
                    iCount = commandSQL.ExecuteScalar
                    ' The result is already held in iCount, so the command can be disposed at
                    ' once. The commandSQL field is then replaced by a new command on whichever
                    ' branch follows.
                    commandSQL.Dispose()
                End If

                ' Any count above zero takes the update path, including a ListID stored more than
                ' once, and the UPDATE then changes every matching row. When the lookup runs, a
                ' customer listed twice in the input is inserted the first time and updated the
                ' second, because the first insert is already visible to the second lookup.
                If iCount > 0 Then
                    'update..
                    sSQLCmd = "UPDATE customer Set "

                    ' In VB a Nothing string compares equal to "", so each test below skips both
                    ' missing and blank fields. A blank value in the source never clears a stored
                    ' column on update; only non-empty values overwrite.
                    commandSQL = New SqlCommand()
                    ' Parameters are added as each field is tested, and the text is attached only
                    ' at the end. ADO.NET matches parameters to placeholders by name when the
                    ' command runs, so the order of the AddWithValue calls does not have to follow
                    ' the text.
                    With commandSQL
                        ' TimeCreated is the only SET item written without a leading comma, so it
                        ' has to stay first. Every later item adds its own comma. Example with
                        ' TimeCreated, Name and ListID set: "UPDATE customer Set
                        ' TimeCreated=@TimeCreated,Name=@Name,LSData=@LSData WHERE
                        ' ListID=@ListID".
                        If cust.TimeCreated <> "" Then
                            ' Values are converted to typed .NET values before AddWithValue, which
                            ' infers the SQL type from the .NET type (DateTime, Boolean, Decimal,
                            ' Int32, else NVarChar). Convert.ToDateTime reads the text with the
                            ' current culture, so day/month order depends on the machine settings.
                            ' Text it cannot read throws FormatException, the Catch logs it,
                            ' nothing is written for this customer, and the loop moves on.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(cust.TimeCreated))
                            ' Each SET item pairs a column with a placeholder of the same name,
                            ' and the parameter added just above must carry exactly that name. A
                            ' placeholder with no parameter makes SQL Server reject the statement
                            ' with a "must declare the scalar variable" error.
                            sSQLCmd = sSQLCmd & "TimeCreated=" & "@TimeCreated"
                        End If
                        ' When TimeCreated is blank, this item comes first and starts with a
                        ' comma, as in "UPDATE customer Set ,TimeModified=@TimeModified". The
                        ' Replace after the LSData item removes that comma, whichever item ends up
                        ' first.
                        If cust.TimeModified <> "" Then
                            ' If the text carries a UTC offset, Convert.ToDateTime shifts the
                            ' value to the local time of the machine running the load. The stored
                            ' time then depends on that machine's time zone as well as on its
                            ' culture.
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(cust.TimeModified))
                            sSQLCmd = sSQLCmd & ",TimeModified=@TimeModified"
                        End If
                        If cust.EditSequence <> "" Then
                            ' EditSequence is passed as received, with no conversion, so any
                            ' non-empty text is written and this field cannot fail the customer on
                            ' its own.
                            .Parameters.AddWithValue("@EditSequence", cust.EditSequence)
                            sSQLCmd = sSQLCmd & ",EditSequence=@EditSequence"
                        End If
                        If cust.Name <> "" Then
                            ' AddWithValue types a String parameter as NVarChar, so text fields
                            ' such as Name are sent as Unicode. The column type on the server
                            ' decides how they are stored.
                            .Parameters.AddWithValue("@Name", cust.Name)
                            sSQLCmd = sSQLCmd & ",Name=@Name"
                        End If
                        If cust.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", cust.FullName)
                            sSQLCmd = sSQLCmd & ",FullName=@FullName"
                        End If
                        ' Convert.ToBoolean accepts only "True" or "False", in any case; other
                        ' text throws and this customer is skipped.
                        If cust.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(cust.IsActive))
                            ' A Boolean parameter is sent as a SQL bit, so "True" from the source
                            ' is stored as 1 and "False" as 0.
                            sSQLCmd = sSQLCmd & ",IsActive=@IsActive"
                        End If
                        ' The ListID and FullName halves of a reference, such as ClassRef here,
                        ' are tested one by one. An update can therefore change one half and leave
                        ' the stored value of the other half as it was.
                        If cust.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", cust.ClassRef_ListID)
                            sSQLCmd = sSQLCmd & ",ClassRef_ListID=@ClassRef_ListID"
                        End If
                        If cust.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", cust.ClassRef_FullName)
                            sSQLCmd = sSQLCmd & ",ClassRef_FullName=@ClassRef_FullName"
                        End If
                        If cust.ParentRef_ListID <> "" Then
                            ' Parent references are written as text, exactly as received. Nothing
                            ' here checks that the referenced parent exists in the customer table,
                            ' so a parent row may arrive later in the same run or not at all.
                            .Parameters.AddWithValue("@ParentRef_ListID", cust.ParentRef_ListID)
                            sSQLCmd = sSQLCmd & ",ParentRef_ListID=@ParentRef_ListID"
                        End If
                        If cust.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", cust.ParentRef_FullName)
                            sSQLCmd = sSQLCmd & ",ParentRef_FullName=@ParentRef_FullName"
                        End If
                        ' Int32.Parse accepts only a whole number, so a value such as "1.0" throws
                        ' and this customer is skipped.
                        If cust.Sublevel <> "" Then
                            ' Int32.Parse also accepts surrounding spaces and a leading sign, so "
                            ' 2 " becomes 2. A number beyond the Int32 range throws
                            ' OverflowException instead of FormatException, and the Catch treats
                            ' both the same way.
                            .Parameters.AddWithValue("@Sublevel", Int32.Parse(cust.Sublevel))
                            sSQLCmd = sSQLCmd & ",Sublevel=@Sublevel"
                        End If
                        If cust.CompanyName <> "" Then
                            .Parameters.AddWithValue("@CompanyName", cust.CompanyName)
                            sSQLCmd = sSQLCmd & ",CompanyName=@CompanyName"
                        End If
                        If cust.Salutation <> "" Then
                            .Parameters.AddWithValue("@Salutation", cust.Salutation)
                            sSQLCmd = sSQLCmd & ",Salutation=@Salutation"
                        End If
                        If cust.FirstName <> "" Then
                            ' The name parts are separate SET items. An update with only LastName
                            ' set changes the surname and keeps the stored first and middle names.
                            .Parameters.AddWithValue("@FirstName", cust.FirstName)
                            sSQLCmd = sSQLCmd & ",FirstName=@FirstName"
                        End If
                        If cust.MiddleName <> "" Then
                            .Parameters.AddWithValue("@MiddleName", cust.MiddleName)
                            sSQLCmd = sSQLCmd & ",MiddleName=@MiddleName"
                        End If
                        If cust.LastName <> "" Then
                            .Parameters.AddWithValue("@LastName", cust.LastName)
                            sSQLCmd = sSQLCmd & ",LastName=@LastName"
                        End If
                        If cust.Suffix <> "" Then
                            .Parameters.AddWithValue("@Suffix", cust.Suffix)
                            sSQLCmd = sSQLCmd & ",Suffix=@Suffix"
                        End If
                        If cust.PrintAs <> "" Then
                            .Parameters.AddWithValue("@PrintAs", cust.PrintAs)
                            sSQLCmd = sSQLCmd & ",PrintAs=@PrintAs"
                        End If
                        ' The five address lines are separate columns. With Addr1 and Addr3 set
                        ' and Addr2 blank, the update sends only Addr1 and Addr3, and the stored
                        ' Addr2 keeps whatever it held before.
                        If cust.BillAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr1", cust.BillAddress_Addr1)
                            sSQLCmd = sSQLCmd & ",BillAddress_Addr1=@BillAddress_Addr1"
                        End If
                        If cust.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", cust.BillAddress_Addr2)
                            sSQLCmd = sSQLCmd & ",BillAddress_Addr2=@BillAddress_Addr2"
                        End If
                        If cust.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", cust.BillAddress_Addr3)
                            sSQLCmd = sSQLCmd & ",BillAddress_Addr3=@BillAddress_Addr3"
                        End If
                        If cust.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", cust.BillAddress_Addr4)
                            sSQLCmd = sSQLCmd & ",BillAddress_Addr4=@BillAddress_Addr4"
                        End If
                        If cust.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", cust.BillAddress_Addr5)
                            sSQLCmd = sSQLCmd & ",BillAddress_Addr5=@BillAddress_Addr5"
                        End If
                        If cust.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", cust.BillAddress_City)
                            sSQLCmd = sSQLCmd & ",BillAddress_City=@BillAddress_City"
                        End If
                        If cust.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", cust.BillAddress_State)
                            sSQLCmd = sSQLCmd & ",BillAddress_State=@BillAddress_State"
                        End If
                        If cust.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", cust.BillAddress_PostalCode)
                            sSQLCmd = sSQLCmd & ",BillAddress_PostalCode=@BillAddress_PostalCode"
                        End If
                        If cust.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", cust.BillAddress_Country)
                            sSQLCmd = sSQLCmd & ",BillAddress_Country=@BillAddress_Country"
                        End If
                        If cust.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", cust.BillAddress_Note)
                            sSQLCmd = sSQLCmd & ",BillAddress_Note=@BillAddress_Note"
                        End If
                        ' These ship address columns live on the customer row itself. The
                        ' shiptoaddressret child rows are written in a separate pass, after every
                        ' customer row has been handled.
                        If cust.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", cust.ShipAddress_Addr1)
                            sSQLCmd = sSQLCmd & ",ShipAddress_Addr1=@ShipAddress_Addr1"
                        End If
                        If cust.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", cust.ShipAddress_Addr2)
                            sSQLCmd = sSQLCmd & ",ShipAddress_Addr2=@ShipAddress_Addr2"
                        End If
                        If cust.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", cust.ShipAddress_Addr3)
                            sSQLCmd = sSQLCmd & ",ShipAddress_Addr3=@ShipAddress_Addr3"
                        End If
                        If cust.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", cust.ShipAddress_Addr4)
                            sSQLCmd = sSQLCmd & ",ShipAddress_Addr4=@ShipAddress_Addr4"
                        End If
                        If cust.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", cust.ShipAddress_Addr5)
                            sSQLCmd = sSQLCmd & ",ShipAddress_Addr5=@ShipAddress_Addr5"
                        End If
                        If cust.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", cust.ShipAddress_City)
                            sSQLCmd = sSQLCmd & ",ShipAddress_City=@ShipAddress_City"
                        End If
                        If cust.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", cust.ShipAddress_State)
                            sSQLCmd = sSQLCmd & ",ShipAddress_State=@ShipAddress_State"
                        End If
                        If cust.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", cust.ShipAddress_PostalCode)
                            sSQLCmd = sSQLCmd & ",ShipAddress_PostalCode=@ShipAddress_PostalCode"
                        End If
                        If cust.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", cust.ShipAddress_Country)
                            sSQLCmd = sSQLCmd & ",ShipAddress_Country=@ShipAddress_Country"
                        End If
                        If cust.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", cust.ShipAddress_Note)
                            sSQLCmd = sSQLCmd & ",ShipAddress_Note=@ShipAddress_Note"
                        End If
                        If cust.Phone <> "" Then
                            ' A value of one or more spaces is not equal to an empty string, so it
                            ' passes the test and overwrites the stored Phone with spaces. Only a
                            ' truly empty or Nothing value is skipped.
                            .Parameters.AddWithValue("@Phone", cust.Phone)
                            sSQLCmd = sSQLCmd & ",Phone=@Phone"
                        End If
                        If cust.Mobile <> "" Then
                            .Parameters.AddWithValue("@Mobile", cust.Mobile)
                            sSQLCmd = sSQLCmd & ",Mobile=@Mobile"
                        End If
                        If cust.Pager <> "" Then
                            .Parameters.AddWithValue("@Pager", cust.Pager)
                            sSQLCmd = sSQLCmd & ",Pager=@Pager"
                        End If
                        If cust.AltPhone <> "" Then
                            .Parameters.AddWithValue("@AltPhone", cust.AltPhone)
                            sSQLCmd = sSQLCmd & ",AltPhone=@AltPhone"
                        End If
                        If cust.Fax <> "" Then
                            .Parameters.AddWithValue("@Fax", cust.Fax)
                            sSQLCmd = sSQLCmd & ",Fax=@Fax"
                        End If
                        If cust.Email <> "" Then
                            ' Email is written as plain text with no format check, so any
                            ' non-empty string replaces the stored one.
                            .Parameters.AddWithValue("@Email", cust.Email)
                            sSQLCmd = sSQLCmd & ",Email=@Email"
                        End If
                        If cust.Contact <> "" Then
                            .Parameters.AddWithValue("@Contact", cust.Contact)
                            sSQLCmd = sSQLCmd & ",Contact=@Contact"
                        End If
                        If cust.AltContact <> "" Then
                            .Parameters.AddWithValue("@AltContact", cust.AltContact)
                            sSQLCmd = sSQLCmd & ",AltContact=@AltContact"
                        End If

                        If cust.CustomerTypeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerTypeRef_ListID", cust.CustomerTypeRef_ListID)
                            sSQLCmd = sSQLCmd & ",CustomerTypeRef_ListID=@CustomerTypeRef_ListID"
                        End If
                        If cust.CustomerTypeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerTypeRef_FullName", cust.CustomerTypeRef_FullName)
                            sSQLCmd = sSQLCmd & ",CustomerTypeRef_FullName=@CustomerTypeRef_FullName"
                        End If
                        If cust.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", cust.TermsRef_ListID)
                            sSQLCmd = sSQLCmd & ",TermsRef_ListID=@TermsRef_ListID"
                        End If
                        If cust.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", cust.TermsRef_FullName)
                            sSQLCmd = sSQLCmd & ",TermsRef_FullName=@TermsRef_FullName"
                        End If
                        If cust.SalesRepRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", cust.SalesRepRef_ListID)
                            sSQLCmd = sSQLCmd & ",SalesRepRef_ListID=@SalesRepRef_ListID"
                        End If
                        If cust.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", cust.SalesRepRef_FullName)
                            sSQLCmd = sSQLCmd & ",SalesRepRef_FullName=@SalesRepRef_FullName"
                        End If
                        ' Convert.ToDecimal reads the text with the invariant culture's number
                        ' format, so the decimal and group separators do not depend on the
                        ' machine settings.
                        If cust.Balance <> "" Then
                            .Parameters.AddWithValue("@Balance", Convert.ToDecimal(cust.Balance, Globalization.CultureInfo.InvariantCulture))
                            ' Example: "1,234.50" reads as 1234.50 under the invariant format,
                            ' whose group separator is the comma and whose decimal separator is
                            ' the point. AddWithValue then sends the value as a SQL decimal.
                            sSQLCmd = sSQLCmd & ",Balance=@Balance"
                        End If
                        If cust.OpenBalanceDate <> "" Then
                            .Parameters.AddWithValue("@OpenBalanceDate", Convert.ToDateTime(cust.OpenBalanceDate))
                            sSQLCmd = sSQLCmd & ",OpenBalanceDate=@OpenBalanceDate"
                        End If
                        If cust.TotalBalance <> "" Then
                            ' TotalBalance is converted separately from Balance, so one unreadable
                            ' value fails the whole customer even when the other would parse.
                            .Parameters.AddWithValue("@TotalBalance", Convert.ToDecimal(cust.TotalBalance, Globalization.CultureInfo.InvariantCulture))
                            sSQLCmd = sSQLCmd & ",TotalBalance=@TotalBalance"
                        End If
                        If cust.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", cust.SalesTaxCodeRef_ListID)
                            sSQLCmd = sSQLCmd & ",SalesTaxCodeRef_ListID=@SalesTaxCodeRef_ListID"
                        End If
                        If cust.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", cust.SalesTaxCodeRef_FullName)
                            sSQLCmd = sSQLCmd & ",SalesTaxCodeRef_FullName=@SalesTaxCodeRef_FullName"
                        End If
                        If cust.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", cust.ItemSalesTaxRef_ListID)
                            sSQLCmd = sSQLCmd & ",ItemSalesTaxRef_ListID=@ItemSalesTaxRef_ListID"
                        End If
                        If cust.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", cust.ItemSalesTaxRef_FullName)
                            sSQLCmd = sSQLCmd & ",ItemSalesTaxRef_FullName=@ItemSalesTaxRef_FullName"
                        End If
                        If cust.SalesTaxCountry <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCountry", cust.SalesTaxCountry)
                            sSQLCmd = sSQLCmd & ",SalesTaxCountry=@SalesTaxCountry"
                        End If
                        If cust.ResaleNumber <> "" Then
                            ' ResaleNumber and AccountNumber stay text even when they look
                            ' numeric, so a value such as "007" keeps its leading zeros.
                            .Parameters.AddWithValue("@ResaleNumber", cust.ResaleNumber)
                            sSQLCmd = sSQLCmd & ",ResaleNumber=@ResaleNumber"
                        End If
                        If cust.AccountNumber <> "" Then
                            .Parameters.AddWithValue("@AccountNumber", cust.AccountNumber)
                            sSQLCmd = sSQLCmd & ",AccountNumber=@AccountNumber"
                        End If
                        If cust.CreditLimit <> "" Then
                            ' The three decimal conversions pass the invariant format, while the
                            ' date conversions in the same statement use the machine's culture.
                            ' Only the dates change meaning when the culture changes.
                            .Parameters.AddWithValue("@CreditLimit", Convert.ToDecimal(cust.CreditLimit, Globalization.CultureInfo.InvariantCulture))
                            sSQLCmd = sSQLCmd & ",CreditLimit=@CreditLimit"
                        End If
                        If cust.PFDPaymentMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PFDPaymentMethodRef_ListID", cust.PFDPaymentMethodRef_ListID)
                            sSQLCmd = sSQLCmd & ",PFDPaymentMethodRef_ListID=@PFDPaymentMethodRef_ListID"
                        End If
                        If cust.PFDPaymentMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PFDPaymentMethodRef_FullName", cust.PFDPaymentMethodRef_FullName)
                            sSQLCmd = sSQLCmd & ",PFDPaymentMethodRef_FullName=@PFDPaymentMethodRef_FullName"
                        End If
                        If cust.CreditCardNumber <> "" Then
                            .Parameters.AddWithValue("@CreditCardNumber", cust.CreditCardNumber)
                            sSQLCmd = sSQLCmd & ",CreditCardNumber=@CreditCardNumber"
                        End If
                        ' Expiration month and year must be whole numbers; any other text throws
                        ' and this customer is skipped.
                        If cust.ExpirationMonth <> "" Then
                            .Parameters.AddWithValue("@ExpirationMonth", Int32.Parse(cust.ExpirationMonth))
                            sSQLCmd = sSQLCmd & ",ExpirationMonth=@ExpirationMonth"
                        End If
                        If cust.ExpirationYear <> "" Then
                            ' A two-digit year such as "27" parses to 27 and is stored as 27. No
                            ' century is added here.
                            .Parameters.AddWithValue("@ExpirationYear", Int32.Parse(cust.ExpirationYear))
                            sSQLCmd = sSQLCmd & ",ExpirationYear=@ExpirationYear"
                        End If
                        If cust.NameOnCard <> "" Then
                            .Parameters.AddWithValue("@NameOnCard", cust.NameOnCard)
                            sSQLCmd = sSQLCmd & ",NameOnCard=@NameOnCard"
                        End If
                        If cust.CreditCardAddress <> "" Then
                            .Parameters.AddWithValue("@CreditCardAddress", cust.CreditCardAddress)
                            sSQLCmd = sSQLCmd & ",CreditCardAddress=@CreditCardAddress"
                        End If
                        If cust.CreditCardPostalCode <> "" Then
                            .Parameters.AddWithValue("@CreditCardPostalCode", cust.CreditCardPostalCode)
                            sSQLCmd = sSQLCmd & ",CreditCardPostalCode=@CreditCardPostalCode"
                        End If
                        If cust.JobStatus <> "" Then
                            ' JobStatus is sent as text, so its value is stored exactly as
                            ' received, with no mapping to codes.
                            .Parameters.AddWithValue("@JobStatus", cust.JobStatus)
                            sSQLCmd = sSQLCmd & ",JobStatus=@JobStatus"
                        End If
                        If cust.JobStartDate <> "" Then
                            ' Each job date is converted on its own, with the same current-culture
                            ' parse as TimeCreated, so one unreadable date fails the customer even
                            ' when the others are valid.
                            .Parameters.AddWithValue("@JobStartDate", Convert.ToDateTime(cust.JobStartDate))
                            sSQLCmd = sSQLCmd & ",JobStartDate=@JobStartDate"
                        End If
                        If cust.JobProjectedEndDate <> "" Then
                            .Parameters.AddWithValue("@JobProjectedEndDate", Convert.ToDateTime(cust.JobProjectedEndDate))
                            sSQLCmd = sSQLCmd & ",JobProjectedEndDate=@JobProjectedEndDate"
                        End If
                        If cust.JobEndDate <> "" Then
                            .Parameters.AddWithValue("@JobEndDate", Convert.ToDateTime(cust.JobEndDate))
                            sSQLCmd = sSQLCmd & ",JobEndDate=@JobEndDate"
                        End If
                        If cust.JobDesc <> "" Then
                            .Parameters.AddWithValue("@JobDesc", cust.JobDesc)
                            sSQLCmd = sSQLCmd & ",JobDesc=@JobDesc"
                        End If
                        If cust.JobTypeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@JobTypeRef_ListID", cust.JobTypeRef_ListID)
                            sSQLCmd = sSQLCmd & ",JobTypeRef_ListID=@JobTypeRef_ListID"
                        End If
                        If cust.JobTypeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@JobTypeRef_FullName", cust.JobTypeRef_FullName)
                            sSQLCmd = sSQLCmd & ",JobTypeRef_FullName=@JobTypeRef_FullName"
                        End If
                        If cust.Notes <> "" Then
                            ' This is the customer row's own Notes column. The additionalnotesret
                            ' rows are a separate table, written in the last sub-table pass.
                            .Parameters.AddWithValue("@Notes", cust.Notes)
                            sSQLCmd = sSQLCmd & ",Notes=@Notes"
                        End If
                        If cust.PriceLevelRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PriceLevelRef_ListID", cust.PriceLevelRef_ListID)
                            sSQLCmd = sSQLCmd & ",PriceLevelRef_ListID=@PriceLevelRef_ListID"
                        End If
                        If cust.PriceLevelRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PriceLevelRef_FullName", cust.PriceLevelRef_FullName)
                            sSQLCmd = sSQLCmd & ",PriceLevelRef_FullName=@PriceLevelRef_FullName"
                        End If
                        If cust.ExternalGUID <> "" Then
                            ' ExternalGUID stays a string parameter and is not parsed as a Guid.
                            ' Any non-empty text is sent, and the column type on the server
                            ' decides whether it is accepted.
                            .Parameters.AddWithValue("@ExternalGUID", cust.ExternalGUID)
                            sSQLCmd = sSQLCmd & ",ExternalGUID=@ExternalGUID"
                        End If
                        If cust.TaxRegistrationNumber <> "" Then
                            .Parameters.AddWithValue("@TaxRegistrationNumber", cust.TaxRegistrationNumber)
                            sSQLCmd = sSQLCmd & ",TaxRegistrationNumber=@TaxRegistrationNumber"
                        End If
                        If cust.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", cust.CurrencyRef_ListID)
                            sSQLCmd = sSQLCmd & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If
                        If cust.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", cust.CurrencyRef_FullName)
                            sSQLCmd = sSQLCmd & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If
                        If cust.DeliveryMethod <> "" Then
                            .Parameters.AddWithValue("@DeliveryMethod", cust.DeliveryMethod)
                            sSQLCmd = sSQLCmd & ",DeliveryMethod=@DeliveryMethod"
                        End If
                        If cust.JobTitle <> "" Then
                            .Parameters.AddWithValue("@JobTitle", cust.JobTitle)
                            sSQLCmd = sSQLCmd & ",JobTitle=@JobTitle"
                        End If
                        If cust.Cc <> "" Then
                            .Parameters.AddWithValue("@Cc", cust.Cc)
                            sSQLCmd = sSQLCmd & ",Cc=@Cc"
                        End If
                        If cust.PreferredDeliveryMethod <> "" Then
                            .Parameters.AddWithValue("@PreferredDeliveryMethod", cust.PreferredDeliveryMethod)
                            sSQLCmd = sSQLCmd & ",PreferredDeliveryMethod=@PreferredDeliveryMethod"
                        End If
                        If cust.CustomField1 <> "" Then
                            ' The custom fields all follow one pattern. Adding one needs a
                            ' property on Customer, a parameter and a SET item here, and a
                            ' matching column and value entry in the insert path below.
                            .Parameters.AddWithValue("@CustomField1", cust.CustomField1)
                            sSQLCmd = sSQLCmd & ",CustomField1=@CustomField1"
                        End If
                        If cust.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", cust.CustomField2)
                            sSQLCmd = sSQLCmd & ",CustomField2=@CustomField2"
                        End If
                        If cust.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", cust.CustomField3)
                            sSQLCmd = sSQLCmd & ",CustomField3=@CustomField3"
                        End If
                        If cust.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", cust.CustomField4)
                            sSQLCmd = sSQLCmd & ",CustomField4=@CustomField4"
                        End If
                        If cust.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", cust.CustomField5)
                            sSQLCmd = sSQLCmd & ",CustomField5=@CustomField5"
                        End If
                        If cust.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", cust.CustomField6)
                            sSQLCmd = sSQLCmd & ",CustomField6=@CustomField6"
                        End If
                        If cust.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", cust.CustomField7)
                            sSQLCmd = sSQLCmd & ",CustomField7=@CustomField7"
                        End If
                        If cust.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", cust.CustomField8)
                            sSQLCmd = sSQLCmd & ",CustomField8=@CustomField8"
                        End If
                        If cust.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", cust.CustomField9)
                            sSQLCmd = sSQLCmd & ",CustomField9=@CustomField9"
                        End If
                        If cust.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", cust.CustomField10)
                            sSQLCmd = sSQLCmd & ",CustomField10=@CustomField10"
                        End If
                        If cust.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", cust.CustomField11)
                            sSQLCmd = sSQLCmd & ",CustomField11=@CustomField11"
                        End If
                        If cust.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", cust.CustomField12)
                            sSQLCmd = sSQLCmd & ",CustomField12=@CustomField12"
                        End If
                        If cust.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", cust.CustomField13)
                            sSQLCmd = sSQLCmd & ",CustomField13=@CustomField13"
                        End If
                        If cust.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", cust.CustomField14)
                            sSQLCmd = sSQLCmd & ",CustomField14=@CustomField14"
                        End If
                        If cust.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", cust.CustomField15)
                            sSQLCmd = sSQLCmd & ",CustomField15=@CustomField15"
                        End If
                        ' Every update sets LSData to an empty string, even when the source has
                        ' other fields. The insert path never lists LSData, so new rows get the
                        ' column's default.
                        .Parameters.AddWithValue("@LSData", "")
                        ' Because LSData is appended unconditionally, the SET list is never empty,
                        ' even for a customer whose every other field is blank.
                        sSQLCmd = sSQLCmd & ",LSData=@LSData"
                        ' The Replace is an exact, case-sensitive match on the prefix set above.
                        ' Example: with only Name set, ",Name=@Name,LSData=@LSData" follows the
                        ' prefix and becomes "UPDATE customer Set Name=@Name,LSData=@LSData".
                        ' Changing the spelling or case of the prefix stops the match and leaves
                        ' the comma in.
                        sSQLCmd = sSQLCmd.Replace("UPDATE customer Set ,", "UPDATE customer Set ")

                        ' UserData is written only when it is non-empty, so an existing stored
                        ' value survives a blank.
                        If cust.UserData <> "" Then
                            ' UserData is appended after the Replace. This works because LSData
                            ' always comes before it, so its leading comma always follows an
                            ' earlier item.
                            .Parameters.AddWithValue("@UserData", cust.UserData)
                            sSQLCmd = sSQLCmd & ",UserData=@UserData"
                        End If
                        ' The WHERE clause is appended after every SET item. Any new SET item must
                        ' be added above this block, or it lands after the WHERE and breaks the
                        ' statement.
                        .Parameters.AddWithValue("@ListID", If(cust.ListID, ""))
                        ' ListID has no SET item of its own, so an update never changes the key it
                        ' matches on. A Nothing ListID is sent as an empty string, as in the
                        ' lookup.
                        sSQLCmd = sSQLCmd & " WHERE ListID=@ListID"

                        ' Connection, command type and text are set only after the statement is
                        ' complete. oConnSQL is a shared connection used by every command in this
                        ' method.
                        .Connection = oConnSQL
                        ' Text is also SqlCommand's default command type, so this assignment does
                        ' not change how the statement runs.
                        .CommandType = CommandType.Text
                        ' CommandText is set from the finished sSQLCmd. When ExecuteNonQuery
                        ' fails, the text the Catch logs is exactly the statement that was sent.
                        .CommandText = sSQLCmd
                    End With

                    ' The affected-row count from ExecuteNonQuery is not checked. gRowsUpdated
                    ' counts statements that ran without an exception, even if no row matched.
                    commandSQL.ExecuteNonQuery()
                    ' The counter is a global that this method only increments, so it keeps
                    ' growing across calls until code elsewhere resets it.
                    GlobalVariable.gRowsUpdated = GlobalVariable.gRowsUpdated + 1
                Else
                    'insert...
                    sSQLfields = ""
                    ' Both lists start empty for every customer, so no column from the previous
                    ' record can leak into this one.
                    sSQLvalues = ""
                    ' sSQLCmd holds only this prefix until every column has been gathered. A
                    ' conversion failure partway through therefore logs just "INSERT INTO customer
                    ' ( " with no column list.
                    sSQLCmd = "INSERT INTO customer ( "
                    ' A new command for the insert means no parameter from the lookup or from a
                    ' previous customer is carried into this statement.
                    commandSQL = New SqlCommand()
                    With commandSQL
                        ' ListID is the only column written without a leading comma, so it has to
                        ' stay first. Every later column and value adds its own comma.
                        If cust.ListID <> "" Then
                            .Parameters.AddWithValue("@ListID", cust.ListID)
                            ' Only this first column assigns the lists instead of appending to
                            ' them, which is why a non-empty ListID always comes first in both.
                            sSQLfields = "ListID"
                            sSQLvalues = "@ListID"
                        End If
                        If cust.TimeCreated <> "" Then
                            ' The insert tests the same fields in the same order as the update
                            ' above, with ListID leading and LSData absent. A column added to one
                            ' path needs the same entry in the other, or inserts and updates stop
                            ' writing the same columns.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(cust.TimeCreated))
                            sSQLfields = sSQLfields & ",TimeCreated"
                            sSQLvalues = sSQLvalues & ",@TimeCreated"
                        End If
                        If cust.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(cust.TimeModified))
                            sSQLfields = sSQLfields & ",TimeModified"
                            sSQLvalues = sSQLvalues & ",@TimeModified"
                        End If
                        If cust.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", cust.EditSequence)
                            sSQLfields = sSQLfields & ",EditSequence"
                            sSQLvalues = sSQLvalues & ",@EditSequence"
                        End If
                        If cust.Name <> "" Then
                            .Parameters.AddWithValue("@Name", cust.Name)
                            ' On the insert, a blank Name leaves the column out of both lists, so
                            ' the stored value is the column default or NULL rather than an empty
                            ' string.
                            sSQLfields = sSQLfields & ",Name"
                            sSQLvalues = sSQLvalues & ",@Name"
                        End If
                        If cust.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", cust.FullName)
                            sSQLfields = sSQLfields & ",FullName"
                            sSQLvalues = sSQLvalues & ",@FullName"
                        End If
                        If cust.IsActive <> "" Then
                            ' The same Boolean rule as in the update applies: only "True" or
                            ' "False", in any case. A value such as "1" throws, and no row is
                            ' inserted for this customer.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(cust.IsActive))
                            sSQLfields = sSQLfields & ",IsActive"
                            sSQLvalues = sSQLvalues & ",@IsActive"
                        End If
                        If cust.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", cust.ClassRef_ListID)
                            sSQLfields = sSQLfields & ",ClassRef_ListID"
                            sSQLvalues = sSQLvalues & ",@ClassRef_ListID"
                        End If
                        If cust.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", cust.ClassRef_FullName)
                            sSQLfields = sSQLfields & ",ClassRef_FullName"
                            sSQLvalues = sSQLvalues & ",@ClassRef_FullName"
                        End If
                        If cust.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", cust.ParentRef_ListID)
                            sSQLfields = sSQLfields & ",ParentRef_ListID"
                            sSQLvalues = sSQLvalues & ",@ParentRef_ListID"
                        End If
                        If cust.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", cust.ParentRef_FullName)
                            sSQLfields = sSQLfields & ",ParentRef_FullName"
                            sSQLvalues = sSQLvalues & ",@ParentRef_FullName"
                        End If
                        If cust.Sublevel <> "" Then
                            ' A Sublevel of "0" stores 0. A blank Sublevel leaves the column out
                            ' of the insert, so it takes its default or NULL.
                            .Parameters.AddWithValue("@Sublevel", Int32.Parse(cust.Sublevel))
                            sSQLfields = sSQLfields & ",Sublevel"
                            sSQLvalues = sSQLvalues & ",@Sublevel"
                        End If
                        If cust.CompanyName <> "" Then
                            .Parameters.AddWithValue("@CompanyName", cust.CompanyName)
                            sSQLfields = sSQLfields & ",CompanyName"
                            sSQLvalues = sSQLvalues & ",@CompanyName"
                        End If
                        If cust.Salutation <> "" Then
                            .Parameters.AddWithValue("@Salutation", cust.Salutation)
                            sSQLfields = sSQLfields & ",Salutation"
                            sSQLvalues = sSQLvalues & ",@Salutation"
                        End If
                        If cust.FirstName <> "" Then
                            ' The number of columns differs from one customer to the next, because
                            ' each INSERT lists only the fields that have values. The statement
                            ' text therefore varies with the data, and so do the SQL lines that
                            ' reach the log.
                            .Parameters.AddWithValue("@FirstName", cust.FirstName)
                            sSQLfields = sSQLfields & ",FirstName"
                            sSQLvalues = sSQLvalues & ",@FirstName"
                        End If
                        If cust.MiddleName <> "" Then
                            .Parameters.AddWithValue("@MiddleName", cust.MiddleName)
                            sSQLfields = sSQLfields & ",MiddleName"
                            sSQLvalues = sSQLvalues & ",@MiddleName"
                        End If
                        If cust.LastName <> "" Then
                            .Parameters.AddWithValue("@LastName", cust.LastName)
                            sSQLfields = sSQLfields & ",LastName"
                            sSQLvalues = sSQLvalues & ",@LastName"
                        End If
                        If cust.Suffix <> "" Then
                            .Parameters.AddWithValue("@Suffix", cust.Suffix)
                            sSQLfields = sSQLfields & ",Suffix"
                            sSQLvalues = sSQLvalues & ",@Suffix"
                        End If
                        If cust.PrintAs <> "" Then
                            .Parameters.AddWithValue("@PrintAs", cust.PrintAs)
                            sSQLfields = sSQLfields & ",PrintAs"
                            sSQLvalues = sSQLvalues & ",@PrintAs"
                        End If
                        If cust.BillAddress_Addr1 <> "" Then
                            ' Address lines are listed only when set. A customer with just Addr1
                            ' and City produces a two-column address part in the insert, with no
                            ' entries for Addr2 to Addr5.
                            .Parameters.AddWithValue("@BillAddress_Addr1", cust.BillAddress_Addr1)
                            sSQLfields = sSQLfields & ",BillAddress_Addr1"
                            sSQLvalues = sSQLvalues & ",@BillAddress_Addr1"
                        End If
                        If cust.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", cust.BillAddress_Addr2)
                            sSQLfields = sSQLfields & ",BillAddress_Addr2"
                            sSQLvalues = sSQLvalues & ",@BillAddress_Addr2"
                        End If
                        If cust.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", cust.BillAddress_Addr3)
                            sSQLfields = sSQLfields & ",BillAddress_Addr3"
                            sSQLvalues = sSQLvalues & ",@BillAddress_Addr3"
                        End If
                        If cust.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", cust.BillAddress_Addr4)
                            sSQLfields = sSQLfields & ",BillAddress_Addr4"
                            sSQLvalues = sSQLvalues & ",@BillAddress_Addr4"
                        End If
                        If cust.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", cust.BillAddress_Addr5)
                            sSQLfields = sSQLfields & ",BillAddress_Addr5"
                            sSQLvalues = sSQLvalues & ",@BillAddress_Addr5"
                        End If
                        If cust.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", cust.BillAddress_City)
                            sSQLfields = sSQLfields & ",BillAddress_City"
                            sSQLvalues = sSQLvalues & ",@BillAddress_City"
                        End If
                        If cust.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", cust.BillAddress_State)
                            sSQLfields = sSQLfields & ",BillAddress_State"
                            sSQLvalues = sSQLvalues & ",@BillAddress_State"
                        End If
                        If cust.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", cust.BillAddress_PostalCode)
                            sSQLfields = sSQLfields & ",BillAddress_PostalCode"
                            sSQLvalues = sSQLvalues & ",@BillAddress_PostalCode"
                        End If
                        If cust.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", cust.BillAddress_Country)
                            sSQLfields = sSQLfields & ",BillAddress_Country"
                            sSQLvalues = sSQLvalues & ",@BillAddress_Country"
                        End If
                        If cust.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", cust.BillAddress_Note)
                            sSQLfields = sSQLfields & ",BillAddress_Note"
                            sSQLvalues = sSQLvalues & ",@BillAddress_Note"
                        End If
                        If cust.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", cust.ShipAddress_Addr1)
                            sSQLfields = sSQLfields & ",ShipAddress_Addr1"
                            sSQLvalues = sSQLvalues & ",@ShipAddress_Addr1"
                        End If
                        If cust.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", cust.ShipAddress_Addr2)
                            sSQLfields = sSQLfields & ",ShipAddress_Addr2"
                            sSQLvalues = sSQLvalues & ",@ShipAddress_Addr2"
                        End If
                        If cust.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", cust.ShipAddress_Addr3)
                            sSQLfields = sSQLfields & ",ShipAddress_Addr3"
                            sSQLvalues = sSQLvalues & ",@ShipAddress_Addr3"
                        End If
                        If cust.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", cust.ShipAddress_Addr4)
                            sSQLfields = sSQLfields & ",ShipAddress_Addr4"
                            sSQLvalues = sSQLvalues & ",@ShipAddress_Addr4"
                        End If
                        If cust.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", cust.ShipAddress_Addr5)
                            sSQLfields = sSQLfields & ",ShipAddress_Addr5"
                            sSQLvalues = sSQLvalues & ",@ShipAddress_Addr5"
                        End If
                        If cust.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", cust.ShipAddress_City)
                            sSQLfields = sSQLfields & ",ShipAddress_City"
                            sSQLvalues = sSQLvalues & ",@ShipAddress_City"
                        End If
                        If cust.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", cust.ShipAddress_State)
                            sSQLfields = sSQLfields & ",ShipAddress_State"
                            sSQLvalues = sSQLvalues & ",@ShipAddress_State"
                        End If
                        If cust.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", cust.ShipAddress_PostalCode)
                            sSQLfields = sSQLfields & ",ShipAddress_PostalCode"
                            sSQLvalues = sSQLvalues & ",@ShipAddress_PostalCode"
                        End If
                        If cust.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", cust.ShipAddress_Country)
                            sSQLfields = sSQLfields & ",ShipAddress_Country"
                            sSQLvalues = sSQLvalues & ",@ShipAddress_Country"
                        End If
                        If cust.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", cust.ShipAddress_Note)
                            sSQLfields = sSQLfields & ",ShipAddress_Note"
                            sSQLvalues = sSQLvalues & ",@ShipAddress_Note"
                        End If
                        If cust.Phone <> "" Then
                            ' Phone and the other contact numbers are stored exactly as received,
                            ' with no reformatting.
                            .Parameters.AddWithValue("@Phone", cust.Phone)
                            sSQLfields = sSQLfields & ",Phone"
                            sSQLvalues = sSQLvalues & ",@Phone"
                        End If
                        If cust.Mobile <> "" Then
                            .Parameters.AddWithValue("@Mobile", cust.Mobile)
                            sSQLfields = sSQLfields & ",Mobile"
                            sSQLvalues = sSQLvalues & ",@Mobile"
                        End If
                        If cust.Pager <> "" Then
                            .Parameters.AddWithValue("@Pager", cust.Pager)
                            sSQLfields = sSQLfields & ",Pager"
                            sSQLvalues = sSQLvalues & ",@Pager"
                        End If
                        ' For strings, > "" is true for any non-empty value and false for "" or
                        ' Nothing, so this test behaves like the <> "" tests around it.
                        If cust.AltPhone > "" Then
                            .Parameters.AddWithValue("@AltPhone", cust.AltPhone)
                            sSQLfields = sSQLfields & ",AltPhone"
                            sSQLvalues = sSQLvalues & ",@AltPhone"
                        End If
                        If cust.Fax <> "" Then
                            .Parameters.AddWithValue("@Fax", cust.Fax)
                            sSQLfields = sSQLfields & ",Fax"
                            sSQLvalues = sSQLvalues & ",@Fax"
                        End If
                        If cust.Email <> "" Then
                            .Parameters.AddWithValue("@Email", cust.Email)
                            sSQLfields = sSQLfields & ",Email"
                            sSQLvalues = sSQLvalues & ",@Email"
                        End If
                        If cust.Contact <> "" Then
                            .Parameters.AddWithValue("@Contact", cust.Contact)
                            sSQLfields = sSQLfields & ",Contact"
                            sSQLvalues = sSQLvalues & ",@Contact"
                        End If
                        If cust.AltContact <> "" Then
                            .Parameters.AddWithValue("@AltContact", cust.AltContact)
                            sSQLfields = sSQLfields & ",AltContact"
                            sSQLvalues = sSQLvalues & ",@AltContact"
                        End If

                        If cust.CustomerTypeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerTypeRef_ListID", cust.CustomerTypeRef_ListID)
                            sSQLfields = sSQLfields & ",CustomerTypeRef_ListID"
                            sSQLvalues = sSQLvalues & ",@CustomerTypeRef_ListID"
                        End If
                        If cust.CustomerTypeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerTypeRef_FullName", cust.CustomerTypeRef_FullName)
                            sSQLfields = sSQLfields & ",CustomerTypeRef_FullName"
                            sSQLvalues = sSQLvalues & ",@CustomerTypeRef_FullName"
                        End If
                        If cust.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", cust.TermsRef_ListID)
                            sSQLfields = sSQLfields & ",TermsRef_ListID"
                            sSQLvalues = sSQLvalues & ",@TermsRef_ListID"
                        End If
                        If cust.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", cust.TermsRef_FullName)
                            sSQLfields = sSQLfields & ",TermsRef_FullName"
                            sSQLvalues = sSQLvalues & ",@TermsRef_FullName"
                        End If
                        If cust.SalesRepRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", cust.SalesRepRef_ListID)
                            sSQLfields = sSQLfields & ",SalesRepRef_ListID"
                            sSQLvalues = sSQLvalues & ",@SalesRepRef_ListID"
                        End If
                        If cust.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", cust.SalesRepRef_FullName)
                            sSQLfields = sSQLfields & ",SalesRepRef_FullName"
                            sSQLvalues = sSQLvalues & ",@SalesRepRef_FullName"
                        End If
                        If cust.Balance <> "" Then
                            ' Balance uses the invariant number format here too, so an insert and
                            ' an update of the same text store the same decimal value.
                            .Parameters.AddWithValue("@Balance", Convert.ToDecimal(cust.Balance, Globalization.CultureInfo.InvariantCulture))
                            sSQLfields = sSQLfields & ",Balance"
                            sSQLvalues = sSQLvalues & ",@Balance"
                        End If
                        If cust.OpenBalanceDate <> "" Then
                            .Parameters.AddWithValue("@OpenBalanceDate", Convert.ToDateTime(cust.OpenBalanceDate))
                            sSQLfields = sSQLfields & ",OpenBalanceDate"
                            sSQLvalues = sSQLvalues & ",@OpenBalanceDate"
                        End If
                        If cust.TotalBalance <> "" Then
                            .Parameters.AddWithValue("@TotalBalance", Convert.ToDecimal(cust.TotalBalance, Globalization.CultureInfo.InvariantCulture))
                            sSQLfields = sSQLfields & ",TotalBalance"
                            sSQLvalues = sSQLvalues & ",@TotalBalance"
                        End If
                        If cust.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", cust.SalesTaxCodeRef_ListID)
                            sSQLfields = sSQLfields & ",SalesTaxCodeRef_ListID"
                            sSQLvalues = sSQLvalues & ",@SalesTaxCodeRef_ListID"
                        End If
                        If cust.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", cust.SalesTaxCodeRef_FullName)
                            sSQLfields = sSQLfields & ",SalesTaxCodeRef_FullName"
                            sSQLvalues = sSQLvalues & ",@SalesTaxCodeRef_FullName"
                        End If
                        If cust.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", cust.ItemSalesTaxRef_ListID)
                            sSQLfields = sSQLfields & ",ItemSalesTaxRef_ListID"
                            sSQLvalues = sSQLvalues & ",@ItemSalesTaxRef_ListID"
                        End If
                        If cust.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", cust.ItemSalesTaxRef_FullName)
                            sSQLfields = sSQLfields & ",ItemSalesTaxRef_FullName"
                            sSQLvalues = sSQLvalues & ",@ItemSalesTaxRef_FullName"
                        End If
                        If cust.SalesTaxCountry <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCountry", cust.SalesTaxCountry)
                            sSQLfields = sSQLfields & ",SalesTaxCountry"
                            sSQLvalues = sSQLvalues & ",@SalesTaxCountry"
                        End If
                        If cust.ResaleNumber <> "" Then
                            .Parameters.AddWithValue("@ResaleNumber", cust.ResaleNumber)
                            sSQLfields = sSQLfields & ",ResaleNumber"
                            sSQLvalues = sSQLvalues & ",@ResaleNumber"
                        End If
                        If cust.AccountNumber <> "" Then
                            .Parameters.AddWithValue("@AccountNumber", cust.AccountNumber)
                            sSQLfields = sSQLfields & ",AccountNumber"
                            sSQLvalues = sSQLvalues & ",@AccountNumber"
                        End If
                        If cust.CreditLimit <> "" Then
                            .Parameters.AddWithValue("@CreditLimit", Convert.ToDecimal(cust.CreditLimit, Globalization.CultureInfo.InvariantCulture))
                            sSQLfields = sSQLfields & ",CreditLimit"
                            sSQLvalues = sSQLvalues & ",@CreditLimit"
                        End If
                        If cust.PFDPaymentMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PFDPaymentMethodRef_ListID", cust.PFDPaymentMethodRef_ListID)
                            sSQLfields = sSQLfields & ",PFDPaymentMethodRef_ListID"
                            sSQLvalues = sSQLvalues & ",@PFDPaymentMethodRef_ListID"
                        End If
                        If cust.PFDPaymentMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PFDPaymentMethodRef_FullName", cust.PFDPaymentMethodRef_FullName)
                            sSQLfields = sSQLfields & ",PFDPaymentMethodRef_FullName"
                            sSQLvalues = sSQLvalues & ",@PFDPaymentMethodRef_FullName"
                        End If
                        If cust.CreditCardNumber <> "" Then
                            .Parameters.AddWithValue("@CreditCardNumber", cust.CreditCardNumber)
                            sSQLfields = sSQLfields & ",CreditCardNumber"
                            sSQLvalues = sSQLvalues & ",@CreditCardNumber"
                        End If
                        If cust.ExpirationMonth <> "" Then
                            .Parameters.AddWithValue("@ExpirationMonth", Int32.Parse(cust.ExpirationMonth))
                            sSQLfields = sSQLfields & ",ExpirationMonth"
                            sSQLvalues = sSQLvalues & ",@ExpirationMonth"
                        End If
                        If cust.ExpirationYear <> "" Then
                            ' The same whole-number rule as in the update holds: a two-digit year
                            ' stays two digits, and text such as "27a" throws and skips the
                            ' insert.
                            .Parameters.AddWithValue("@ExpirationYear", Int32.Parse(cust.ExpirationYear))
                            sSQLfields = sSQLfields & ",ExpirationYear"
                            sSQLvalues = sSQLvalues & ",@ExpirationYear"
                        End If
                        If cust.NameOnCard <> "" Then
                            .Parameters.AddWithValue("@NameOnCard", cust.NameOnCard)
                            sSQLfields = sSQLfields & ",NameOnCard"
                            sSQLvalues = sSQLvalues & ",@NameOnCard"
                        End If
                        If cust.CreditCardAddress <> "" Then
                            .Parameters.AddWithValue("@CreditCardAddress", cust.CreditCardAddress)
                            sSQLfields = sSQLfields & ",CreditCardAddress"
                            sSQLvalues = sSQLvalues & ",@CreditCardAddress"
                        End If
                        If cust.CreditCardPostalCode <> "" Then
                            .Parameters.AddWithValue("@CreditCardPostalCode", cust.CreditCardPostalCode)
                            sSQLfields = sSQLfields & ",CreditCardPostalCode"
                            sSQLvalues = sSQLvalues & ",@CreditCardPostalCode"
                        End If
                        If cust.JobStatus <> "" Then
                            .Parameters.AddWithValue("@JobStatus", cust.JobStatus)
                            sSQLfields = sSQLfields & ",JobStatus"
                            sSQLvalues = sSQLvalues & ",@JobStatus"
                        End If
                        If cust.JobStartDate <> "" Then
                            ' Job dates are parsed with the current culture, as in the update
                            ' path, so the same text gives the same stored value on either path on
                            ' one machine.
                            .Parameters.AddWithValue("@JobStartDate", Convert.ToDateTime(cust.JobStartDate))
                            sSQLfields = sSQLfields & ",JobStartDate"
                            sSQLvalues = sSQLvalues & ",@JobStartDate"
                        End If
                        If cust.JobProjectedEndDate <> "" Then
                            .Parameters.AddWithValue("@JobProjectedEndDate", Convert.ToDateTime(cust.JobProjectedEndDate))
                            sSQLfields = sSQLfields & ",JobProjectedEndDate"
                            sSQLvalues = sSQLvalues & ",@JobProjectedEndDate"
                        End If
                        If cust.JobEndDate <> "" Then
                            .Parameters.AddWithValue("@JobEndDate", Convert.ToDateTime(cust.JobEndDate))
                            sSQLfields = sSQLfields & ",JobEndDate"
                            sSQLvalues = sSQLvalues & ",@JobEndDate"
                        End If
                        If cust.JobDesc <> "" Then
                            .Parameters.AddWithValue("@JobDesc", cust.JobDesc)
                            sSQLfields = sSQLfields & ",JobDesc"
                            sSQLvalues = sSQLvalues & ",@JobDesc"
                        End If
                        If cust.JobTypeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@JobTypeRef_ListID", cust.JobTypeRef_ListID)
                            sSQLfields = sSQLfields & ",JobTypeRef_ListID"
                            sSQLvalues = sSQLvalues & ",@JobTypeRef_ListID"
                        End If
                        If cust.JobTypeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@JobTypeRef_FullName", cust.JobTypeRef_FullName)
                            sSQLfields = sSQLfields & ",JobTypeRef_FullName"
                            sSQLvalues = sSQLvalues & ",@JobTypeRef_FullName"
                        End If
                        If cust.Notes <> "" Then
                            ' The customer Notes column is filled only when set, and it is
                            ' independent of the additionalnotesret rows written later.
                            .Parameters.AddWithValue("@Notes", cust.Notes)
                            sSQLfields = sSQLfields & ",Notes"
                            sSQLvalues = sSQLvalues & ",@Notes"
                        End If
                        If cust.PriceLevelRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PriceLevelRef_ListID", cust.PriceLevelRef_ListID)
                            sSQLfields = sSQLfields & ",PriceLevelRef_ListID"
                            sSQLvalues = sSQLvalues & ",@PriceLevelRef_ListID"
                        End If
                        If cust.PriceLevelRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PriceLevelRef_FullName", cust.PriceLevelRef_FullName)
                            sSQLfields = sSQLfields & ",PriceLevelRef_FullName"
                            sSQLvalues = sSQLvalues & ",@PriceLevelRef_FullName"
                        End If
                        If cust.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", cust.ExternalGUID)
                            sSQLfields = sSQLfields & ",ExternalGUID"
                            sSQLvalues = sSQLvalues & ",@ExternalGUID"
                        End If
                        If cust.TaxRegistrationNumber <> "" Then
                            .Parameters.AddWithValue("@TaxRegistrationNumber", cust.TaxRegistrationNumber)
                            sSQLfields = sSQLfields & ",TaxRegistrationNumber"
                            sSQLvalues = sSQLvalues & ",@TaxRegistrationNumber"
                        End If
                        If cust.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", cust.CurrencyRef_ListID)
                            sSQLfields = sSQLfields & ",CurrencyRef_ListID"
                            sSQLvalues = sSQLvalues & ",@CurrencyRef_ListID"
                        End If
                        If cust.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", cust.CurrencyRef_FullName)
                            sSQLfields = sSQLfields & ",CurrencyRef_FullName"
                            sSQLvalues = sSQLvalues & ",@CurrencyRef_FullName"
                        End If
                        If cust.DeliveryMethod <> "" Then
                            .Parameters.AddWithValue("@DeliveryMethod", cust.DeliveryMethod)
                            sSQLfields = sSQLfields & ",DeliveryMethod"
                            sSQLvalues = sSQLvalues & ",@DeliveryMethod"
                        End If
                        If cust.JobTitle <> "" Then
                            .Parameters.AddWithValue("@JobTitle", cust.JobTitle)
                            sSQLfields = sSQLfields & ",JobTitle"
                            sSQLvalues = sSQLvalues & ",@JobTitle"
                        End If
                        If cust.Cc <> "" Then
                            .Parameters.AddWithValue("@Cc", cust.Cc)
                            sSQLfields = sSQLfields & ",Cc"
                            sSQLvalues = sSQLvalues & ",@Cc"
                        End If
                        If cust.PreferredDeliveryMethod <> "" Then
                            .Parameters.AddWithValue("@PreferredDeliveryMethod", cust.PreferredDeliveryMethod)
                            sSQLfields = sSQLfields & ",PreferredDeliveryMethod"
                            sSQLvalues = sSQLvalues & ",@PreferredDeliveryMethod"
                        End If
                        If cust.CustomField1 <> "" Then
                            ' Custom fields with no value are left out of the column list
                            ' entirely, so they take the column default rather than an empty
                            ' string.
                            .Parameters.AddWithValue("@CustomField1", cust.CustomField1)
                            sSQLfields = sSQLfields & ",CustomField1"
                            sSQLvalues = sSQLvalues & ",@CustomField1"
                        End If
                        If cust.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", cust.CustomField2)
                            sSQLfields = sSQLfields & ",CustomField2"
                            sSQLvalues = sSQLvalues & ",@CustomField2"
                        End If
                        If cust.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", cust.CustomField3)
                            sSQLfields = sSQLfields & ",CustomField3"
                            sSQLvalues = sSQLvalues & ",@CustomField3"
                        End If
                        If cust.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", cust.CustomField4)
                            sSQLfields = sSQLfields & ",CustomField4"
                            sSQLvalues = sSQLvalues & ",@CustomField4"
                        End If
                        If cust.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", cust.CustomField5)
                            sSQLfields = sSQLfields & ",CustomField5"
                            sSQLvalues = sSQLvalues & ",@CustomField5"
                        End If
                        If cust.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", cust.CustomField6)
                            sSQLfields = sSQLfields & ",CustomField6"
                            sSQLvalues = sSQLvalues & ",@CustomField6"
                        End If
                        If cust.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", cust.CustomField7)
                            sSQLfields = sSQLfields & ",CustomField7"
                            sSQLvalues = sSQLvalues & ",@CustomField7"
                        End If
                        If cust.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", cust.CustomField8)
                            sSQLfields = sSQLfields & ",CustomField8"
                            sSQLvalues = sSQLvalues & ",@CustomField8"
                        End If
                        If cust.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", cust.CustomField9)
                            sSQLfields = sSQLfields & ",CustomField9"
                            sSQLvalues = sSQLvalues & ",@CustomField9"
                        End If
                        If cust.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", cust.CustomField10)
                            sSQLfields = sSQLfields & ",CustomField10"
                            sSQLvalues = sSQLvalues & ",@CustomField10"
                        End If
                        If cust.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", cust.CustomField11)
                            sSQLfields = sSQLfields & ",CustomField11"
                            sSQLvalues = sSQLvalues & ",@CustomField11"
                        End If
                        If cust.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", cust.CustomField12)
                            sSQLfields = sSQLfields & ",CustomField12"
                            sSQLvalues = sSQLvalues & ",@CustomField12"
                        End If
                        If cust.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", cust.CustomField13)
                            sSQLfields = sSQLfields & ",CustomField13"
                            sSQLvalues = sSQLvalues & ",@CustomField13"
                        End If
                        If cust.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", cust.CustomField14)
                            sSQLfields = sSQLfields & ",CustomField14"
                            sSQLvalues = sSQLvalues & ",@CustomField14"
                        End If
                        If cust.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", cust.CustomField15)
                            sSQLfields = sSQLfields & ",CustomField15"
                            sSQLvalues = sSQLvalues & ",@CustomField15"
                        End If

                        ' UserData is the last column. LSData is never part of the insert.
                        If cust.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", cust.UserData)
                            sSQLfields = sSQLfields & ",UserData"
                            sSQLvalues = sSQLvalues & ",@UserData"
                        End If

                        ' The column list and the value list grow in step, so each column pairs
                        ' with its parameter by position. Example with ListID, Name and Balance
                        ' set: "INSERT INTO customer ( ListID,Name,Balance ) VALUES (
                        ' @ListID,@Name,@Balance )". Columns left out get the table default or
                        ' NULL.
                        sSQLCmd = sSQLCmd & sSQLfields & " ) VALUES ( " & sSQLvalues & " )"

                        ' The connection is set only after every column has been gathered. If a
                        ' conversion threw above, this command never receives a connection and is
                        ' replaced by the next customer's command.
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sSQLCmd
                    End With

                    ' gRowsAdded rises only after the insert succeeds. A rejected insert, such as
                    ' a key clash, goes to the Catch and is not counted.
                    commandSQL.ExecuteNonQuery()
                    ' An insert adds to gRowsAdded and an update to gRowsUpdated. Their sum is the
                    ' number of customer statements that ran without an exception, and the
                    ' failures show up as NewError entries instead.
                    GlobalVariable.gRowsAdded = GlobalVariable.gRowsAdded + 1
                End If

            Catch ex As Exception
                ' The log line carries the ListID, the SQL text with parameter placeholders and
                ' the exception message. Parameter values are not included.
                glog.LogEntry(gError, "Error Populating Sql Server db. ListID:" & cust.ListID & ". " & sSQLCmd & " " & ex.Message, gMyName, False)
                ' NewError adds one entry per failing record against TableNameQB, so a run that
                ' hits several bad records adds several entries.
                NewError(TableNameQB, "Populating Sql", ex.Message, "")
            End Try

        Next

        'get sub table from Customers.
        If gSupportSubTablesPopulate Then

            'Begin Customer Subtable ShipToAddressRet
            For Each cust As Customer In _customerList

                ' Sub-tables are written only when gSupportSubTablesPopulate is set, and each
                ' child table gets its own full pass over the list. A customer with an empty list
                ' skips this block, and the Else below only deletes its rows already stored in
                ' that table.
                If cust.shipToAddressRetList.Count > 0 Then

                    ' One Try covers a customer's whole list. A failed insert stops the remaining
                    ' rows of that customer for this table. The delete and the inserts run in one
                    ' transaction, so a failure rolls them back and the stored rows stay as they
                    ' were. The other sub-table passes below do the same.
                    Try

                        ' In the sub-table passes cancellation is checked once per customer, and
                        ' only for customers that have rows for this table.
                        If gCancel Then
                            ' This cancel check runs before BEGIN TRANSACTION, so leaving here
                            ' never leaves this customer's transaction open.
                            RaiseEvent CancelEvent()
                            ' Exit Sub also ends every remaining sub-table pass. Customers handled
                            ' earlier in this pass keep their committed ship-to rows, and the
                            ' later passes do not start at all.
                            Exit Sub
                        End If


                        ' This call, with the customer's ListID, comes before any insert so that a
                        ' rerun replaces the customer's ship-to rows rather than adding to them.
                        ExecSQLServerTxnText("BEGIN TRANSACTION")
                        ' Example: with two ship-to rows stored for this customer and three in the
                        ' list, the delete and the three inserts leave exactly the three new rows
                        ' once the commit runs.
                        DeleteChildRecordFromDB("shiptoaddressret", cust.ListID)

                        ' The status message is raised once for each customer that has ship-to
                        ' rows.
                        RaiseEvent StatusEvent("Sending to database: ShipToAddress")

                        ' Progress here is per customer: iNum restarts at 1 and the total is this
                        ' customer's list count, unlike the run-wide counters used in the main
                        ' pass.
                        Dim iNum As Int64 = 0
                        ' The total is read once before the loop. The list is not changed inside
                        ' the loop, so the total stays fixed for this customer.
                        Dim icustomerCount As Int64 = cust.shipToAddressRetList.Count

                        ' Rows go in list order, one statement each. The table keeps that order
                        ' only through SeqNum, since the inserts themselves carry no position.
                        For Each shipTo As ShipToAddressRet In cust.shipToAddressRetList

                            ' iNum is raised before the event, so the first row reports 1 rather
                            ' than 0. With three ship-to addresses the events read 1 of 3, 2 of 3
                            ' and 3 of 3.
                            iNum += 1
                            ' CInt cannot overflow here, because the count comes from List.Count,
                            ' which is already an Integer.
                            RaiseEvent RecordEvent(CInt(iNum), CInt(icustomerCount))

                            ' Both lists restart empty for each address, so a column set on one
                            ' row never appears in the next row's insert.
                            sSQLfields = ""
                            sSQLvalues = ""
                            sSQLCmd = "INSERT INTO shiptoaddressret ( "
                            ' A new command per row keeps each row's parameters apart. Reusing one
                            ' command would leave the previous row's parameters attached.
                            commandSQL = New SqlCommand()
                            With commandSQL
                                ' Name is the only column written without a leading comma, so it
                                ' has to stay first in this statement.
                                If shipTo.Name <> "" Then
                                    ' An address with a blank Name starts its lists at Addr1 or a
                                    ' later column, with a leading comma that TrimStart removes
                                    ' further down.
                                    .Parameters.AddWithValue("@Name", shipTo.Name)
                                    sSQLfields = "Name"
                                    sSQLvalues = "@Name"
                                End If
                                If shipTo.Addr1 <> "" Then
                                    ' The address fields are sent as text without conversion.
                                    ' While a ship-to statement is being built, only DefaultShipTo
                                    ' can throw.
                                    .Parameters.AddWithValue("@Addr1", shipTo.Addr1)
                                    sSQLfields = sSQLfields & ",Addr1"
                                    sSQLvalues = sSQLvalues & ",@Addr1"
                                End If
                                If shipTo.Addr2 <> "" Then
                                    .Parameters.AddWithValue("@Addr2", shipTo.Addr2)
                                    sSQLfields = sSQLfields & ",Addr2"
                                    sSQLvalues = sSQLvalues & ",@Addr2"
                                End If
                                If shipTo.Addr3 <> "" Then
                                    .Parameters.AddWithValue("@Addr3", shipTo.Addr3)
                                    sSQLfields = sSQLfields & ",Addr3"
                                    sSQLvalues = sSQLvalues & ",@Addr3"
                                End If
                                If shipTo.Addr4 <> "" Then
                                    .Parameters.AddWithValue("@Addr4", shipTo.Addr4)
                                    sSQLfields = sSQLfields & ",Addr4"
                                    sSQLvalues = sSQLvalues & ",@Addr4"
                                End If
                                If shipTo.Addr5 <> "" Then
                                    .Parameters.AddWithValue("@Addr5", shipTo.Addr5)
                                    sSQLfields = sSQLfields & ",Addr5"
                                    sSQLvalues = sSQLvalues & ",@Addr5"
                                End If
                                If shipTo.City <> "" Then
                                    ' City, State, PostalCode and Country are independent. A row
                                    ' with only City set inserts just that column, plus
                                    ' PARENT_IDKEY and SeqNum when they are present.
                                    .Parameters.AddWithValue("@City", shipTo.City)
                                    sSQLfields = sSQLfields & ",City"
                                    sSQLvalues = sSQLvalues & ",@City"
                                End If
                                If shipTo.State <> "" Then
                                    .Parameters.AddWithValue("@State", shipTo.State)
                                    sSQLfields = sSQLfields & ",State"
                                    sSQLvalues = sSQLvalues & ",@State"
                                End If
                                If shipTo.PostalCode <> "" Then
                                    .Parameters.AddWithValue("@PostalCode", shipTo.PostalCode)
                                    sSQLfields = sSQLfields & ",PostalCode"
                                    sSQLvalues = sSQLvalues & ",@PostalCode"
                                End If
                                If shipTo.Country <> "" Then
                                    .Parameters.AddWithValue("@Country", shipTo.Country)
                                    sSQLfields = sSQLfields & ",Country"
                                    sSQLvalues = sSQLvalues & ",@Country"
                                End If
                                If shipTo.Notes <> "" Then
                                    ' This is the ship-to row's own Notes column, separate from
                                    ' the customer's Notes and from the additionalnotesret table.
                                    .Parameters.AddWithValue("@Notes", shipTo.Notes)
                                    sSQLfields = sSQLfields & ",Notes"
                                    sSQLvalues = sSQLvalues & ",@Notes"
                                End If
                                ' Convert.ToBoolean accepts only "True" or "False", in any case
                                ' and with surrounding spaces. Any other text, such as "1" or "Y",
                                ' throws and ends this customer's ship-to pass.
                                If shipTo.DefaultShipTo <> "" Then
                                    .Parameters.AddWithValue("@DefaultShipTo", Convert.ToBoolean(shipTo.DefaultShipTo))
                                    sSQLfields = sSQLfields & ",DefaultShipTo"
                                    sSQLvalues = sSQLvalues & ",@DefaultShipTo"
                                End If
                                ' PARENT_IDKEY is taken from the child object as it stands. It is
                                ' not filled from cust.ListID, which is the key passed to the
                                ' delete above.
                                If shipTo.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", shipTo.PARENT_IDKEY)
                                    sSQLfields = sSQLfields & ",PARENT_IDKEY"
                                    sSQLvalues = sSQLvalues & ",@PARENT_IDKEY"
                                End If
                                ' A SeqNum of -1 means no sequence was set, and the column is then
                                ' left out. Any other value is sent as a string parameter, so
                                ' conversion to the column type happens on the server.
                                If shipTo.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", shipTo.SeqNum.ToString())
                                    sSQLfields = sSQLfields & ",SeqNum"
                                    sSQLvalues = sSQLvalues & ",@SeqNum"
                                End If

                                ' TrimStart strips any leading commas. Example: with Name blank
                                ' and City and SeqNum set, ",City,SeqNum" becomes "City,SeqNum"
                                ' and ",@City,@SeqNum" becomes "@City,@SeqNum".
                                sSQLfields = sSQLfields.TrimStart(","c)
                                ' Both lists are trimmed together, because the same blank Name
                                ' gives each of them a leading comma. Trimming only one would
                                ' leave them out of step.
                                sSQLvalues = sSQLvalues.TrimStart(","c)
                                ' Example with Name, City and SeqNum 2: "INSERT INTO
                                ' shiptoaddressret ( Name,City,SeqNum ) VALUES (
                                ' @Name,@City,@SeqNum )".
                                sSQLCmd = sSQLCmd & sSQLfields & " ) VALUES ( " & sSQLvalues & " )"

                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = sSQLCmd
                            End With

                            ' Each row is its own statement, run straight away on the shared
                            ' connection.
                            commandSQL.ExecuteNonQuery()

                        Next
                        ' The commit follows the last insert of this customer's list, so the
                        ' delete and all of the inserts become permanent together.
                        ExecSQLServerTxnText("COMMIT TRANSACTION")

                    Catch ex As Exception
                        ' The logged SQL is the statement for the failing row, or the text left
                        ' from the last row built before the failure.
                        RollbackSQLServerTxn()
                        ' The rollback runs before the log entry. An exception raised by the
                        ' rollback itself is not caught here: it leaves the method and skips the
                        ' remaining customers and passes.
                        glog.LogEntry(gError, "Error Populating Sql Server db. ListID:" & cust.ListID & ". " & sSQLCmd & " " & ex.Message, gMyName, False)
                        ' One NewError entry is added per failing customer in this pass, not per
                        ' row, because the first failure ends that customer's list.
                        NewError(TableNameQB, "Populating Sql", ex.Message, "")
                    End Try

                Else
                    ' This delete sits outside the Try, with no cancel check and no transaction.
                    ' Anything it throws is not caught in this method and ends the whole populate,
                    ' including the later passes.
                    DeleteChildRecordFromDB("shiptoaddressret", cust.ListID)
                End If

            Next
            'End Customer Subtable ShipToAddressRet

            'Begin Customer Subtable AdditionalContactRef
            For Each cust As Customer In _customerList

                ' Customer-level additional contacts are written only for customers whose list has
                ' entries.
                If cust.additionalContactList.Count > 0 Then

                    ' This pass starts only after the ship-to pass has visited every customer. The
                    ' passes do not interleave per customer, so one customer's child tables are
                    ' written at different points of the run.
                    Try

                        ' Like the ship-to check, this one runs before BEGIN TRANSACTION, so
                        ' cancelling here leaves no transaction of this customer open.
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' These are the customer-level rows, keyed by the customer's ListID. Rows
                        ' in the same table that belong to individual contacts are keyed by the
                        ' contact's ListID and are handled in the contacts pass below.
                        ExecSQLServerTxnText("BEGIN TRANSACTION")
                        ' The delete follows BEGIN TRANSACTION directly, so it falls in the same
                        ' unit as the inserts below and is committed or rolled back with them.
                        DeleteChildRecordFromDB("additionalcontactret", cust.ListID)


                        ' The status message is raised once per customer that has additional
                        ' contacts, after the delete and before the first insert.
                        RaiseEvent StatusEvent("Sending to database: AdditionalContactRef")

                        ' As with ship-to rows, progress restarts at 1 for each customer.
                        Dim iNum As Int64 = 0
                        ' The total is this customer's own count, so progress for this pass
                        ' restarts at 1 of N with each customer.
                        Dim iCustCount As Int64 = cust.additionalContactList.Count

                        For Each addContact As AdditionalContact In cust.additionalContactList

                            iNum += 1
                            RaiseEvent RecordEvent(CInt(iNum), CInt(iCustCount))
                            ' The lists are cleared for every additional contact, so each insert
                            ' names only the columns that have values in this entry.
                            sSQLfields = ""
                            sSQLvalues = ""
                            ' The table name is written into the text and matches the name passed
                            ' to the delete above, so the delete and the inserts work on the same
                            ' table.
                            sSQLCmd = "INSERT INTO additionalcontactret ( "
                            commandSQL = New SqlCommand()
                            With commandSQL

                                .Parameters.Clear()

                                ' ContactName is the only column written without a leading comma,
                                ' so it has to stay first.
                                If addContact.ContactName <> "" Then
                                    ' ContactName and ContactValue are plain text and are never
                                    ' converted, so building this statement cannot throw. Only the
                                    ' insert itself can fail.
                                    .Parameters.AddWithValue("@ContactName", addContact.ContactName)
                                    sSQLfields = "ContactName"
                                    sSQLvalues = "@ContactName"
                                End If
                                If addContact.ContactValue <> "" Then
                                    .Parameters.AddWithValue("@ContactValue", addContact.ContactValue)
                                    sSQLfields = sSQLfields & ",ContactValue"
                                    sSQLvalues = sSQLvalues & ",@ContactValue"
                                End If
                                If addContact.PARENT_IDKEY <> "" Then
                                    ' As with ship-to rows, a blank PARENT_IDKEY leaves the column
                                    ' out of the insert, so the row is stored without a value in
                                    ' that column.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", addContact.PARENT_IDKEY)
                                    sSQLfields = sSQLfields & ",PARENT_IDKEY"
                                    sSQLvalues = sSQLvalues & ",@PARENT_IDKEY"
                                End If
                                ' A SeqNum of -1 means no sequence was set and the column is left
                                ' out; any other value is sent as text.
                                If addContact.SeqNum <> -1 Then
                                    ' SeqNum is passed as its ToString text. Example: a SeqNum of
                                    ' 3 is sent as "3", and the server converts it to the column's
                                    ' type when the row is stored.
                                    .Parameters.AddWithValue("@SeqNum", addContact.SeqNum.ToString())
                                    sSQLfields = sSQLfields & ",SeqNum"
                                    sSQLvalues = sSQLvalues & ",@SeqNum"
                                End If

                                ' Example with ContactName and SeqNum 1: "INSERT INTO
                                ' additionalcontactret ( ContactName,SeqNum ) VALUES (
                                ' @ContactName,@SeqNum )".
                                sSQLCmd = sSQLCmd & sSQLfields & " ) VALUES ( " & sSQLvalues & " )"

                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = sSQLCmd
                            End With

                            ' Each additional contact is inserted on its own, and a failure here
                            ' stops the rest of this customer's list.
                            commandSQL.ExecuteNonQuery()

                        Next
                        ' The commit closes this customer's delete and inserts as one unit before
                        ' the loop moves on to the next customer.
                        ExecSQLServerTxnText("COMMIT TRANSACTION")

                    Catch ex As Exception
                        ' RollbackSQLServerTxn runs before anything is logged, pairing with the
                        ' BEGIN TRANSACTION above for this customer.
                        RollbackSQLServerTxn()
                        ' When the failure comes from the delete or from BEGIN, no insert has been
                        ' built yet for this customer. The logged SQL then belongs to the previous
                        ' customer or to an earlier pass.
                        glog.LogEntry(gError, "Error Populating Sql Server db. ListID:" & cust.ListID & ". " & sSQLCmd & " " & ex.Message, gMyName, False)
                        ' NewError receives only the message, with the same TableNameQB and label
                        ' as every other pass. The log line above is where the failing table can
                        ' be seen.
                        NewError(TableNameQB, "Populating Sql", ex.Message, "")
                    End Try

                Else
                    ' Without entries, the customer's stored customer-level rows are deleted
                    ' outside any transaction. As with ship-to, a failure here is not caught in
                    ' this method.
                    DeleteChildRecordFromDB("additionalcontactret", cust.ListID)
                End If

            Next
            'End Customer Subtable AdditionalContactRef

            'Begin Customer Subtable ContactsRet
            For Each cust As Customer In _customerList

                ' By this point, the customer-level additional contacts have been written for
                ' every customer in the list. This pass deletes additionalcontactret rows only by
                ' contact ListIDs, never by the customer's.
                If cust.contactsRetList.Count > 0 Then

                    ' One Try covers the customer's contacts and every nested additional contact.
                    ' The first failure anywhere in that tree ends the customer's whole contact
                    ' pass.
                    Try

                        ' A cancel seen here stops before this customer's transaction opens.
                        ' Contacts already committed for earlier customers stay as written.
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' Contacts for this customer are replaced as a set, keyed by the
                        ' customer's ListID, before any contact is inserted.
                        ExecSQLServerTxnText("BEGIN TRANSACTION")
                        ' Cleanup of the contact tree is split between two keys: contactsret rows
                        ' are deleted here by the customer's ListID, and additional-contact rows
                        ' inside the loop by each contact's ListID.
                        DeleteChildRecordFromDB("contactsret", cust.ListID)

                        ' Raised once per customer that has contacts, not once per contact.
                        RaiseEvent StatusEvent("Sending to database: ContactsRet")

                        Dim iNum As Int64 = 0
                        Dim iCustCount As Int64 = cust.contactsRetList.Count

                        ' Contacts are handled one at a time. Each contact's own additional
                        ' contacts are written before the next contact begins.
                        For Each contact As ContactsRet In cust.contactsRetList

                            iNum += 1
                            ' Progress counts only contacts. The nested additional-contact inserts
                            ' below add nothing to iNum.
                            RaiseEvent RecordEvent(CInt(iNum), CInt(iCustCount))

                            sSQLfields = ""
                            sSQLvalues = ""
                            sSQLCmd = "INSERT INTO contactsret ( "
                            commandSQL = New SqlCommand()
                            With commandSQL
                                ' ListID is the only column written without a leading comma, so it
                                ' has to stay first.
                                If contact.ListID <> "" Then
                                    ' contact.ListID is also the key used below to delete the
                                    ' contact's additional-contact rows, so it links the two
                                    ' tables within this pass.
                                    .Parameters.AddWithValue("@ListID", contact.ListID)
                                    sSQLfields = "ListID"
                                    sSQLvalues = "@ListID"
                                End If

                                ' Contact timestamps are converted with the current culture, and
                                ' text that cannot be read throws.
                                If contact.TimeCreated <> "" Then
                                    .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(contact.TimeCreated))
                                    sSQLfields = sSQLfields & ",TimeCreated"
                                    sSQLvalues = sSQLvalues & ",@TimeCreated"
                                End If
                                If contact.TimeModified <> "" Then
                                    .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(contact.TimeModified))
                                    sSQLfields = sSQLfields & ",TimeModified"
                                    sSQLvalues = sSQLvalues & ",@TimeModified"
                                End If
                                If contact.EditSequence <> "" Then
                                    ' EditSequence goes in as text with no conversion.
                                    .Parameters.AddWithValue("@EditSequence", contact.EditSequence)
                                    sSQLfields = sSQLfields & ",EditSequence"
                                    sSQLvalues = sSQLvalues & ",@EditSequence"
                                End If
                                If contact.Contact <> "" Then
                                    ' Contact, Salutation and the name parts are plain text, so
                                    ' only the two time fields can throw while a contact's
                                    ' statement is being built.
                                    .Parameters.AddWithValue("@Contact", contact.Contact)
                                    sSQLfields = sSQLfields & ",Contact"
                                    sSQLvalues = sSQLvalues & ",@Contact"
                                End If
                                If contact.Salutation <> "" Then
                                    .Parameters.AddWithValue("@Salutation", contact.Salutation)
                                    sSQLfields = sSQLfields & ",Salutation"
                                    sSQLvalues = sSQLvalues & ",@Salutation"
                                End If
                                If contact.FirstName <> "" Then
                                    .Parameters.AddWithValue("@FirstName", contact.FirstName)
                                    sSQLfields = sSQLfields & ",FirstName"
                                    sSQLvalues = sSQLvalues & ",@FirstName"
                                End If
                                If contact.MiddleName <> "" Then
                                    .Parameters.AddWithValue("@MiddleName", contact.MiddleName)
                                    sSQLfields = sSQLfields & ",MiddleName"
                                    sSQLvalues = sSQLvalues & ",@MiddleName"
                                End If
                                If contact.LastName <> "" Then
                                    .Parameters.AddWithValue("@LastName", contact.LastName)
                                    sSQLfields = sSQLfields & ",LastName"
                                    sSQLvalues = sSQLvalues & ",@LastName"
                                End If
                                If contact.JobTitle <> "" Then
                                    .Parameters.AddWithValue("@JobTitle", contact.JobTitle)
                                    sSQLfields = sSQLfields & ",JobTitle"
                                    sSQLvalues = sSQLvalues & ",@JobTitle"
                                End If
                                ' PARENT_IDKEY comes from the contact object, not from
                                ' cust.ListID.
                                If contact.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", contact.PARENT_IDKEY)
                                    sSQLfields = sSQLfields & ",PARENT_IDKEY"
                                    sSQLvalues = sSQLvalues & ",@PARENT_IDKEY"
                                End If
                                ' A SeqNum of -1 means no sequence was set and the column is left
                                ' out.
                                If contact.SeqNum <> -1 Then
                                    ' SeqNum is sent as text, and the server converts it to the
                                    ' column's type.
                                    .Parameters.AddWithValue("@SeqNum", contact.SeqNum.ToString())
                                    sSQLfields = sSQLfields & ",SeqNum"
                                    sSQLvalues = sSQLvalues & ",@SeqNum"
                                End If

                                ' Example with ListID, FirstName and LastName: "INSERT INTO
                                ' contactsret ( ListID,FirstName,LastName ) VALUES (
                                ' @ListID,@FirstName,@LastName )".
                                sSQLCmd = sSQLCmd & sSQLfields & " ) VALUES ( " & sSQLvalues & " )"

                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = sSQLCmd
                            End With

                            ' The contact row is inserted before its own additional-contact rows,
                            ' so those rows are written only after their contact row is stored.
                            commandSQL.ExecuteNonQuery()

                            ' This delete runs for every contact, including one with no additional
                            ' contacts. It is keyed by the contact's ListID, not the customer's.
                            DeleteChildRecordFromDB("additionalcontactret", contact.ListID)

                            ' These nested rows raise no progress event. A failure here jumps to
                            ' the outer Catch, which skips the rest of this customer's contacts,
                            ' rolls back this customer's contact rows and their additional-contact
                            ' rows, and logs the customer's ListID, not the contact's.
                            For Each addContact As AdditionalContact In contact.additionalContactList

                                ' The nested loop resets the shared lists and sSQLCmd. After it
                                ' ends, sSQLCmd holds the last additional-contact insert rather
                                ' than the contact insert.
                                sSQLfields = ""
                                sSQLvalues = ""
                                sSQLCmd = "INSERT INTO additionalcontactret ( "
                                ' Each nested row gets its own new command, which also replaces
                                ' the field that held the contact's command. The contact insert
                                ' has already run by then.
                                commandSQL = New SqlCommand()
                                With commandSQL
                                    ' Nested entries take the same columns as the customer-level
                                    ' ones in the earlier pass, so both kinds share one table and
                                    ' one column layout.
                                    If addContact.ContactName <> "" Then
                                        .Parameters.AddWithValue("@ContactName", addContact.ContactName)
                                        sSQLfields = "ContactName"
                                        sSQLvalues = "@ContactName"
                                    End If
                                    If addContact.ContactValue <> "" Then
                                        .Parameters.AddWithValue("@ContactValue", addContact.ContactValue)
                                        sSQLfields = sSQLfields & ",ContactValue"
                                        sSQLvalues = sSQLvalues & ",@ContactValue"
                                    End If
                                    If addContact.PARENT_IDKEY <> "" Then
                                        ' The nested row's PARENT_IDKEY comes from the entry
                                        ' object, not from contact.ListID, which is the key the
                                        ' delete above uses.
                                        .Parameters.AddWithValue("@PARENT_IDKEY", addContact.PARENT_IDKEY)
                                        sSQLfields = sSQLfields & ",PARENT_IDKEY"
                                        sSQLvalues = sSQLvalues & ",@PARENT_IDKEY"
                                    End If
                                    ' A SeqNum of -1 means no sequence was set and the column is
                                    ' left out.
                                    If addContact.SeqNum <> -1 Then
                                        ' SeqNum is sent as text here too.
                                        .Parameters.AddWithValue("@SeqNum", addContact.SeqNum.ToString())
                                        sSQLfields = sSQLfields & ",SeqNum"
                                        sSQLvalues = sSQLvalues & ",@SeqNum"
                                    End If

                                    ' Example with ContactName, ContactValue and PARENT_IDKEY:
                                    ' "INSERT INTO additionalcontactret (
                                    ' ContactName,ContactValue,PARENT_IDKEY ) VALUES (
                                    ' @ContactName,@ContactValue,@PARENT_IDKEY )".
                                    sSQLCmd = sSQLCmd & sSQLfields & " ) VALUES ( " & sSQLvalues & " )"

                                    .Connection = oConnSQL
                                    .CommandType = CommandType.Text
                                    .CommandText = sSQLCmd
                                End With

                                ' Each nested insert runs between this customer's BEGIN and
                                ' COMMIT, the same as the contact rows. A later failure for
                                ' another contact of the same customer sends all of them to the
                                ' rollback in the Catch.
                                commandSQL.ExecuteNonQuery()

                            Next

                        Next
                        ' One commit covers the customer's whole contact tree. Example: two
                        ' contacts, each with one additional contact, give three deletes (one by
                        ' the customer key, two by contact keys) and four inserts, all committed
                        ' together.
                        ExecSQLServerTxnText("COMMIT TRANSACTION")

                    Catch ex As Exception
                        ' The ListID logged here is always the customer's, even when the failing
                        ' insert was for a contact's additional-contact row.
                        RollbackSQLServerTxn()
                        glog.LogEntry(gError, "Error Populating Sql Server db. ListID:" & cust.ListID & ". " & sSQLCmd & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Sql", ex.Message, "")
                    End Try
                Else
                    ' Without contacts, the only step is this delete of the contactsret rows keyed
                    ' by the customer, run outside any transaction and outside any Try.
                    DeleteChildRecordFromDB("contactsret", cust.ListID)
                End If
            Next
            'End Customer Subtable ContactsRet

            'Begin Customer Subtable AdditionalNotesRet
            For Each cust As Customer In _customerList

                ' Notes follow the same replace-per-customer rule. For a customer with no notes,
                ' the Else below only deletes the rows already stored for it.
                If cust.additionalNotesRetList.Count > 0 Then

                    ' Notes are the last pass, and the method raises no closing status or count
                    ' event after it.
                    Try

                        ' As in the other passes, the check comes before BEGIN TRANSACTION and
                        ' only for customers that have notes.
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If


                        ' The delete uses the customer's ListID, while each inserted note carries
                        ' the PARENT_IDKEY from the note object.
                        ExecSQLServerTxnText("BEGIN TRANSACTION")
                        ' The notes delete follows BEGIN TRANSACTION directly, as in the other
                        ' passes, so it belongs to the same unit as this customer's note inserts.
                        DeleteChildRecordFromDB("additionalnotesret", cust.ListID)

                        ' Raised once per customer that has notes.
                        RaiseEvent StatusEvent("Sending to database: AdditionalNotesRet")

                        Dim iNum As Int64 = 0
                        Dim iCustCount As Int64 = cust.additionalNotesRetList.Count

                        ' Notes are inserted in list order, one statement each. A failure ends the
                        ' remaining notes for this customer and sends the pass to the rollback in
                        ' the Catch.
                        For Each AdditionalNotes As AdditionalNotesRet In cust.additionalNotesRetList

                            iNum += 1
                            RaiseEvent RecordEvent(CInt(iNum), CInt(iCustCount))

                            sSQLfields = ""
                            sSQLvalues = ""
                            sSQLCmd = "INSERT INTO additionalnotesret ( "
                            commandSQL = New SqlCommand()
                            With commandSQL

                                .Parameters.Clear()

                                If AdditionalNotes.NoteID <> "" Then
                                    ' Int32.Parse accepts only a whole number. A non-numeric
                                    ' NoteID throws, and the remaining notes for this customer are
                                    ' skipped.
                                    .Parameters.AddWithValue("@NoteID", Int32.Parse(AdditionalNotes.NoteID))
                                    sSQLfields = "NoteID"
                                    sSQLvalues = "@NoteID"
                                End If
                                ' DateNote is read with the current culture, like the other date
                                ' fields.
                                If AdditionalNotes.DateNote <> "" Then
                                    ' With a valid NoteID and an unreadable DateNote, the NoteID
                                    ' parameter is already added when the throw comes, but nothing
                                    ' has run yet, so no row is written for this note.
                                    .Parameters.AddWithValue("@DateNote", Convert.ToDateTime(AdditionalNotes.DateNote))
                                    sSQLfields = sSQLfields & ",DateNote"
                                    sSQLvalues = sSQLvalues & ",@DateNote"
                                End If
                                If AdditionalNotes.Notes <> "" Then
                                    ' The note text is written as received. Unlike NoteID and
                                    ' DateNote, it cannot throw.
                                    .Parameters.AddWithValue("@Notes", AdditionalNotes.Notes)
                                    sSQLfields = sSQLfields & ",Notes"
                                    sSQLvalues = sSQLvalues & ",@Notes"
                                End If
                                If AdditionalNotes.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", AdditionalNotes.PARENT_IDKEY)
                                    sSQLfields = sSQLfields & ",PARENT_IDKEY"
                                    sSQLvalues = sSQLvalues & ",@PARENT_IDKEY"
                                End If
                                ' A SeqNum of -1 means no sequence was set and the column is left
                                ' out.
                                If AdditionalNotes.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", AdditionalNotes.SeqNum.ToString())
                                    sSQLfields = sSQLfields & ",SeqNum"
                                    sSQLvalues = sSQLvalues & ",@SeqNum"
                                End If

                                ' NoteID is the only column written without a leading comma, so it
                                ' has to stay first.
                                sSQLCmd = sSQLCmd & sSQLfields & " ) VALUES ( " & sSQLvalues & " )"

                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = sSQLCmd
                            End With

                            ' Each note runs as soon as it is built, so notes before a failing one
                            ' have already been sent when the Catch rolls back.
                            commandSQL.ExecuteNonQuery()

                        Next
                        ' This commit ends the customer's notes unit. The loop then goes on to the
                        ' next customer, with a new transaction for each customer that has notes.
                        ExecSQLServerTxnText("COMMIT TRANSACTION")

                    Catch ex As Exception
                        ' Same log format as the other passes: the customer's ListID, the last SQL
                        ' text and the exception message.
                        RollbackSQLServerTxn()
                        glog.LogEntry(gError, "Error Populating Sql Server db. ListID:" & cust.ListID & ". " & sSQLCmd & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Sql", ex.Message, "")
                    End Try

                Else
                    ' The last Else deletes outside any transaction and Try, like the others. A
                    ' failure here ends the method after all earlier passes have finished.
                    DeleteChildRecordFromDB("additionalnotesret", cust.ListID)
                End If

            Next
            'End Customer Subtable AdditionalNotesRet
        End If 'End Customer Subtables


    End Sub

End Class
