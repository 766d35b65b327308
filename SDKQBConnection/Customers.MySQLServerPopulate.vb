Imports System.Data.OleDb
Imports SDKQBConnection.Module_SDKCore
Imports Enumerations
Imports MySql.Data.MySqlClient

Partial Public Class Customers

#Region "Populate MySQL"
    ''' <summary>
    ''' Copies each customer in _customerList into the customer table, updating a row that already
    ''' has the same ListID and inserting one otherwise. If gSupportSubTablesPopulate is set, it
    ''' then rewrites the customer's ship-to addresses, additional contacts, contacts and notes in
    ''' four separate passes over the list. Each pass takes the customers in list order. A failure
    ''' is logged and recorded for that customer only, and the loop goes on with the next one.
    ''' </summary>
    Private Sub MySQLServerPopulate(_customerList As List(Of Customer))
        Dim DeleteSQL As String = ""
        Dim InsertSQL As String = ""
        ' sqlstmtFields gathers the comma-separated column names of an INSERT, and sqlstmtValues
        ' gathers the matching @ placeholders. Both grow in the same steps, so the nth name and
        ' the nth placeholder always belong together. Both are cleared before every INSERT is
        ' built, in the customer branch and in each child pass.
        Dim sqlstmtFields As String = ""
        Dim sqlstmtValues As String = ""
        ' This starts at 0 and is declared outside the loop, so it carries over between customers.
        ' When the count query below is skipped, it keeps what it held before, and from the start
        ' that is 0, so the insert branch is taken.
        Dim returnscalar As Object = 0

        ' Each customer has its own Try, so a conversion or database error ends work on that
        ' customer only. The loop then moves on to the next one.
        For Each customerRet As Customer In _customerList
            ' A cancel leaves through the Exit Sub inside this Try. No exception is raised, so the
            ' Catch below does not run, and a cancelled run writes neither a log entry nor an
            ' error record.
            Try
                ' Raised once per customer, before the cancel check, so a cancelled run still
                ' shows this status one last time.
                RaiseEvent StatusEvent("Sending to database: Customer")

                ' Cancellation is checked once per customer, before anything is written for it.
                ' Exit Sub also skips every child-table pass. Rows already written stay in the
                ' database.
                If gCancel = True Then
                    RaiseEvent CancelEvent()
                    ' At this point gRecordSent has not yet been raised for the current customer.
                    ' If the cancel is seen at the fifth customer of this call, gRecordSent has
                    ' grown by four, and gRowsAdded plus gRowsUpdated by at most four.
                    Exit Sub
                End If

                ' This counts attempts, not successes, because it rises before any statement runs.
                ' For example, 10 customers with 2 failures add 10 here but only 8 to gRowsAdded
                ' plus gRowsUpdated.
                gRecordSent = gRecordSent + 1
                ' RecordEvent gets the running attempt count and gtotalRecord, which this method
                ' reads but never changes. If gRecordSent started at 0 and gtotalRecord is 50, the
                ' third customer raises RecordEvent(3, 50). The child passes raise the same event
                ' with their own per-customer counts, so listeners see the numbers restart there.
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' Or evaluates both sides. In VB, gAppendData = "" is also true when gAppendData
                ' is Nothing. When this condition is false, no lookup runs and the row is never
                ' checked for existence.
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    ' The ListID is passed as a parameter, so quotes or other characters in it
                    ' cannot change the query text.
                    DeleteSQL = "SELECT COUNT(*) FROM customer WHERE ListID = @ListID"
                    ' commandMySQL is assigned here rather than declared, so one command variable
                    ' serves the count query, the customer statements and every child insert. Each
                    ' statement replaces it with a new MySqlCommand bound to the shared oConnMySQL
                    ' connection.
                    commandMySQL = New MySqlCommand(DeleteSQL, oConnMySQL)
                    ' The same customerRet.ListID value is bound again as the WHERE key of the
                    ' update, so the rows counted here are the rows the update changes.
                    commandMySQL.Parameters.AddWithValue("@ListID", customerRet.ListID)
                    ' COUNT(*) comes back boxed in an Object, and the comparison below works on it
                    ' through late binding.
                    returnscalar = commandMySQL.ExecuteScalar()
                    ' In ADO.NET, disposing a command does not close its connection. oConnMySQL
                    ' stays open for the update or insert that follows and for all the child
                    ' passes.
                    commandMySQL.Dispose()
                End If

                ' Any count above zero takes the update path. If two rows share a ListID, the
                ' count is 2, and the WHERE clause below updates both rows.
                If returnscalar > 0 Then

                    ' Only non-empty source values are written, so an empty or Nothing property
                    ' leaves the stored column as it is. A value blanked at the source is
                    ' therefore never cleared here.
                    InsertSQL = "UPDATE customer Set "

                    ' A new command is created so the @ListID parameter of the count query is not
                    ' carried into the update.
                    commandMySQL = New MySqlCommand

                    ' Inside this With block each leading dot refers to the new commandMySQL, so
                    ' every AddWithValue goes to the update command. The text is attached only at
                    ' the end. Parameters are matched to their @ names when the command runs, so
                    ' it does not matter that they are added before CommandText is set.
                    With commandMySQL
                        ' TimeCreated opens the SET list with no leading comma, and every later
                        ' column adds its own leading comma. For example, with TimeCreated and
                        ' Name set and ListID present, the text is "UPDATE customer Set
                        ' TimeCreated=@TimeCreated,Name=@Name,LSData=@LSData WHERE
                        ' ListID=@ListID".
                        If customerRet.TimeCreated <> "" Then
                            ' Convert.ToDateTime reads the text with the current culture's date
                            ' rules. Text it cannot read throws FormatException, and this customer
                            ' is then logged and skipped.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(customerRet.TimeCreated))
                            ' When TimeCreated is empty, the text goes on as "UPDATE customer Set
                            ' ,TimeModified=@TimeModified,..." with a comma straight after Set.
                            ' The Replace after LSData turns this into "UPDATE customer Set
                            ' TimeModified=@TimeModified,...". That works only because every later
                            ' column adds its comma before its own name.
                            InsertSQL = InsertSQL & "TimeCreated=@TimeCreated"
                        End If
                        If customerRet.TimeModified <> "" Then
                            ' The same text can read as different values on machines with
                            ' different regional settings. Text that carries a time zone offset is
                            ' converted to the machine's local time before it is bound.
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(customerRet.TimeModified))
                            InsertSQL = InsertSQL & ",TimeModified=@TimeModified"
                        End If
                        If customerRet.EditSequence <> "" Then
                            ' EditSequence is bound as the plain string without conversion, so it
                            ' cannot throw here, and whatever text the source holds is stored.
                            .Parameters.AddWithValue("@EditSequence", customerRet.EditSequence)
                            InsertSQL = InsertSQL & ",EditSequence=@EditSequence"
                        End If
                        If customerRet.Name <> "" Then
                            ' Name and FullName are separate columns, and each follows the
                            ' non-empty rule on its own. When only FullName is non-empty, the
                            ' stored Name keeps its earlier value.
                            .Parameters.AddWithValue("@Name", customerRet.Name)
                            InsertSQL = InsertSQL & ",Name=@Name"
                        End If
                        If customerRet.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", customerRet.FullName)
                            InsertSQL = InsertSQL & ",FullName=@FullName"
                        End If
                        If customerRet.IsActive <> "" Then
                            ' Convert.ToBoolean on a string accepts only "True" or "False", in any
                            ' letter case. Other text such as "1" throws and abandons this
                            ' customer.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(customerRet.IsActive))
                            ' The parameter carries a Boolean, not the source text, so "TRUE",
                            ' "true" and "True" are all stored as the same value.
                            InsertSQL = InsertSQL & ",IsActive=@IsActive"
                        End If
                        If customerRet.ClassRef_ListID <> "" Then
                            ' Each reference comes as a ListID and a FullName, and the two halves
                            ' are tested separately. If the source gives ClassRef_ListID but an
                            ' empty ClassRef_FullName, only the ListID column changes, and the
                            ' stored FullName may still name the earlier class.
                            .Parameters.AddWithValue("@ClassRef_ListID", customerRet.ClassRef_ListID)
                            InsertSQL = InsertSQL & ",ClassRef_ListID=@ClassRef_ListID"
                        End If
                        If customerRet.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", customerRet.ClassRef_FullName)
                            InsertSQL = InsertSQL & ",ClassRef_FullName=@ClassRef_FullName"
                        End If
                        If customerRet.ParentRef_ListID <> "" Then
                            ' The parent columns and Sublevel are written by separate blocks, so
                            ' any one of the three can change without the others.
                            .Parameters.AddWithValue("@ParentRef_ListID", customerRet.ParentRef_ListID)
                            InsertSQL = InsertSQL & ",ParentRef_ListID=@ParentRef_ListID"
                        End If
                        If customerRet.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", customerRet.ParentRef_FullName)
                            InsertSQL = InsertSQL & ",ParentRef_FullName=@ParentRef_FullName"
                        End If
                        If customerRet.Sublevel <> "" Then
                            ' Int32.Parse accepts whole numbers only. "3" becomes 3, while "3.0"
                            ' throws FormatException and anything above 2147483647 throws
                            ' OverflowException.
                            .Parameters.AddWithValue("@Sublevel", Int32.Parse(customerRet.Sublevel))
                            InsertSQL = InsertSQL & ",Sublevel=@Sublevel"
                        End If
                        If customerRet.CompanyName <> "" Then
                            ' CompanyName through PrintAs are bound as raw strings. The test is
                            ' only against "", so a value made of a single space counts as
                            ' non-empty and replaces the stored column with that space. No
                            ' trimming is applied to the text columns.
                            .Parameters.AddWithValue("@CompanyName", customerRet.CompanyName)
                            InsertSQL = InsertSQL & ",CompanyName=@CompanyName"
                        End If
                        If customerRet.Salutation <> "" Then
                            .Parameters.AddWithValue("@Salutation", customerRet.Salutation)
                            InsertSQL = InsertSQL & ",Salutation=@Salutation"
                        End If
                        If customerRet.FirstName <> "" Then
                            .Parameters.AddWithValue("@FirstName", customerRet.FirstName)
                            InsertSQL = InsertSQL & ",FirstName=@FirstName"
                        End If
                        If customerRet.MiddleName <> "" Then
                            .Parameters.AddWithValue("@MiddleName", customerRet.MiddleName)
                            InsertSQL = InsertSQL & ",MiddleName=@MiddleName"
                        End If
                        If customerRet.LastName <> "" Then
                            .Parameters.AddWithValue("@LastName", customerRet.LastName)
                            InsertSQL = InsertSQL & ",LastName=@LastName"
                        End If
                        If customerRet.Suffix <> "" Then
                            .Parameters.AddWithValue("@Suffix", customerRet.Suffix)
                            InsertSQL = InsertSQL & ",Suffix=@Suffix"
                        End If
                        If customerRet.PrintAs <> "" Then
                            .Parameters.AddWithValue("@PrintAs", customerRet.PrintAs)
                            InsertSQL = InsertSQL & ",PrintAs=@PrintAs"
                        End If


                        If customerRet.BillAddress_Addr1 <> "" Then
                            ' The bill-address lines are independent columns. With only
                            ' BillAddress_City non-empty at the source, the update sets City and
                            ' leaves the stored Addr1 to Addr5, State, PostalCode, Country and
                            ' Note as they were.
                            .Parameters.AddWithValue("@BillAddress_Addr1", customerRet.BillAddress_Addr1)
                            InsertSQL = InsertSQL & ",BillAddress_Addr1=@BillAddress_Addr1"
                        End If
                        If customerRet.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", customerRet.BillAddress_Addr2)
                            InsertSQL = InsertSQL & ",BillAddress_Addr2=@BillAddress_Addr2"
                        End If
                        If customerRet.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", customerRet.BillAddress_Addr3)
                            InsertSQL = InsertSQL & ",BillAddress_Addr3=@BillAddress_Addr3"
                        End If
                        If customerRet.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", customerRet.BillAddress_Addr4)
                            InsertSQL = InsertSQL & ",BillAddress_Addr4=@BillAddress_Addr4"
                        End If
                        If customerRet.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", customerRet.BillAddress_Addr5)
                            InsertSQL = InsertSQL & ",BillAddress_Addr5=@BillAddress_Addr5"
                        End If
                        If customerRet.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", customerRet.BillAddress_City)
                            InsertSQL = InsertSQL & ",BillAddress_City=@BillAddress_City"
                        End If
                        If customerRet.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", customerRet.BillAddress_State)
                            InsertSQL = InsertSQL & ",BillAddress_State=@BillAddress_State"
                        End If
                        If customerRet.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", customerRet.BillAddress_PostalCode)
                            InsertSQL = InsertSQL & ",BillAddress_PostalCode=@BillAddress_PostalCode"
                        End If
                        If customerRet.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", customerRet.BillAddress_Country)
                            InsertSQL = InsertSQL & ",BillAddress_Country=@BillAddress_Country"
                        End If
                        If customerRet.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", customerRet.BillAddress_Note)
                            InsertSQL = InsertSQL & ",BillAddress_Note=@BillAddress_Note"
                        End If

                        If customerRet.ShipAddress_Addr1 <> "" Then
                            ' The ship-to address on the customer row follows the same per-column
                            ' rule as the bill address. It is separate from the shiptoaddressret
                            ' rows rewritten in the first child pass, which come from
                            ' shipToAddressRetList and not from these properties.
                            .Parameters.AddWithValue("@ShipAddress_Addr1", customerRet.ShipAddress_Addr1)
                            InsertSQL = InsertSQL & ",ShipAddress_Addr1=@ShipAddress_Addr1"
                        End If
                        If customerRet.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", customerRet.ShipAddress_Addr2)
                            InsertSQL = InsertSQL & ",ShipAddress_Addr2=@ShipAddress_Addr2"
                        End If
                        If customerRet.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", customerRet.ShipAddress_Addr3)
                            InsertSQL = InsertSQL & ",ShipAddress_Addr3=@ShipAddress_Addr3"
                        End If
                        If customerRet.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", customerRet.ShipAddress_Addr4)
                            InsertSQL = InsertSQL & ",ShipAddress_Addr4=@ShipAddress_Addr4"
                        End If
                        If customerRet.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", customerRet.ShipAddress_Addr5)
                            InsertSQL = InsertSQL & ",ShipAddress_Addr5=@ShipAddress_Addr5"
                        End If
                        If customerRet.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", customerRet.ShipAddress_City)
                            InsertSQL = InsertSQL & ",ShipAddress_City=@ShipAddress_City"
                        End If
                        If customerRet.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", customerRet.ShipAddress_State)
                            InsertSQL = InsertSQL & ",ShipAddress_State=@ShipAddress_State"
                        End If
                        If customerRet.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", customerRet.ShipAddress_PostalCode)
                            InsertSQL = InsertSQL & ",ShipAddress_PostalCode=@ShipAddress_PostalCode"
                        End If
                        If customerRet.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", customerRet.ShipAddress_Country)
                            InsertSQL = InsertSQL & ",ShipAddress_Country=@ShipAddress_Country"
                        End If
                        If customerRet.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", customerRet.ShipAddress_Note)
                            InsertSQL = InsertSQL & ",ShipAddress_Note=@ShipAddress_Note"
                        End If

                        If customerRet.Phone <> "" Then
                            ' The phone, fax, email and contact columns are strings bound without
                            ' any format check, so the source's punctuation and spacing are stored
                            ' as given.
                            .Parameters.AddWithValue("@Phone", customerRet.Phone)
                            InsertSQL = InsertSQL & ",Phone=@Phone"
                        End If
                        If customerRet.Mobile <> "" Then
                            .Parameters.AddWithValue("@Mobile", customerRet.Mobile)
                            InsertSQL = InsertSQL & ",Mobile=@Mobile"
                        End If
                        If customerRet.Pager <> "" Then
                            .Parameters.AddWithValue("@Pager", customerRet.Pager)
                            InsertSQL = InsertSQL & ",Pager=@Pager"
                        End If
                        If customerRet.AltPhone <> "" Then
                            .Parameters.AddWithValue("@AltPhone", customerRet.AltPhone)
                            InsertSQL = InsertSQL & ",AltPhone=@AltPhone"
                        End If
                        If customerRet.Fax <> "" Then
                            .Parameters.AddWithValue("@Fax", customerRet.Fax)
                            InsertSQL = InsertSQL & ",Fax=@Fax"
                        End If
                        If customerRet.Email <> "" Then
                            .Parameters.AddWithValue("@Email", customerRet.Email)
                            InsertSQL = InsertSQL & ",Email=@Email"
                        End If
                        If customerRet.Contact <> "" Then
                            .Parameters.AddWithValue("@Contact", customerRet.Contact)
                            InsertSQL = InsertSQL & ",Contact=@Contact"
                        End If
                        If customerRet.AltContact <> "" Then
                            .Parameters.AddWithValue("@AltContact", customerRet.AltContact)
                            InsertSQL = InsertSQL & ",AltContact=@AltContact"
                        End If

                        If customerRet.CustomerTypeRef_ListID <> "" Then
                            ' Customer type, terms and sales rep are each stored as a ListID plus
                            ' a FullName, bound as text. Nothing here checks the ListID against
                            ' another table.
                            .Parameters.AddWithValue("@CustomerTypeRef_ListID", customerRet.CustomerTypeRef_ListID)
                            InsertSQL = InsertSQL & ",CustomerTypeRef_ListID=@CustomerTypeRef_ListID"
                        End If
                        If customerRet.CustomerTypeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerTypeRef_FullName", customerRet.CustomerTypeRef_FullName)
                            InsertSQL = InsertSQL & ",CustomerTypeRef_FullName=@CustomerTypeRef_FullName"
                        End If
                        If customerRet.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", customerRet.TermsRef_ListID)
                            InsertSQL = InsertSQL & ",TermsRef_ListID=@TermsRef_ListID"
                        End If
                        If customerRet.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", customerRet.TermsRef_FullName)
                            InsertSQL = InsertSQL & ",TermsRef_FullName=@TermsRef_FullName"
                        End If
                        If customerRet.SalesRepRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", customerRet.SalesRepRef_ListID)
                            InsertSQL = InsertSQL & ",SalesRepRef_ListID=@SalesRepRef_ListID"
                        End If
                        If customerRet.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", customerRet.SalesRepRef_FullName)
                            InsertSQL = InsertSQL & ",SalesRepRef_FullName=@SalesRepRef_FullName"
                        End If
                        If customerRet.Balance <> "" Then
                            ' Convert.ToDecimal uses the invariant culture's decimal separator.
                            ' "1234.50" becomes 1234.50 on any machine, and a value
                            ' outside the Decimal range throws OverflowException.
                            .Parameters.AddWithValue("@Balance", Convert.ToDecimal(customerRet.Balance, Globalization.CultureInfo.InvariantCulture))
                            InsertSQL = InsertSQL & ",Balance=@Balance"
                        End If
                        If customerRet.OpenBalanceDate <> "" Then
                            ' OpenBalanceDate is parsed with the current culture, unlike the
                            ' amounts around it, which use the invariant culture. On a machine
                            ' with a different date order, the same text can read as a different
                            ' date or fail, while the balances parse the same everywhere.
                            .Parameters.AddWithValue("@OpenBalanceDate", Convert.ToDateTime(customerRet.OpenBalanceDate))
                            InsertSQL = InsertSQL & ",OpenBalanceDate=@OpenBalanceDate"
                        End If
                        If customerRet.TotalBalance <> "" Then
                            ' Under the invariant culture a comma is a group separator, and
                            ' Convert.ToDecimal accepts it along with a leading sign. "1,234.50"
                            ' becomes 1234.50, and "-25" becomes -25.
                            .Parameters.AddWithValue("@TotalBalance", Convert.ToDecimal(customerRet.TotalBalance, Globalization.CultureInfo.InvariantCulture))
                            InsertSQL = InsertSQL & ",TotalBalance=@TotalBalance"
                        End If
                        If customerRet.SalesTaxCodeRef_ListID <> "" Then
                            ' The SalesTaxCode and ItemSalesTax references follow the ListID and
                            ' FullName pair rule. SalesTaxCountry is stored as the given text.
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", customerRet.SalesTaxCodeRef_ListID)
                            InsertSQL = InsertSQL & ",SalesTaxCodeRef_ListID=@SalesTaxCodeRef_ListID"
                        End If
                        If customerRet.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", customerRet.SalesTaxCodeRef_FullName)
                            InsertSQL = InsertSQL & ",SalesTaxCodeRef_FullName=@SalesTaxCodeRef_FullName"
                        End If
                        If customerRet.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", customerRet.ItemSalesTaxRef_ListID)
                            InsertSQL = InsertSQL & ",ItemSalesTaxRef_ListID=@ItemSalesTaxRef_ListID"
                        End If
                        If customerRet.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", customerRet.ItemSalesTaxRef_FullName)
                            InsertSQL = InsertSQL & ",ItemSalesTaxRef_FullName=@ItemSalesTaxRef_FullName"
                        End If
                        If customerRet.SalesTaxCountry <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCountry", customerRet.SalesTaxCountry)
                            InsertSQL = InsertSQL & ",SalesTaxCountry=@SalesTaxCountry"
                        End If
                        If customerRet.ResaleNumber <> "" Then
                            ' ResaleNumber and AccountNumber stay strings, so leading zeros such
                            ' as those in "00123" are kept.
                            .Parameters.AddWithValue("@ResaleNumber", customerRet.ResaleNumber)
                            InsertSQL = InsertSQL & ",ResaleNumber=@ResaleNumber"
                        End If
                        If customerRet.AccountNumber <> "" Then
                            .Parameters.AddWithValue("@AccountNumber", customerRet.AccountNumber)
                            InsertSQL = InsertSQL & ",AccountNumber=@AccountNumber"
                        End If
                        If customerRet.CreditLimit <> "" Then
                            ' The invariant culture reads a comma as a group separator, so text
                            ' that uses a comma as the decimal mark changes scale. "1234,50"
                            ' parses as 123450, not 1234.50, and no exception is raised.
                            .Parameters.AddWithValue("@CreditLimit", Convert.ToDecimal(customerRet.CreditLimit, Globalization.CultureInfo.InvariantCulture))
                            InsertSQL = InsertSQL & ",CreditLimit=@CreditLimit"
                        End If
                        If customerRet.PFDPaymentMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PFDPaymentMethodRef_ListID", customerRet.PFDPaymentMethodRef_ListID)
                            InsertSQL = InsertSQL & ",PFDPaymentMethodRef_ListID=@PFDPaymentMethodRef_ListID"
                        End If
                        If customerRet.PFDPaymentMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PFDPaymentMethodRef_FullName", customerRet.PFDPaymentMethodRef_FullName)
                            InsertSQL = InsertSQL & ",PFDPaymentMethodRef_FullName=@PFDPaymentMethodRef_FullName"
                        End If
                        If customerRet.CreditCardNumber <> "" Then
                            ' The card number, name, address and postal code are bound as plain
                            ' strings, with no formatting applied in this method.
                            .Parameters.AddWithValue("@CreditCardNumber", customerRet.CreditCardNumber)
                            InsertSQL = InsertSQL & ",CreditCardNumber=@CreditCardNumber"
                        End If
                        If customerRet.ExpirationMonth <> "" Then
                            ' Parsed as Int32, so text with a fraction or a sign the parser
                            ' rejects throws and the customer is skipped.
                            .Parameters.AddWithValue("@ExpirationMonth", Int32.Parse(customerRet.ExpirationMonth))
                            InsertSQL = InsertSQL & ",ExpirationMonth=@ExpirationMonth"
                        End If
                        If customerRet.ExpirationYear <> "" Then
                            ' Int32.Parse allows surrounding spaces and leading zeros, so " 07 "
                            ' becomes 7 here just as it would for ExpirationMonth. A value with a
                            ' slash or letters throws and abandons this customer.
                            .Parameters.AddWithValue("@ExpirationYear", Int32.Parse(customerRet.ExpirationYear))
                            InsertSQL = InsertSQL & ",ExpirationYear=@ExpirationYear"
                        End If
                        If customerRet.NameOnCard <> "" Then
                            .Parameters.AddWithValue("@NameOnCard", customerRet.NameOnCard)
                            InsertSQL = InsertSQL & ",NameOnCard=@NameOnCard"
                        End If
                        If customerRet.CreditCardAddress <> "" Then
                            .Parameters.AddWithValue("@CreditCardAddress", customerRet.CreditCardAddress)
                            InsertSQL = InsertSQL & ",CreditCardAddress=@CreditCardAddress"
                        End If
                        If customerRet.CreditCardPostalCode <> "" Then
                            .Parameters.AddWithValue("@CreditCardPostalCode", customerRet.CreditCardPostalCode)
                            InsertSQL = InsertSQL & ",CreditCardPostalCode=@CreditCardPostalCode"
                        End If
                        If customerRet.JobStatus <> "" Then
                            ' JobStatus is stored as the given text. Only the job dates below are
                            ' converted.
                            .Parameters.AddWithValue("@JobStatus", customerRet.JobStatus)
                            InsertSQL = InsertSQL & ",JobStatus=@JobStatus"
                        End If
                        If customerRet.JobStartDate <> "" Then
                            ' The three job dates are parsed one at a time. A single unreadable
                            ' date throws before ExecuteNonQuery, so none of this customer's
                            ' columns are updated, including those already added to the command.
                            .Parameters.AddWithValue("@JobStartDate", Convert.ToDateTime(customerRet.JobStartDate))
                            InsertSQL = InsertSQL & ",JobStartDate=@JobStartDate"
                        End If
                        If customerRet.JobProjectedEndDate <> "" Then
                            .Parameters.AddWithValue("@JobProjectedEndDate", Convert.ToDateTime(customerRet.JobProjectedEndDate))
                            InsertSQL = InsertSQL & ",JobProjectedEndDate=@JobProjectedEndDate"
                        End If
                        If customerRet.JobEndDate <> "" Then
                            .Parameters.AddWithValue("@JobEndDate", Convert.ToDateTime(customerRet.JobEndDate))
                            InsertSQL = InsertSQL & ",JobEndDate=@JobEndDate"
                        End If
                        If customerRet.JobDesc <> "" Then
                            ' JobDesc and the JobTypeRef pair are plain text columns, each written
                            ' only when non-empty.
                            .Parameters.AddWithValue("@JobDesc", customerRet.JobDesc)
                            InsertSQL = InsertSQL & ",JobDesc=@JobDesc"
                        End If
                        If customerRet.JobTypeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@JobTypeRef_ListID", customerRet.JobTypeRef_ListID)
                            InsertSQL = InsertSQL & ",JobTypeRef_ListID=@JobTypeRef_ListID"
                        End If
                        If customerRet.JobTypeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@JobTypeRef_FullName", customerRet.JobTypeRef_FullName)
                            InsertSQL = InsertSQL & ",JobTypeRef_FullName=@JobTypeRef_FullName"
                        End If
                        If customerRet.Notes <> "" Then
                            ' This Notes column is the single note on the customer row. The
                            ' additionalnotesret rows written in the last pass come from
                            ' additionalNotesRetList and are not touched by this update.
                            .Parameters.AddWithValue("@Notes", customerRet.Notes)
                            InsertSQL = InsertSQL & ",Notes=@Notes"
                        End If
                        If customerRet.PriceLevelRef_ListID <> "" Then
                            ' The price-level reference follows the same pair rule as the other
                            ' references, so its ListID and FullName can be updated independently.
                            .Parameters.AddWithValue("@PriceLevelRef_ListID", customerRet.PriceLevelRef_ListID)
                            InsertSQL = InsertSQL & ",PriceLevelRef_ListID=@PriceLevelRef_ListID"
                        End If
                        If customerRet.PriceLevelRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PriceLevelRef_FullName", customerRet.PriceLevelRef_FullName)
                            InsertSQL = InsertSQL & ",PriceLevelRef_FullName=@PriceLevelRef_FullName"
                        End If

                        If customerRet.ExternalGUID <> "" Then
                            ' ExternalGUID is bound as a string and not parsed as a Guid, so any
                            ' text is accepted, and braces or letter case in the source are kept.
                            .Parameters.AddWithValue("@ExternalGUID", customerRet.ExternalGUID)
                            InsertSQL = InsertSQL & ",ExternalGUID=@ExternalGUID"
                        End If
                        If customerRet.TaxRegistrationNumber <> "" Then
                            .Parameters.AddWithValue("@TaxRegistrationNumber", customerRet.TaxRegistrationNumber)
                            InsertSQL = InsertSQL & ",TaxRegistrationNumber=@TaxRegistrationNumber"
                        End If
                        If customerRet.CurrencyRef_ListID <> "" Then
                            ' The currency reference is stored as text like the other pairs. The
                            ' Balance and TotalBalance amounts above are stored without any
                            ' currency conversion.
                            .Parameters.AddWithValue("@CurrencyRef_ListID", customerRet.CurrencyRef_ListID)
                            InsertSQL = InsertSQL & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If
                        If customerRet.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", customerRet.CurrencyRef_FullName)
                            InsertSQL = InsertSQL & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If

                        If customerRet.DeliveryMethod <> "" Then
                            ' DeliveryMethod and PreferredDeliveryMethod are separate columns,
                            ' each filled from its own property.
                            .Parameters.AddWithValue("@DeliveryMethod", customerRet.DeliveryMethod)
                            InsertSQL = InsertSQL & ",DeliveryMethod=@DeliveryMethod"
                        End If
                        If customerRet.JobTitle <> "" Then
                            .Parameters.AddWithValue("@JobTitle", customerRet.JobTitle)
                            InsertSQL = InsertSQL & ",JobTitle=@JobTitle"
                        End If
                        If customerRet.Cc <> "" Then
                            .Parameters.AddWithValue("@Cc", customerRet.Cc)
                            InsertSQL = InsertSQL & ",Cc=@Cc"
                        End If
                        If customerRet.PreferredDeliveryMethod <> "" Then
                            .Parameters.AddWithValue("@PreferredDeliveryMethod", customerRet.PreferredDeliveryMethod)
                            InsertSQL = InsertSQL & ",PreferredDeliveryMethod=@PreferredDeliveryMethod"
                        End If

                        If customerRet.CustomField1 <> "" Then
                            ' The fifteen custom-field blocks share one shape. A new column needs
                            ' a block here and a matching block in the insert branch, or it is
                            ' written on one path only.
                            .Parameters.AddWithValue("@CustomField1", customerRet.CustomField1)
                            InsertSQL = InsertSQL & ",CustomField1=@CustomField1"
                        End If
                        If customerRet.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", customerRet.CustomField2)
                            InsertSQL = InsertSQL & ",CustomField2=@CustomField2"
                        End If
                        If customerRet.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", customerRet.CustomField3)
                            InsertSQL = InsertSQL & ",CustomField3=@CustomField3"
                        End If
                        If customerRet.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", customerRet.CustomField4)
                            InsertSQL = InsertSQL & ",CustomField4=@CustomField4"
                        End If
                        If customerRet.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", customerRet.CustomField5)
                            InsertSQL = InsertSQL & ",CustomField5=@CustomField5"
                        End If
                        If customerRet.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", customerRet.CustomField6)
                            InsertSQL = InsertSQL & ",CustomField6=@CustomField6"
                        End If
                        If customerRet.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", customerRet.CustomField7)
                            InsertSQL = InsertSQL & ",CustomField7=@CustomField7"
                        End If
                        If customerRet.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", customerRet.CustomField8)
                            InsertSQL = InsertSQL & ",CustomField8=@CustomField8"
                        End If
                        If customerRet.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", customerRet.CustomField9)
                            InsertSQL = InsertSQL & ",CustomField9=@CustomField9"
                        End If
                        If customerRet.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", customerRet.CustomField10)
                            InsertSQL = InsertSQL & ",CustomField10=@CustomField10"
                        End If
                        If customerRet.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", customerRet.CustomField11)
                            InsertSQL = InsertSQL & ",CustomField11=@CustomField11"
                        End If
                        If customerRet.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", customerRet.CustomField12)
                            InsertSQL = InsertSQL & ",CustomField12=@CustomField12"
                        End If
                        If customerRet.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", customerRet.CustomField13)
                            InsertSQL = InsertSQL & ",CustomField13=@CustomField13"
                        End If
                        If customerRet.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", customerRet.CustomField14)
                            InsertSQL = InsertSQL & ",CustomField14=@CustomField14"
                        End If
                        If customerRet.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", customerRet.CustomField15)
                            InsertSQL = InsertSQL & ",CustomField15=@CustomField15"
                        End If

                        ' LSData is written as an empty string on every update, whatever the
                        ' source holds. The insert branch never sets it.
                        .Parameters.AddWithValue("@LSData", "")
                        InsertSQL = InsertSQL & ",LSData=@LSData"
                        ' Replace matches only the exact text "UPDATE customer Set ,", the one
                        ' case produced when TimeCreated was empty. It runs after LSData, which is
                        ' always added, so the SET list is never empty. UserData is appended
                        ' afterwards and brings its own comma.
                        InsertSQL = InsertSQL.Replace("UPDATE customer Set ,", "UPDATE customer Set ")

                        ' UserData is written only when it is non-empty, so an existing stored
                        ' value survives an empty one.
                        If customerRet.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", customerRet.UserData)
                            InsertSQL = InsertSQL & ",UserData=@UserData"
                        End If

                        ' The row is matched on ListID, the same key the count query used.
                        .Parameters.AddWithValue("@ListID", If(customerRet.ListID, ""))
                        ' The If(customerRet.ListID, "") above binds an empty string when ListID
                        ' is Nothing, so the parameter always holds a string, and the WHERE then
                        ' compares against ''.
                        InsertSQL = InsertSQL & " WHERE ListID=@ListID"

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        ' Connection, CommandType and CommandText are set only after the whole
                        ' text is built, because the text depends on which columns were non-empty.
                        ' CommandType.Text runs the string as SQL rather than as a stored
                        ' procedure name.
                        .CommandText = InsertSQL

                    End With

                    ' The command runs on the shared oConnMySQL connection, with every value bound
                    ' through a named parameter.
                    commandMySQL.ExecuteNonQuery()

                    ' Incremented only after ExecuteNonQuery returns, so a failed update is not
                    ' counted.
                    gRowsUpdated = gRowsUpdated + 1
                Else

                    ' These lists are shared with the child passes below, so they are cleared for
                    ' every statement built.
                    sqlstmtFields = ""
                    sqlstmtValues = ""
                    ' The opening parenthesis is written here and closed when the VALUES clause is
                    ' joined at the end of the With block.
                    InsertSQL = "INSERT INTO customer ( "

                    ' A new command each time keeps parameters from an earlier statement out of
                    ' this insert.
                    commandMySQL = New MySqlCommand

                    ' As in the update, each dot here refers to the new command. The insert tests
                    ' the properties in the same order as the update, so the two statements list
                    ' their columns in the same order.
                    With commandMySQL

                        ' ListID opens the column and value lists with no leading comma, and every
                        ' later column is appended with one.
                        If customerRet.ListID <> "" Then
                            ' The insert writes ListID only when it is non-empty. When ListID is
                            ' present, sqlstmtFields starts as "ListID" and sqlstmtValues as
                            ' "@ListID", and every later block appends ",Column" and ",@Column".
                            .Parameters.AddWithValue("@ListID", customerRet.ListID)
                            sqlstmtFields = sqlstmtFields & "ListID"
                            sqlstmtValues = sqlstmtValues & "@ListID"
                        End If

                        ' The same conversions as in the update apply here, so a bad date, number
                        ' or boolean throws before the insert runs.
                        If customerRet.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(customerRet.TimeCreated))
                            sqlstmtFields = sqlstmtFields & ",TimeCreated"
                            sqlstmtValues = sqlstmtValues & ",@TimeCreated"
                        End If
                        If customerRet.TimeModified <> "" Then
                            ' TimeModified goes through the same culture-dependent parse as
                            ' TimeCreated, so an unreadable value stops the insert before anything
                            ' is sent.
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(customerRet.TimeModified))
                            sqlstmtFields = sqlstmtFields & ",TimeModified"
                            sqlstmtValues = sqlstmtValues & ",@TimeModified"
                        End If
                        If customerRet.EditSequence <> "" Then
                            ' EditSequence is copied as text, so the new row holds exactly the
                            ' source string.
                            .Parameters.AddWithValue("@EditSequence", customerRet.EditSequence)
                            sqlstmtFields = sqlstmtFields & ",EditSequence"
                            sqlstmtValues = sqlstmtValues & ",@EditSequence"
                        End If
                        ' Columns whose source value is empty or Nothing are left out of the
                        ' insert, so the table's own column default applies to them.
                        If customerRet.Name <> "" Then
                            .Parameters.AddWithValue("@Name", customerRet.Name)
                            sqlstmtFields = sqlstmtFields & ",Name"
                            sqlstmtValues = sqlstmtValues & ",@Name"
                        End If
                        If customerRet.FullName <> "" Then
                            ' FullName is included independently of Name, so a new row can have
                            ' one without the other.
                            .Parameters.AddWithValue("@FullName", customerRet.FullName)
                            sqlstmtFields = sqlstmtFields & ",FullName"
                            sqlstmtValues = sqlstmtValues & ",@FullName"
                        End If
                        If customerRet.IsActive <> "" Then
                            ' The Boolean parse matches the update branch, so "TRUE" and "false"
                            ' work, while "yes" throws and skips the whole insert.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(customerRet.IsActive))
                            sqlstmtFields = sqlstmtFields & ",IsActive"
                            sqlstmtValues = sqlstmtValues & ",@IsActive"
                        End If
                        If customerRet.ClassRef_ListID <> "" Then
                            ' Reference pairs are included only when non-empty, so a new row may
                            ' hold the ListID half without the FullName half, or the reverse.
                            .Parameters.AddWithValue("@ClassRef_ListID", customerRet.ClassRef_ListID)
                            sqlstmtFields = sqlstmtFields & ",ClassRef_ListID"
                            sqlstmtValues = sqlstmtValues & ",@ClassRef_ListID"
                        End If
                        If customerRet.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", customerRet.ClassRef_FullName)
                            sqlstmtFields = sqlstmtFields & ",ClassRef_FullName"
                            sqlstmtValues = sqlstmtValues & ",@ClassRef_FullName"
                        End If
                        If customerRet.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", customerRet.ParentRef_ListID)
                            sqlstmtFields = sqlstmtFields & ",ParentRef_ListID"
                            sqlstmtValues = sqlstmtValues & ",@ParentRef_ListID"
                        End If
                        If customerRet.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", customerRet.ParentRef_FullName)
                            sqlstmtFields = sqlstmtFields & ",ParentRef_FullName"
                            sqlstmtValues = sqlstmtValues & ",@ParentRef_FullName"
                        End If
                        If customerRet.Sublevel <> "" Then
                            ' Sublevel binds an Int32, so " 2 " is accepted and stored as 2.
                            .Parameters.AddWithValue("@Sublevel", Int32.Parse(customerRet.Sublevel))
                            sqlstmtFields = sqlstmtFields & ",Sublevel"
                            sqlstmtValues = sqlstmtValues & ",@Sublevel"
                        End If
                        If customerRet.CompanyName <> "" Then
                            ' The name parts from CompanyName to PrintAs are bound as raw strings,
                            ' with no trimming.
                            .Parameters.AddWithValue("@CompanyName", customerRet.CompanyName)
                            sqlstmtFields = sqlstmtFields & ",CompanyName"
                            sqlstmtValues = sqlstmtValues & ",@CompanyName"
                        End If
                        If customerRet.Salutation <> "" Then
                            .Parameters.AddWithValue("@Salutation", customerRet.Salutation)
                            sqlstmtFields = sqlstmtFields & ",Salutation"
                            sqlstmtValues = sqlstmtValues & ",@Salutation"
                        End If
                        If customerRet.FirstName <> "" Then
                            .Parameters.AddWithValue("@FirstName", customerRet.FirstName)
                            sqlstmtFields = sqlstmtFields & ",FirstName"
                            sqlstmtValues = sqlstmtValues & ",@FirstName"
                        End If
                        If customerRet.MiddleName <> "" Then
                            .Parameters.AddWithValue("@MiddleName", customerRet.MiddleName)
                            sqlstmtFields = sqlstmtFields & ",MiddleName"
                            sqlstmtValues = sqlstmtValues & ",@MiddleName"
                        End If
                        If customerRet.LastName <> "" Then
                            .Parameters.AddWithValue("@LastName", customerRet.LastName)
                            sqlstmtFields = sqlstmtFields & ",LastName"
                            sqlstmtValues = sqlstmtValues & ",@LastName"
                        End If
                        If customerRet.Suffix <> "" Then
                            .Parameters.AddWithValue("@Suffix", customerRet.Suffix)
                            sqlstmtFields = sqlstmtFields & ",Suffix"
                            sqlstmtValues = sqlstmtValues & ",@Suffix"
                        End If
                        If customerRet.PrintAs <> "" Then
                            .Parameters.AddWithValue("@PrintAs", customerRet.PrintAs)
                            sqlstmtFields = sqlstmtFields & ",PrintAs"
                            sqlstmtValues = sqlstmtValues & ",@PrintAs"
                        End If

                        If customerRet.BillAddress_Addr1 <> "" Then
                            ' With only Addr1 and City non-empty, the field list gains
                            ' ",BillAddress_Addr1,BillAddress_City" and the value list gains
                            ' ",@BillAddress_Addr1,@BillAddress_City", two entries each.
                            .Parameters.AddWithValue("@BillAddress_Addr1", customerRet.BillAddress_Addr1)
                            sqlstmtFields = sqlstmtFields & ",BillAddress_Addr1"
                            sqlstmtValues = sqlstmtValues & ",@BillAddress_Addr1"
                        End If
                        If customerRet.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", customerRet.BillAddress_Addr2)
                            sqlstmtFields = sqlstmtFields & ",BillAddress_Addr2"
                            sqlstmtValues = sqlstmtValues & ",@BillAddress_Addr2"
                        End If
                        If customerRet.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", customerRet.BillAddress_Addr3)
                            sqlstmtFields = sqlstmtFields & ",BillAddress_Addr3"
                            sqlstmtValues = sqlstmtValues & ",@BillAddress_Addr3"
                        End If
                        If customerRet.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", customerRet.BillAddress_Addr4)
                            sqlstmtFields = sqlstmtFields & ",BillAddress_Addr4"
                            sqlstmtValues = sqlstmtValues & ",@BillAddress_Addr4"
                        End If
                        If customerRet.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", customerRet.BillAddress_Addr5)
                            sqlstmtFields = sqlstmtFields & ",BillAddress_Addr5"
                            sqlstmtValues = sqlstmtValues & ",@BillAddress_Addr5"
                        End If
                        If customerRet.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", customerRet.BillAddress_City)
                            sqlstmtFields = sqlstmtFields & ",BillAddress_City"
                            sqlstmtValues = sqlstmtValues & ",@BillAddress_City"
                        End If
                        If customerRet.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", customerRet.BillAddress_State)
                            sqlstmtFields = sqlstmtFields & ",BillAddress_State"
                            sqlstmtValues = sqlstmtValues & ",@BillAddress_State"
                        End If
                        If customerRet.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", customerRet.BillAddress_PostalCode)
                            sqlstmtFields = sqlstmtFields & ",BillAddress_PostalCode"
                            sqlstmtValues = sqlstmtValues & ",@BillAddress_PostalCode"
                        End If
                        If customerRet.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", customerRet.BillAddress_Country)
                            sqlstmtFields = sqlstmtFields & ",BillAddress_Country"
                            sqlstmtValues = sqlstmtValues & ",@BillAddress_Country"
                        End If
                        If customerRet.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", customerRet.BillAddress_Note)
                            sqlstmtFields = sqlstmtFields & ",BillAddress_Note"
                            sqlstmtValues = sqlstmtValues & ",@BillAddress_Note"
                        End If

                        If customerRet.ShipAddress_Addr1 <> "" Then
                            ' The ship-to columns on the customer row are filled here from the
                            ' flat ShipAddress properties. The separate shiptoaddressret rows are
                            ' written later, in the first child pass.
                            .Parameters.AddWithValue("@ShipAddress_Addr1", customerRet.ShipAddress_Addr1)
                            sqlstmtFields = sqlstmtFields & ",ShipAddress_Addr1"
                            sqlstmtValues = sqlstmtValues & ",@ShipAddress_Addr1"
                        End If
                        If customerRet.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", customerRet.ShipAddress_Addr2)
                            sqlstmtFields = sqlstmtFields & ",ShipAddress_Addr2"
                            sqlstmtValues = sqlstmtValues & ",@ShipAddress_Addr2"
                        End If
                        If customerRet.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", customerRet.ShipAddress_Addr3)
                            sqlstmtFields = sqlstmtFields & ",ShipAddress_Addr3"
                            sqlstmtValues = sqlstmtValues & ",@ShipAddress_Addr3"
                        End If
                        If customerRet.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", customerRet.ShipAddress_Addr4)
                            sqlstmtFields = sqlstmtFields & ",ShipAddress_Addr4"
                            sqlstmtValues = sqlstmtValues & ",@ShipAddress_Addr4"
                        End If
                        If customerRet.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", customerRet.ShipAddress_Addr5)
                            sqlstmtFields = sqlstmtFields & ",ShipAddress_Addr5"
                            sqlstmtValues = sqlstmtValues & ",@ShipAddress_Addr5"
                        End If
                        If customerRet.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", customerRet.ShipAddress_City)
                            sqlstmtFields = sqlstmtFields & ",ShipAddress_City"
                            sqlstmtValues = sqlstmtValues & ",@ShipAddress_City"
                        End If
                        If customerRet.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", customerRet.ShipAddress_State)
                            sqlstmtFields = sqlstmtFields & ",ShipAddress_State"
                            sqlstmtValues = sqlstmtValues & ",@ShipAddress_State"
                        End If
                        If customerRet.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", customerRet.ShipAddress_PostalCode)
                            sqlstmtFields = sqlstmtFields & ",ShipAddress_PostalCode"
                            sqlstmtValues = sqlstmtValues & ",@ShipAddress_PostalCode"
                        End If
                        If customerRet.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", customerRet.ShipAddress_Country)
                            sqlstmtFields = sqlstmtFields & ",ShipAddress_Country"
                            sqlstmtValues = sqlstmtValues & ",@ShipAddress_Country"
                        End If
                        If customerRet.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", customerRet.ShipAddress_Note)
                            sqlstmtFields = sqlstmtFields & ",ShipAddress_Note"
                            sqlstmtValues = sqlstmtValues & ",@ShipAddress_Note"
                        End If

                        If customerRet.Phone <> "" Then
                            ' Phone, Mobile and Pager are copied as text with no format check.
                            .Parameters.AddWithValue("@Phone", customerRet.Phone)
                            sqlstmtFields = sqlstmtFields & ",Phone"
                            sqlstmtValues = sqlstmtValues & ",@Phone"
                        End If
                        If customerRet.Mobile <> "" Then
                            .Parameters.AddWithValue("@Mobile", customerRet.Mobile)
                            sqlstmtFields = sqlstmtFields & ",Mobile"
                            sqlstmtValues = sqlstmtValues & ",@Mobile"
                        End If
                        If customerRet.Pager <> "" Then
                            .Parameters.AddWithValue("@Pager", customerRet.Pager)
                            sqlstmtFields = sqlstmtFields & ",Pager"
                            sqlstmtValues = sqlstmtValues & ",@Pager"
                        End If
                        ' For strings, > "" is true for every non-empty value and false for "" or
                        ' Nothing, so this tests the same thing as <> "" does elsewhere.
                        If customerRet.AltPhone > "" Then
                            .Parameters.AddWithValue("@AltPhone", customerRet.AltPhone)
                            sqlstmtFields = sqlstmtFields & ",AltPhone"
                            sqlstmtValues = sqlstmtValues & ",@AltPhone"
                        End If
                        If customerRet.Fax <> "" Then
                            .Parameters.AddWithValue("@Fax", customerRet.Fax)
                            sqlstmtFields = sqlstmtFields & ",Fax"
                            sqlstmtValues = sqlstmtValues & ",@Fax"
                        End If
                        If customerRet.Email <> "" Then
                            .Parameters.AddWithValue("@Email", customerRet.Email)
                            sqlstmtFields = sqlstmtFields & ",Email"
                            sqlstmtValues = sqlstmtValues & ",@Email"
                        End If
                        If customerRet.Contact <> "" Then
                            .Parameters.AddWithValue("@Contact", customerRet.Contact)
                            sqlstmtFields = sqlstmtFields & ",Contact"
                            sqlstmtValues = sqlstmtValues & ",@Contact"
                        End If
                        If customerRet.AltContact <> "" Then
                            .Parameters.AddWithValue("@AltContact", customerRet.AltContact)
                            sqlstmtFields = sqlstmtFields & ",AltContact"
                            sqlstmtValues = sqlstmtValues & ",@AltContact"
                        End If

                        If customerRet.CustomerTypeRef_ListID <> "" Then
                            ' Customer type, terms and sales rep are added as ListID and FullName
                            ' text pairs, each half on its own test.
                            .Parameters.AddWithValue("@CustomerTypeRef_ListID", customerRet.CustomerTypeRef_ListID)
                            sqlstmtFields = sqlstmtFields & ",CustomerTypeRef_ListID"
                            sqlstmtValues = sqlstmtValues & ",@CustomerTypeRef_ListID"
                        End If
                        If customerRet.CustomerTypeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerTypeRef_FullName", customerRet.CustomerTypeRef_FullName)
                            sqlstmtFields = sqlstmtFields & ",CustomerTypeRef_FullName"
                            sqlstmtValues = sqlstmtValues & ",@CustomerTypeRef_FullName"
                        End If
                        If customerRet.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", customerRet.TermsRef_ListID)
                            sqlstmtFields = sqlstmtFields & ",TermsRef_ListID"
                            sqlstmtValues = sqlstmtValues & ",@TermsRef_ListID"
                        End If
                        If customerRet.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", customerRet.TermsRef_FullName)
                            sqlstmtFields = sqlstmtFields & ",TermsRef_FullName"
                            sqlstmtValues = sqlstmtValues & ",@TermsRef_FullName"
                        End If
                        If customerRet.SalesRepRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", customerRet.SalesRepRef_ListID)
                            sqlstmtFields = sqlstmtFields & ",SalesRepRef_ListID"
                            sqlstmtValues = sqlstmtValues & ",@SalesRepRef_ListID"
                        End If
                        If customerRet.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", customerRet.SalesRepRef_FullName)
                            sqlstmtFields = sqlstmtFields & ",SalesRepRef_FullName"
                            sqlstmtValues = sqlstmtValues & ",@SalesRepRef_FullName"
                        End If
                        If customerRet.Balance <> "" Then
                            ' Balance uses the same invariant-culture parse as the update, so a
                            ' customer stores the same amount whether its row is new or already
                            ' present.
                            .Parameters.AddWithValue("@Balance", Convert.ToDecimal(customerRet.Balance, Globalization.CultureInfo.InvariantCulture))
                            sqlstmtFields = sqlstmtFields & ",Balance"
                            sqlstmtValues = sqlstmtValues & ",@Balance"
                        End If
                        If customerRet.OpenBalanceDate <> "" Then
                            ' The date parse follows the current culture here as well, so insert
                            ' and update read the same text the same way on a given machine.
                            .Parameters.AddWithValue("@OpenBalanceDate", Convert.ToDateTime(customerRet.OpenBalanceDate))
                            sqlstmtFields = sqlstmtFields & ",OpenBalanceDate"
                            sqlstmtValues = sqlstmtValues & ",@OpenBalanceDate"
                        End If
                        If customerRet.TotalBalance <> "" Then
                            .Parameters.AddWithValue("@TotalBalance", Convert.ToDecimal(customerRet.TotalBalance, Globalization.CultureInfo.InvariantCulture))
                            sqlstmtFields = sqlstmtFields & ",TotalBalance"
                            sqlstmtValues = sqlstmtValues & ",@TotalBalance"
                        End If
                        If customerRet.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", customerRet.SalesTaxCodeRef_ListID)
                            sqlstmtFields = sqlstmtFields & ",SalesTaxCodeRef_ListID"
                            sqlstmtValues = sqlstmtValues & ",@SalesTaxCodeRef_ListID"
                        End If
                        If customerRet.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", customerRet.SalesTaxCodeRef_FullName)
                            sqlstmtFields = sqlstmtFields & ",SalesTaxCodeRef_FullName"
                            sqlstmtValues = sqlstmtValues & ",@SalesTaxCodeRef_FullName"
                        End If
                        If customerRet.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", customerRet.ItemSalesTaxRef_ListID)
                            sqlstmtFields = sqlstmtFields & ",ItemSalesTaxRef_ListID"
                            sqlstmtValues = sqlstmtValues & ",@ItemSalesTaxRef_ListID"
                        End If
                        If customerRet.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", customerRet.ItemSalesTaxRef_FullName)
                            sqlstmtFields = sqlstmtFields & ",ItemSalesTaxRef_FullName"
                            sqlstmtValues = sqlstmtValues & ",@ItemSalesTaxRef_FullName"
                        End If
                        If customerRet.SalesTaxCountry <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCountry", customerRet.SalesTaxCountry)
                            sqlstmtFields = sqlstmtFields & ",SalesTaxCountry"
                            sqlstmtValues = sqlstmtValues & ",@SalesTaxCountry"
                        End If
                        If customerRet.ResaleNumber <> "" Then
                            .Parameters.AddWithValue("@ResaleNumber", customerRet.ResaleNumber)
                            sqlstmtFields = sqlstmtFields & ",ResaleNumber"
                            sqlstmtValues = sqlstmtValues & ",@ResaleNumber"
                        End If
                        If customerRet.AccountNumber <> "" Then
                            .Parameters.AddWithValue("@AccountNumber", customerRet.AccountNumber)
                            sqlstmtFields = sqlstmtFields & ",AccountNumber"
                            sqlstmtValues = sqlstmtValues & ",@AccountNumber"
                        End If
                        If customerRet.CreditLimit <> "" Then
                            ' CreditLimit parses like Balance, so "1,000" becomes 1000.
                            .Parameters.AddWithValue("@CreditLimit", Convert.ToDecimal(customerRet.CreditLimit, Globalization.CultureInfo.InvariantCulture))
                            sqlstmtFields = sqlstmtFields & ",CreditLimit"
                            sqlstmtValues = sqlstmtValues & ",@CreditLimit"
                        End If
                        If customerRet.PFDPaymentMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PFDPaymentMethodRef_ListID", customerRet.PFDPaymentMethodRef_ListID)
                            sqlstmtFields = sqlstmtFields & ",PFDPaymentMethodRef_ListID"
                            sqlstmtValues = sqlstmtValues & ",@PFDPaymentMethodRef_ListID"
                        End If
                        If customerRet.PFDPaymentMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PFDPaymentMethodRef_FullName", customerRet.PFDPaymentMethodRef_FullName)
                            sqlstmtFields = sqlstmtFields & ",PFDPaymentMethodRef_FullName"
                            sqlstmtValues = sqlstmtValues & ",@PFDPaymentMethodRef_FullName"
                        End If
                        If customerRet.CreditCardNumber <> "" Then
                            ' The card number, name, address and postal code are inserted as the
                            ' given strings.
                            .Parameters.AddWithValue("@CreditCardNumber", customerRet.CreditCardNumber)
                            sqlstmtFields = sqlstmtFields & ",CreditCardNumber"
                            sqlstmtValues = sqlstmtValues & ",@CreditCardNumber"
                        End If
                        If customerRet.ExpirationMonth <> "" Then
                            ' ExpirationMonth and ExpirationYear must be whole numbers. " 12 "
                            ' becomes 12, and "12.0" throws before the insert runs.
                            .Parameters.AddWithValue("@ExpirationMonth", Int32.Parse(customerRet.ExpirationMonth))
                            sqlstmtFields = sqlstmtFields & ",ExpirationMonth"
                            sqlstmtValues = sqlstmtValues & ",@ExpirationMonth"
                        End If
                        If customerRet.ExpirationYear <> "" Then
                            .Parameters.AddWithValue("@ExpirationYear", Int32.Parse(customerRet.ExpirationYear))
                            sqlstmtFields = sqlstmtFields & ",ExpirationYear"
                            sqlstmtValues = sqlstmtValues & ",@ExpirationYear"
                        End If
                        If customerRet.NameOnCard <> "" Then
                            .Parameters.AddWithValue("@NameOnCard", customerRet.NameOnCard)
                            sqlstmtFields = sqlstmtFields & ",NameOnCard"
                            sqlstmtValues = sqlstmtValues & ",@NameOnCard"
                        End If
                        If customerRet.CreditCardAddress <> "" Then
                            .Parameters.AddWithValue("@CreditCardAddress", customerRet.CreditCardAddress)
                            sqlstmtFields = sqlstmtFields & ",CreditCardAddress"
                            sqlstmtValues = sqlstmtValues & ",@CreditCardAddress"
                        End If
                        If customerRet.CreditCardPostalCode <> "" Then
                            .Parameters.AddWithValue("@CreditCardPostalCode", customerRet.CreditCardPostalCode)
                            sqlstmtFields = sqlstmtFields & ",CreditCardPostalCode"
                            sqlstmtValues = sqlstmtValues & ",@CreditCardPostalCode"
                        End If
                        If customerRet.JobStatus <> "" Then
                            .Parameters.AddWithValue("@JobStatus", customerRet.JobStatus)
                            sqlstmtFields = sqlstmtFields & ",JobStatus"
                            sqlstmtValues = sqlstmtValues & ",@JobStatus"
                        End If
                        If customerRet.JobStartDate <> "" Then
                            ' The three job dates are parsed separately, and any one that fails
                            ' stops the whole insert for this customer.
                            .Parameters.AddWithValue("@JobStartDate", Convert.ToDateTime(customerRet.JobStartDate))
                            sqlstmtFields = sqlstmtFields & ",JobStartDate"
                            sqlstmtValues = sqlstmtValues & ",@JobStartDate"
                        End If
                        If customerRet.JobProjectedEndDate <> "" Then
                            .Parameters.AddWithValue("@JobProjectedEndDate", Convert.ToDateTime(customerRet.JobProjectedEndDate))
                            sqlstmtFields = sqlstmtFields & ",JobProjectedEndDate"
                            sqlstmtValues = sqlstmtValues & ",@JobProjectedEndDate"
                        End If
                        If customerRet.JobEndDate <> "" Then
                            .Parameters.AddWithValue("@JobEndDate", Convert.ToDateTime(customerRet.JobEndDate))
                            sqlstmtFields = sqlstmtFields & ",JobEndDate"
                            sqlstmtValues = sqlstmtValues & ",@JobEndDate"
                        End If
                        If customerRet.JobDesc <> "" Then
                            .Parameters.AddWithValue("@JobDesc", customerRet.JobDesc)
                            sqlstmtFields = sqlstmtFields & ",JobDesc"
                            sqlstmtValues = sqlstmtValues & ",@JobDesc"
                        End If
                        If customerRet.JobTypeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@JobTypeRef_ListID", customerRet.JobTypeRef_ListID)
                            sqlstmtFields = sqlstmtFields & ",JobTypeRef_ListID"
                            sqlstmtValues = sqlstmtValues & ",@JobTypeRef_ListID"
                        End If
                        If customerRet.JobTypeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@JobTypeRef_FullName", customerRet.JobTypeRef_FullName)
                            sqlstmtFields = sqlstmtFields & ",JobTypeRef_FullName"
                            sqlstmtValues = sqlstmtValues & ",@JobTypeRef_FullName"
                        End If
                        If customerRet.Notes <> "" Then
                            ' The customer-row note goes into the Notes column here. Additional
                            ' notes go to their own table in the last pass.
                            .Parameters.AddWithValue("@Notes", customerRet.Notes)
                            sqlstmtFields = sqlstmtFields & ",Notes"
                            sqlstmtValues = sqlstmtValues & ",@Notes"
                        End If
                        If customerRet.PriceLevelRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PriceLevelRef_ListID", customerRet.PriceLevelRef_ListID)
                            sqlstmtFields = sqlstmtFields & ",PriceLevelRef_ListID"
                            sqlstmtValues = sqlstmtValues & ",@PriceLevelRef_ListID"
                        End If
                        If customerRet.PriceLevelRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PriceLevelRef_FullName", customerRet.PriceLevelRef_FullName)
                            sqlstmtFields = sqlstmtFields & ",PriceLevelRef_FullName"
                            sqlstmtValues = sqlstmtValues & ",@PriceLevelRef_FullName"
                        End If

                        If customerRet.ExternalGUID <> "" Then
                            ' ExternalGUID is inserted as text without parsing.
                            .Parameters.AddWithValue("@ExternalGUID", customerRet.ExternalGUID)
                            sqlstmtFields = sqlstmtFields & ",ExternalGUID"
                            sqlstmtValues = sqlstmtValues & ",@ExternalGUID"
                        End If
                        If customerRet.TaxRegistrationNumber <> "" Then
                            .Parameters.AddWithValue("@TaxRegistrationNumber", customerRet.TaxRegistrationNumber)
                            sqlstmtFields = sqlstmtFields & ",TaxRegistrationNumber"
                            sqlstmtValues = sqlstmtValues & ",@TaxRegistrationNumber"
                        End If
                        If customerRet.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", customerRet.CurrencyRef_ListID)
                            sqlstmtFields = sqlstmtFields & ",CurrencyRef_ListID"
                            sqlstmtValues = sqlstmtValues & ",@CurrencyRef_ListID"
                        End If
                        If customerRet.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", customerRet.CurrencyRef_FullName)
                            sqlstmtFields = sqlstmtFields & ",CurrencyRef_FullName"
                            sqlstmtValues = sqlstmtValues & ",@CurrencyRef_FullName"
                        End If

                        If customerRet.DeliveryMethod <> "" Then
                            ' DeliveryMethod, JobTitle, Cc and PreferredDeliveryMethod are plain
                            ' text columns.
                            .Parameters.AddWithValue("@DeliveryMethod", customerRet.DeliveryMethod)
                            sqlstmtFields = sqlstmtFields & ",DeliveryMethod"
                            sqlstmtValues = sqlstmtValues & ",@DeliveryMethod"
                        End If
                        If customerRet.JobTitle <> "" Then
                            .Parameters.AddWithValue("@JobTitle", customerRet.JobTitle)
                            sqlstmtFields = sqlstmtFields & ",JobTitle"
                            sqlstmtValues = sqlstmtValues & ",@JobTitle"
                        End If
                        If customerRet.Cc <> "" Then
                            .Parameters.AddWithValue("@Cc", customerRet.Cc)
                            sqlstmtFields = sqlstmtFields & ",Cc"
                            sqlstmtValues = sqlstmtValues & ",@Cc"
                        End If
                        If customerRet.PreferredDeliveryMethod <> "" Then
                            .Parameters.AddWithValue("@PreferredDeliveryMethod", customerRet.PreferredDeliveryMethod)
                            sqlstmtFields = sqlstmtFields & ",PreferredDeliveryMethod"
                            sqlstmtValues = sqlstmtValues & ",@PreferredDeliveryMethod"
                        End If

                        If customerRet.CustomField1 <> "" Then
                            ' Each of the fifteen custom fields adds its own column and
                            ' placeholder only when non-empty.
                            .Parameters.AddWithValue("@CustomField1", customerRet.CustomField1)
                            sqlstmtFields = sqlstmtFields & ",CustomField1"
                            sqlstmtValues = sqlstmtValues & ",@CustomField1"
                        End If
                        If customerRet.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", customerRet.CustomField2)
                            sqlstmtFields = sqlstmtFields & ",CustomField2"
                            sqlstmtValues = sqlstmtValues & ",@CustomField2"
                        End If
                        If customerRet.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", customerRet.CustomField3)
                            sqlstmtFields = sqlstmtFields & ",CustomField3"
                            sqlstmtValues = sqlstmtValues & ",@CustomField3"
                        End If
                        If customerRet.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", customerRet.CustomField4)
                            sqlstmtFields = sqlstmtFields & ",CustomField4"
                            sqlstmtValues = sqlstmtValues & ",@CustomField4"
                        End If
                        If customerRet.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", customerRet.CustomField5)
                            sqlstmtFields = sqlstmtFields & ",CustomField5"
                            sqlstmtValues = sqlstmtValues & ",@CustomField5"
                        End If
                        If customerRet.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", customerRet.CustomField6)
                            sqlstmtFields = sqlstmtFields & ",CustomField6"
                            sqlstmtValues = sqlstmtValues & ",@CustomField6"
                        End If
                        If customerRet.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", customerRet.CustomField7)
                            sqlstmtFields = sqlstmtFields & ",CustomField7"
                            sqlstmtValues = sqlstmtValues & ",@CustomField7"
                        End If
                        If customerRet.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", customerRet.CustomField8)
                            sqlstmtFields = sqlstmtFields & ",CustomField8"
                            sqlstmtValues = sqlstmtValues & ",@CustomField8"
                        End If
                        If customerRet.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", customerRet.CustomField9)
                            sqlstmtFields = sqlstmtFields & ",CustomField9"
                            sqlstmtValues = sqlstmtValues & ",@CustomField9"
                        End If
                        If customerRet.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", customerRet.CustomField10)
                            sqlstmtFields = sqlstmtFields & ",CustomField10"
                            sqlstmtValues = sqlstmtValues & ",@CustomField10"
                        End If
                        If customerRet.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", customerRet.CustomField11)
                            sqlstmtFields = sqlstmtFields & ",CustomField11"
                            sqlstmtValues = sqlstmtValues & ",@CustomField11"
                        End If
                        If customerRet.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", customerRet.CustomField12)
                            sqlstmtFields = sqlstmtFields & ",CustomField12"
                            sqlstmtValues = sqlstmtValues & ",@CustomField12"
                        End If
                        If customerRet.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", customerRet.CustomField13)
                            sqlstmtFields = sqlstmtFields & ",CustomField13"
                            sqlstmtValues = sqlstmtValues & ",@CustomField13"
                        End If
                        If customerRet.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", customerRet.CustomField14)
                            sqlstmtFields = sqlstmtFields & ",CustomField14"
                            sqlstmtValues = sqlstmtValues & ",@CustomField14"
                        End If
                        If customerRet.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", customerRet.CustomField15)
                            sqlstmtFields = sqlstmtFields & ",CustomField15"
                            sqlstmtValues = sqlstmtValues & ",@CustomField15"
                        End If

                        ' Unlike the update, the insert never writes LSData. UserData is included
                        ' only when non-empty.
                        If customerRet.UserData <> "" Then
                            ' UserData is the last optional column, so when it is present it
                            ' closes both lists.
                            .Parameters.AddWithValue("@UserData", customerRet.UserData)
                            sqlstmtFields = sqlstmtFields & ",UserData"
                            sqlstmtValues = sqlstmtValues & ",@UserData"
                        End If

                        ' For example, with ListID, Name and Phone set, this gives "INSERT INTO
                        ' customer ( ListID,Name,Phone ) VALUES ( @ListID,@Name,@Phone )". The
                        ' field list and the value list are built in the same order, so the two
                        ' always line up.
                        InsertSQL = InsertSQL & sqlstmtFields & " ) VALUES ( " & sqlstmtValues & " )"

                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        ' The full text exists only after the join above, so CommandText is
                        ' assigned last. The parameters added inside the block are already on the
                        ' command.
                        .CommandText = InsertSQL

                    End With

                    ' A database error here, for example from a constraint the table enforces,
                    ' goes to the Catch before gRowsAdded changes.
                    commandMySQL.ExecuteNonQuery()
                    ' Incremented only after the insert succeeds.
                    gRowsAdded = gRowsAdded + 1
                End If

            Catch ex As Exception
                ' The logged text holds the ListID, the statement and the message. Because values
                ' are bound as parameters, the statement shows placeholders such as @Name rather
                ' than the customer's data. InsertSQL is whatever statement was built last.
                glog.LogEntry(gError, "Error Populating MySQL Server db. ListID:" & customerRet.ListID & ". " & InsertSQL & " " & ex.Message, gMyName, False)

                'insert in errorder table
                ' The error is passed with TableNameQB, the step name and the exception message,
                ' and the loop then continues with the next customer.
                NewError(TableNameQB, "Populating MySQL", ex.Message, "", Nothing)

            End Try
        Next
        ' When this flag is off, only the customer rows are written, and every child table is left
        ' as it is.
        If gSupportSubTablesPopulate = False Then
            ' The child passes walk the full list again. That includes customers whose own row
            ' failed in the loop above, so child rows can be written for a customer whose customer
            ' row did not change.
            Exit Sub
        End If
        'ShipToAddressRet
        For Each customerRet As Customer In _customerList
            ' Only customers with at least one ship-to address reach this block. For a customer
            ' whose list is empty, the Else below only deletes the shiptoaddressret rows already
            ' stored.
            If customerRet.shipToAddressRetList.Count > 0 Then
                ' This Try spans the transaction start, the delete, every address insert and the
                ' commit for one customer. An exception anywhere in it goes to the Catch, which
                ' rolls back and logs.
                Try
                    ' Cancellation is checked once per customer in each pass, not per child row.
                    ' Exiting here also skips every later pass.
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        ' The cancel check comes before START TRANSACTION, so leaving here never
                        ' leaves open a transaction that this pass started.
                        Exit Sub
                    End If

                    ' The existing rows for this customer's ListID are removed first, so the
                    ' inserts below replace them rather than add to them. A transaction wraps the
                    ' delete and the inserts, so a failure partway rolls them back and the stored
                    ' rows stay as they were.
                    ExecMySQLTxnText("START TRANSACTION")
                    ' The delete is keyed on the customer's ListID, while each inserted row
                    ' carries its own address's PARENT_IDKEY.
                    DeleteChildRecordFromDB("shiptoaddressret", customerRet.ListID)

                    ' The status is raised once per customer with addresses, after the delete. A
                    ' run with 40 such customers raises it 40 times.
                    RaiseEvent StatusEvent("Sending to database: ShipToAddress")

                    ' Progress restarts for each customer. A customer with 3 addresses reports
                    ' 1/3, 2/3 and 3/3.
                    Dim recordsadded As Int64 = 0
                    ' Count is an Int32, widened into Int64 here. The two counters only feed
                    ' RecordEvent.
                    Dim totalrecords As Int64 = customerRet.shipToAddressRetList.Count

                    ' Each address becomes one row, inserted in list order.
                    For Each shiptoadressret As ShipToAddressRet In customerRet.shipToAddressRetList

                        recordsadded = recordsadded + 1
                        ' RecordEvent is raised before the address is inserted, so a failure on
                        ' the second of three addresses still shows 2/3 as the last progress.
                        RaiseEvent RecordEvent(recordsadded, totalrecords)

                        sqlstmtFields = ""
                        sqlstmtValues = ""
                        ' InsertSQL is reset to the bare prefix for each address, so the Catch
                        ' logs the failing address's statement and not an earlier one.
                        InsertSQL = "INSERT INTO shiptoaddressret ( "

                        ' A new MySqlCommand for each address starts with no parameters, so only
                        ' this address's values are bound.
                        commandMySQL = New MySqlCommand

                        With commandMySQL

                            ' Name opens the column list with no leading comma, and every later
                            ' column carries one.
                            If shiptoadressret.Name <> "" Then
                                ' Name is the first candidate column, so it is the only one
                                ' appended without a leading comma.
                                .Parameters.AddWithValue("@Name", shiptoadressret.Name)
                                sqlstmtFields = sqlstmtFields & "Name"
                                sqlstmtValues = sqlstmtValues & "@Name"
                            End If
                            If shiptoadressret.Addr1 <> "" Then
                                ' Addr1 to Addr5, City, State, PostalCode, Country and Notes are
                                ' bound as plain text, each only when non-empty.
                                .Parameters.AddWithValue("@Addr1", shiptoadressret.Addr1)
                                sqlstmtFields = sqlstmtFields & ",Addr1"
                                sqlstmtValues = sqlstmtValues & ",@Addr1"
                            End If
                            If shiptoadressret.Addr2 <> "" Then
                                .Parameters.AddWithValue("@Addr2", shiptoadressret.Addr2)
                                sqlstmtFields = sqlstmtFields & ",Addr2"
                                sqlstmtValues = sqlstmtValues & ",@Addr2"
                            End If
                            If shiptoadressret.Addr3 <> "" Then
                                .Parameters.AddWithValue("@Addr3", shiptoadressret.Addr3)
                                sqlstmtFields = sqlstmtFields & ",Addr3"
                                sqlstmtValues = sqlstmtValues & ",@Addr3"
                            End If
                            If shiptoadressret.Addr4 <> "" Then
                                .Parameters.AddWithValue("@Addr4", shiptoadressret.Addr4)
                                sqlstmtFields = sqlstmtFields & ",Addr4"
                                sqlstmtValues = sqlstmtValues & ",@Addr4"
                            End If
                            If shiptoadressret.Addr5 <> "" Then
                                .Parameters.AddWithValue("@Addr5", shiptoadressret.Addr5)
                                sqlstmtFields = sqlstmtFields & ",Addr5"
                                sqlstmtValues = sqlstmtValues & ",@Addr5"
                            End If
                            If shiptoadressret.City <> "" Then
                                .Parameters.AddWithValue("@City", shiptoadressret.City)
                                sqlstmtFields = sqlstmtFields & ",City"
                                sqlstmtValues = sqlstmtValues & ",@City"
                            End If
                            If shiptoadressret.State <> "" Then
                                .Parameters.AddWithValue("@State", shiptoadressret.State)
                                sqlstmtFields = sqlstmtFields & ",State"
                                sqlstmtValues = sqlstmtValues & ",@State"
                            End If
                            If shiptoadressret.PostalCode <> "" Then
                                .Parameters.AddWithValue("@PostalCode", shiptoadressret.PostalCode)
                                sqlstmtFields = sqlstmtFields & ",PostalCode"
                                sqlstmtValues = sqlstmtValues & ",@PostalCode"
                            End If
                            If shiptoadressret.Country <> "" Then
                                .Parameters.AddWithValue("@Country", shiptoadressret.Country)
                                sqlstmtFields = sqlstmtFields & ",Country"
                                sqlstmtValues = sqlstmtValues & ",@Country"
                            End If
                            If shiptoadressret.Notes <> "" Then
                                .Parameters.AddWithValue("@Notes", shiptoadressret.Notes)
                                sqlstmtFields = sqlstmtFields & ",Notes"
                                sqlstmtValues = sqlstmtValues & ",@Notes"
                            End If
                            If shiptoadressret.DefaultShipTo <> "" Then
                                ' Convert.ToBoolean accepts only "True" or "False", in any letter
                                ' case, and other text throws and ends this customer's addresses.
                                .Parameters.AddWithValue("@DefaultShipTo", Convert.ToBoolean(shiptoadressret.DefaultShipTo))
                                ' The column receives the parsed Boolean, so "true" and "TRUE"
                                ' store the same value.
                                sqlstmtFields = sqlstmtFields & ",DefaultShipTo"
                                sqlstmtValues = sqlstmtValues & ",@DefaultShipTo"
                            End If

                            ' The parent link written is the child record's own PARENT_IDKEY.
                            ' customerRet.ListID is used only for the delete above.
                            If shiptoadressret.PARENT_IDKEY <> "" Then
                                .Parameters.AddWithValue("@PARENT_IDKEY", shiptoadressret.PARENT_IDKEY)
                                sqlstmtFields = sqlstmtFields & ",PARENT_IDKEY"
                                sqlstmtValues = sqlstmtValues & ",@PARENT_IDKEY"
                            End If
                            ' -1 marks a SeqNum that was never set, and that column is then left
                            ' out. Any other value is sent in its text form.
                            If shiptoadressret.SeqNum <> -1 Then
                                .Parameters.AddWithValue("@SeqNum", shiptoadressret.SeqNum.ToString)
                                sqlstmtFields = sqlstmtFields & ",SeqNum"
                                sqlstmtValues = sqlstmtValues & ",@SeqNum"
                            End If

                            ' For example, an address with Name, City and SeqNum 0 gives "INSERT
                            ' INTO shiptoaddressret ( Name,City,SeqNum ) VALUES (
                            ' @Name,@City,@SeqNum )".
                            sqlstmtFields = sqlstmtFields.TrimStart(","c)
                            ' TrimStart removes every leading comma. With Name empty and Addr1 and
                            ' City set, the lists start as ",Addr1,City" and ",@Addr1,@City" and
                            ' become "Addr1,City" and "@Addr1,@City". The line above trims the
                            ' field list the same way.
                            sqlstmtValues = sqlstmtValues.TrimStart(","c)
                            ' The trimmed lists are joined into "INSERT INTO shiptoaddressret (
                            ' fields ) VALUES ( values )".
                            InsertSQL = InsertSQL & sqlstmtFields & " ) VALUES ( " & sqlstmtValues & " )"

                            .Connection = oConnMySQL
                            .CommandType = CommandType.Text
                            ' The text is attached last because it differs from one address to the
                            ' next.
                            .CommandText = InsertSQL

                        End With

                        ' Child inserts change no row counters. gRowsAdded and gRowsUpdated count
                        ' customer rows only.
                        commandMySQL.ExecuteNonQuery()
                    Next
                    ' Each customer has its own transaction, so customers committed before a later
                    ' failure keep their new addresses.
                    ExecMySQLTxnText("COMMIT")

                Catch ex As Exception
                    ' One Try covers all of this customer's addresses, so the first failing insert
                    ' skips the rest of them. The next customer is still processed.
                    RollbackMySQLTxn()
                    ' InsertSQL is reset only inside the address loop. A failure in START
                    ' TRANSACTION or in the delete therefore logs the statement left over from
                    ' before.
                    glog.LogEntry(gError, "Error Populating MySQL Server db. ListID:" & customerRet.ListID & ". " & InsertSQL & " " & ex.Message, gMyName, False)

                    'insert in errorder table
                    ' Child-table failures are passed with TableNameQB too, so they are recorded
                    ' under the same name as customer-row failures.
                    NewError(TableNameQB, "Populating MySQL", ex.Message, "", Nothing)

                End Try
            Else
                ' This delete sits outside any Try and has no transaction or cancel check around
                ' it. An exception here leaves the method, skipping the remaining customers and
                ' every later pass, and the caller receives it. After a cancel is requested,
                ' customers with empty lists still have their rows deleted until the loop reaches
                ' a customer with items.
                DeleteChildRecordFromDB("shiptoaddressret", customerRet.ListID)
            End If
        Next
        'AdditionalContactRef
        For Each customerRet As Customer In _customerList
            ' The additionalcontactret table holds both customer-level extra contacts and, in the
            ' contacts pass below, each contact's own extra contacts. This pass clears and refills
            ' only the rows for the customer's ListID.
            If customerRet.additionalContactList.Count > 0 Then
                Try
                    ' As in the ship-to pass, the check sits inside the Count test, so only
                    ' customers with extra contacts to write are checked.
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Exit Sub
                    End If

                    ' Runs only when the list has items. A customer whose list is now empty has
                    ' its stored rows deleted by the Else below instead.
                    ExecMySQLTxnText("START TRANSACTION")
                    ' The delete is keyed on the customer's ListID. Rows written later for each
                    ' contact's own extra contacts use the contact's ListID, so this delete does
                    ' not remove them.
                    DeleteChildRecordFromDB("additionalcontactret", customerRet.ListID)

                    ' This status is raised after the delete, once per customer with extra
                    ' contacts.
                    RaiseEvent StatusEvent("Sending to database: AdditionalContactRef")

                    ' Progress counts only this customer's extra contacts and starts again at 1
                    ' for the next customer.
                    Dim recordsadded As Int64 = 0
                    ' The total is this customer's list size, so a customer with 2 extra contacts
                    ' reports 1/2 and then 2/2.
                    Dim totalrecords As Int64 = customerRet.additionalContactList.Count

                    ' Extra contacts are inserted in list order, one statement each.
                    For Each additionalContactret As AdditionalContact In customerRet.additionalContactList

                        recordsadded = recordsadded + 1
                        RaiseEvent RecordEvent(recordsadded, totalrecords)

                        sqlstmtFields = ""
                        sqlstmtValues = ""
                        InsertSQL = "INSERT INTO additionalcontactret ( "

                        commandMySQL = New MySqlCommand

                        With commandMySQL
                            .Parameters.Clear()

                            ' ContactName opens the column list with no leading comma.
                            If additionalContactret.ContactName <> "" Then
                                ' ContactName is the first candidate column, so when present it
                                ' opens both lists.
                                .Parameters.AddWithValue("@ContactName", additionalContactret.ContactName)
                                sqlstmtFields = sqlstmtFields & "ContactName"
                                sqlstmtValues = sqlstmtValues & "@ContactName"
                            End If

                            If additionalContactret.ContactValue <> "" Then
                                ' ContactValue is stored as the given text, with no check on its
                                ' format.
                                .Parameters.AddWithValue("@ContactValue", additionalContactret.ContactValue)
                                sqlstmtFields = sqlstmtFields & ",ContactValue"
                                sqlstmtValues = sqlstmtValues & ",@ContactValue"
                            End If

                            If additionalContactret.PARENT_IDKEY <> "" Then
                                ' PARENT_IDKEY comes from the extra-contact record itself, not
                                ' from customerRet.ListID.
                                .Parameters.AddWithValue("@PARENT_IDKEY", additionalContactret.PARENT_IDKEY)
                                sqlstmtFields = sqlstmtFields & ",PARENT_IDKEY"
                                sqlstmtValues = sqlstmtValues & ",@PARENT_IDKEY"
                            End If
                            ' -1 means SeqNum was never set, and the column is then omitted.
                            If additionalContactret.SeqNum <> -1 Then
                                ' The SeqNum is sent as a string parameter, so 3 is bound as "3".
                                .Parameters.AddWithValue("@SeqNum", additionalContactret.SeqNum.ToString)
                                sqlstmtFields = sqlstmtFields & ",SeqNum"
                                sqlstmtValues = sqlstmtValues & ",@SeqNum"
                            End If

                            ' For example, a contact with a name, a value and SeqNum 2 gives
                            ' "INSERT INTO additionalcontactret ( ContactName,ContactValue,SeqNum
                            ' ) VALUES ( @ContactName,@ContactValue,@SeqNum )", with PARENT_IDKEY
                            ' added when it is set.
                            InsertSQL = InsertSQL & sqlstmtFields & " ) VALUES ( " & sqlstmtValues & " )"

                            .Connection = oConnMySQL
                            .CommandType = CommandType.Text
                            ' The statement text is attached after it is fully built.
                            .CommandText = InsertSQL

                        End With

                        ' Each extra contact is its own statement inside the customer's
                        ' transaction.
                        commandMySQL.ExecuteNonQuery()

                    Next
                    ' The commit comes after the last extra contact, so the customer's rows change
                    ' together or not at all.
                    ExecMySQLTxnText("COMMIT")

                Catch ex As Exception
                    ' A failure skips this customer's remaining extra contacts but not the later
                    ' passes.
                    RollbackMySQLTxn()
                    ' The log names the customer's ListID, even though the failing row may be any
                    ' of its extra contacts.
                    glog.LogEntry(gError, "Error Populating MySQL Server db. ListID:" & customerRet.ListID & ". " & InsertSQL & " " & ex.Message, gMyName, False)

                    'insert in errorder table
                    NewError(TableNameQB, "Populating MySQL", ex.Message, "", Nothing)

                End Try
            Else
                ' As in the ship-to pass, this delete runs outside the Try, so an exception from
                ' it ends the whole method.
                DeleteChildRecordFromDB("additionalcontactret", customerRet.ListID)
            End If
        Next
        'ContactsRet & AdditionalRef
        For Each customerRet As Customer In _customerList
            ' Each contact is written to contactsret, and then its own extra contacts are
            ' rewritten in additionalcontactret, keyed by the contact's ListID rather than the
            ' customer's.
            If customerRet.contactsRetList.Count > 0 Then
                Try
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        ' The check comes before START TRANSACTION, so a cancel here leaves no
                        ' open transaction from this pass.
                        Exit Sub
                    End If

                    ' Clears the stored contacts for the customer's ListID. The extra contacts of
                    ' each contact are cleared one by one inside the loop below.
                    ExecMySQLTxnText("START TRANSACTION")
                    ' The contactsret delete is keyed on the customer's ListID, while each
                    ' contact's extra contacts are removed by the contact's ListID inside the
                    ' loop.
                    DeleteChildRecordFromDB("contactsret", customerRet.ListID)

                    RaiseEvent StatusEvent("Sending to database: ContactsRet")

                    ' Progress counts contacts only. The nested extra-contact rows raise no
                    ' RecordEvent.
                    Dim recordsadded As Int64 = 0
                    ' The total counts contacts only. A customer with 2 contacts and 5 extra
                    ' contacts reports 1/2 and 2/2.
                    Dim totalrecords As Int64 = customerRet.contactsRetList.Count

                    ' For each contact, its row is inserted, its stored extra contacts are
                    ' deleted, and then its current extra contacts are inserted.
                    For Each contactRet As ContactsRet In customerRet.contactsRetList

                        recordsadded = recordsadded + 1
                        ' Progress is raised before the contact's insert, so the last value shown
                        ' marks the contact in progress when a failure happens.
                        RaiseEvent RecordEvent(recordsadded, totalrecords)

                        sqlstmtFields = ""
                        sqlstmtValues = ""
                        InsertSQL = "INSERT INTO contactsret ( "

                        commandMySQL = New MySqlCommand

                        With commandMySQL

                            ' ListID opens the column list with no leading comma.
                            If contactRet.ListID <> "" Then
                                ' The contact's ListID is later the key for deleting its extra
                                ' contacts. When it is empty, the column is left out of this
                                ' insert.
                                .Parameters.AddWithValue("@ListID", contactRet.ListID)
                                sqlstmtFields = sqlstmtFields & "ListID"
                                sqlstmtValues = sqlstmtValues & "@ListID"
                            End If
                            If contactRet.TimeCreated <> "" Then
                                ' Convert.ToDateTime follows the current culture, and unreadable
                                ' text throws and ends this customer's contacts.
                                .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(contactRet.TimeCreated))
                                sqlstmtFields = sqlstmtFields & ",TimeCreated"
                                sqlstmtValues = sqlstmtValues & ",@TimeCreated"
                            End If
                            If contactRet.TimeModified <> "" Then
                                ' TimeModified uses the same culture-dependent parse as
                                ' TimeCreated.
                                .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(contactRet.TimeModified))
                                sqlstmtFields = sqlstmtFields & ",TimeModified"
                                sqlstmtValues = sqlstmtValues & ",@TimeModified"
                            End If
                            If contactRet.EditSequence <> "" Then
                                ' EditSequence is copied as text with no conversion.
                                .Parameters.AddWithValue("@EditSequence", contactRet.EditSequence)
                                sqlstmtFields = sqlstmtFields & ",EditSequence"
                                sqlstmtValues = sqlstmtValues & ",@EditSequence"
                            End If
                            If contactRet.Contact <> "" Then
                                ' The Contact column is stored as given, separately from the name
                                ' parts that follow.
                                .Parameters.AddWithValue("@Contact", contactRet.Contact)
                                sqlstmtFields = sqlstmtFields & ",Contact"
                                sqlstmtValues = sqlstmtValues & ",@Contact"
                            End If
                            If contactRet.Salutation <> "" Then
                                .Parameters.AddWithValue("@Salutation", contactRet.Salutation)
                                sqlstmtFields = sqlstmtFields & ",Salutation"
                                sqlstmtValues = sqlstmtValues & ",@Salutation"
                            End If
                            If contactRet.FirstName <> "" Then
                                ' The name parts are bound as raw strings, each only when
                                ' non-empty.
                                .Parameters.AddWithValue("@FirstName", contactRet.FirstName)
                                sqlstmtFields = sqlstmtFields & ",FirstName"
                                sqlstmtValues = sqlstmtValues & ",@FirstName"
                            End If
                            If contactRet.MiddleName <> "" Then
                                .Parameters.AddWithValue("@MiddleName", contactRet.MiddleName)
                                sqlstmtFields = sqlstmtFields & ",MiddleName"
                                sqlstmtValues = sqlstmtValues & ",@MiddleName"
                            End If
                            If contactRet.LastName <> "" Then
                                .Parameters.AddWithValue("@LastName", contactRet.LastName)
                                sqlstmtFields = sqlstmtFields & ",LastName"
                                sqlstmtValues = sqlstmtValues & ",@LastName"
                            End If
                            If contactRet.JobTitle <> "" Then
                                ' JobTitle is plain text.
                                .Parameters.AddWithValue("@JobTitle", contactRet.JobTitle)
                                sqlstmtFields = sqlstmtFields & ",JobTitle"
                                sqlstmtValues = sqlstmtValues & ",@JobTitle"
                            End If

                            If contactRet.PARENT_IDKEY <> "" Then
                                ' PARENT_IDKEY comes from the contact record, so the stored link
                                ' is whatever the contact carries.
                                .Parameters.AddWithValue("@PARENT_IDKEY", contactRet.PARENT_IDKEY)
                                sqlstmtFields = sqlstmtFields & ",PARENT_IDKEY"
                                sqlstmtValues = sqlstmtValues & ",@PARENT_IDKEY"
                            End If
                            ' -1 means SeqNum was never set, and the column is then omitted.
                            If contactRet.SeqNum <> -1 Then
                                ' As in the other passes, the sequence number is bound as its text
                                ' form.
                                .Parameters.AddWithValue("@SeqNum", contactRet.SeqNum.ToString)
                                sqlstmtFields = sqlstmtFields & ",SeqNum"
                                sqlstmtValues = sqlstmtValues & ",@SeqNum"
                            End If


                            ' For example, a contact with ListID, FirstName and LastName set gives
                            ' "INSERT INTO contactsret ( ListID,FirstName,LastName ) VALUES (
                            ' @ListID,@FirstName,@LastName )".
                            InsertSQL = InsertSQL & sqlstmtFields & " ) VALUES ( " & sqlstmtValues & " )"

                            .Connection = oConnMySQL
                            .CommandType = CommandType.Text
                            ' The text is attached last because it differs for each contact.
                            .CommandText = InsertSQL

                        End With

                        ' The contact row is inserted before its extra contacts, and those rows
                        ' carry their own PARENT_IDKEY.
                        commandMySQL.ExecuteNonQuery()

                        'delete additionalcontacts of this contact
                        DeleteChildRecordFromDB("additionalcontactret", contactRet.ListID)

                        ' The delete above runs for every contact, even one with no extra
                        ' contacts, so that contact's stored extra contacts are always cleared.
                        ' The outer passes also delete whether or not the list has items.
                        For Each additionalContactret As AdditionalContact In contactRet.additionalContactList
                            ' The lists are reset for each extra contact, because they still hold
                            ' the contact's columns from the statement just run.
                            sqlstmtFields = ""
                            sqlstmtValues = ""
                            InsertSQL = "INSERT INTO additionalcontactret ( "

                            ' A new command keeps the contact's parameters, such as @ListID, off
                            ' the extra-contact insert.
                            commandMySQL = New MySqlCommand

                            With commandMySQL

                                ' ContactName opens the column list with no leading comma, as in
                                ' the customer-level pass.
                                If additionalContactret.ContactName <> "" Then
                                    ' The column order matches the customer-level extra-contact
                                    ' pass, so both kinds of row are built the same way.
                                    .Parameters.AddWithValue("@ContactName", additionalContactret.ContactName)
                                    sqlstmtFields = sqlstmtFields & "ContactName"
                                    sqlstmtValues = sqlstmtValues & "@ContactName"
                                End If

                                If additionalContactret.ContactValue <> "" Then
                                    ' ContactValue is bound as plain text.
                                    .Parameters.AddWithValue("@ContactValue", additionalContactret.ContactValue)
                                    sqlstmtFields = sqlstmtFields & ",ContactValue"
                                    sqlstmtValues = sqlstmtValues & ",@ContactValue"
                                End If
                                If additionalContactret.PARENT_IDKEY <> "" Then
                                    ' This PARENT_IDKEY is the one on the nested record, which is
                                    ' what links the row to its contact.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", additionalContactret.PARENT_IDKEY)
                                    sqlstmtFields = sqlstmtFields & ",PARENT_IDKEY"
                                    sqlstmtValues = sqlstmtValues & ",@PARENT_IDKEY"
                                End If
                                ' -1 means SeqNum was never set, and the column is then omitted.
                                If additionalContactret.SeqNum <> -1 Then
                                    ' The sequence number is bound as text, as in the other
                                    ' passes.
                                    .Parameters.AddWithValue("@SeqNum", additionalContactret.SeqNum.ToString)
                                    sqlstmtFields = sqlstmtFields & ",SeqNum"
                                    sqlstmtValues = sqlstmtValues & ",@SeqNum"
                                End If

                                ' The same join as the customer-level pass gives "INSERT INTO
                                ' additionalcontactret ( ContactName,ContactValue ) VALUES (
                                ' @ContactName,@ContactValue )" when only those two are set.
                                InsertSQL = InsertSQL & sqlstmtFields & " ) VALUES ( " & sqlstmtValues & " )"

                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                ' The text is attached last, once the column list is complete.
                                .CommandText = InsertSQL

                            End With

                            ' Each extra contact is a separate statement; if a later one fails,
                            ' the customer's transaction rolls back the rows already inserted.
                            commandMySQL.ExecuteNonQuery()

                        Next

                    Next
                    ' One commit covers every contact of this customer and all of their extra
                    ' contacts.
                    ExecMySQLTxnText("COMMIT")

                Catch ex As Exception
                    ' One Try covers every contact and its extra contacts, so a failure anywhere
                    ' skips the rest of this customer's contacts.
                    RollbackMySQLTxn()
                    ' When the failure is in a nested extra contact, InsertSQL holds that extra
                    ' contact's statement, not the contact's.
                    glog.LogEntry(gError, "Error Populating MySQL Server db. ListID:" & customerRet.ListID & ". " & InsertSQL & " " & ex.Message, gMyName, False)

                    'insert in errorder table
                    NewError(TableNameQB, "Populating MySQL", ex.Message, "", Nothing)

                End Try
            Else
                ' The delete is keyed on the customer's ListID, so any extra contacts stored under
                ' its old contacts' ListIDs are not removed here. It also runs outside the Try.
                DeleteChildRecordFromDB("contactsret", customerRet.ListID)
            End If
        Next
        'AdditionalNotesRet
        For Each customerRet As Customer In _customerList
            ' Notes are rewritten only for customers with at least one note, and a customer with
            ' none only has its stored rows deleted.
            If customerRet.additionalNotesRetList.Count > 0 Then
                Try
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        ' The check comes before START TRANSACTION, so a cancel here leaves
                        ' nothing open from this pass.
                        Exit Sub
                    End If

                    ' Runs before the inserts in one transaction with them, so a failing note
                    ' rolls back the delete and the notes inserted before it.
                    ExecMySQLTxnText("START TRANSACTION")
                    ' The delete is keyed on the customer's ListID, while each inserted note
                    ' carries its own PARENT_IDKEY.
                    DeleteChildRecordFromDB("additionalnotesret", customerRet.ListID)

                    ' The status is raised once per customer with notes, after the delete.
                    RaiseEvent StatusEvent("Sending to database: AdditionalNotesRet")

                    Dim recordsadded As Int64 = 0
                    ' Progress starts again at 1 for each customer's notes.
                    Dim totalrecords As Int64 = customerRet.additionalNotesRetList.Count

                    ' Notes are inserted in list order, one statement each.
                    For Each notesRet As AdditionalNotesRet In customerRet.additionalNotesRetList

                        recordsadded = recordsadded + 1
                        RaiseEvent RecordEvent(recordsadded, totalrecords)

                        sqlstmtFields = ""
                        sqlstmtValues = ""
                        InsertSQL = "INSERT INTO additionalnotesret ( "

                        commandMySQL = New MySqlCommand

                        With commandMySQL
                            .Parameters.Clear()

                            If notesRet.NoteID <> "" Then
                                ' NoteID is stored as an Int32. "12" becomes 12, while "12.5",
                                ' other non-numeric text, or values above 2147483647 throw and end
                                ' this customer's notes.
                                .Parameters.AddWithValue("@NoteID", Int32.Parse(notesRet.NoteID))
                                ' When NoteID is present it opens both lists, and every later
                                ' column carries a leading comma.
                                sqlstmtFields = sqlstmtFields & "NoteID"
                                sqlstmtValues = sqlstmtValues & "@NoteID"
                            End If

                            If notesRet.DateNote <> "" Then
                                ' Convert.ToDateTime uses the current culture's date format.
                                .Parameters.AddWithValue("@DateNote", Convert.ToDateTime(notesRet.DateNote))
                                sqlstmtFields = sqlstmtFields & ",DateNote"
                                ' Text with a time zone offset is converted to the machine's local
                                ' time before it is stored.
                                sqlstmtValues = sqlstmtValues & ",@DateNote"
                            End If
                            If notesRet.Notes <> "" Then
                                ' The note text is bound as a string, so line breaks and quotes
                                ' are stored as given.
                                .Parameters.AddWithValue("@Notes", notesRet.Notes)
                                sqlstmtFields = sqlstmtFields & ",Notes"
                                sqlstmtValues = sqlstmtValues & ",@Notes"
                            End If
                            If notesRet.PARENT_IDKEY <> "" Then
                                ' PARENT_IDKEY comes from the note record itself.
                                .Parameters.AddWithValue("@PARENT_IDKEY", notesRet.PARENT_IDKEY)
                                sqlstmtFields = sqlstmtFields & ",PARENT_IDKEY"
                                sqlstmtValues = sqlstmtValues & ",@PARENT_IDKEY"
                            End If
                            ' -1 means SeqNum was never set, and the column is then omitted.
                            If notesRet.SeqNum <> -1 Then
                                ' The sequence number is sent as text, so 0 is bound as "0".
                                .Parameters.AddWithValue("@SeqNum", notesRet.SeqNum.ToString)
                                sqlstmtFields = sqlstmtFields & ",SeqNum"
                                sqlstmtValues = sqlstmtValues & ",@SeqNum"
                            End If

                            ' For example, a note with NoteID, Notes and PARENT_IDKEY set gives
                            ' "INSERT INTO additionalnotesret ( NoteID,Notes,PARENT_IDKEY ) VALUES
                            ' ( @NoteID,@Notes,@PARENT_IDKEY )".
                            InsertSQL = InsertSQL & sqlstmtFields & " ) VALUES ( " & sqlstmtValues & " )"

                            .Connection = oConnMySQL
                            .CommandType = CommandType.Text
                            ' The text is attached once it is fully joined.
                            .CommandText = InsertSQL

                        End With

                        ' A failure here rolls back this customer's notes, and the next customer
                        ' starts its own transaction.
                        commandMySQL.ExecuteNonQuery()

                    Next
                    ' This commit ends the last pass, so after it every customer with notes has
                    ' its note rows replaced.
                    ExecMySQLTxnText("COMMIT")

                Catch ex As Exception
                    ' A failure skips this customer's remaining notes, and the loop continues with
                    ' the next customer.
                    RollbackMySQLTxn()
                    ' The log holds the customer's ListID and the statement of the failing note.
                    glog.LogEntry(gError, "Error Populating MySQL Server db. ListID:" & customerRet.ListID & ". " & InsertSQL & " " & ex.Message, gMyName, False)

                    'insert in errorder table
                    NewError(TableNameQB, "Populating MySQL", ex.Message, "", Nothing)

                End Try
            Else
                ' This is the last work in the method. Like the other Else deletes, it runs
                ' outside any Try, so an exception from it goes to the caller.
                DeleteChildRecordFromDB("additionalnotesret", customerRet.ListID)
            End If
        Next
    End Sub
#End Region

End Class
