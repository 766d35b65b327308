Imports System.Data.OleDb
Imports Enumerations
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Imports System.Net.Mail

Partial Public Class Customers
    ''' <summary>
    ''' Writes each customer to the Access customer table, keyed by ListID. A customer is updated
    ''' when the lookup finds a row and inserted otherwise. If sub-table support is on, the child
    ''' tables are written afterwards in four separate passes. oConnAccess must already be open.
    ''' Errors caught inside the Try blocks are logged and reported through NewError, not rethrown.
    ''' </summary>
    Private Sub AccessPopulate(ByVal _customerList As List(Of Customer))
        ' sqlstring holds only the existence-check query. It gets the same text for every customer
        ' that reaches the lookup, and no insert or update reads it.
        Dim sqlstring As String = ""
        ' sqlCmd is shared by the main loop and all four sub-table passes, and every Catch logs
        ' its current contents. If a conversion throws while an update is being built, it holds
        ' the partly built SET list. For an insert it holds only the "INSERT INTO ... ( " prefix,
        ' because the columns collect in sqlcmd1 and sqlcmd2 until the final concatenation.
        Dim sqlCmd As String = ""
        ' sqlcmd1 and sqlcmd2 hold the column list and the placeholder list of whichever insert is
        ' being built. Every insert in every pass clears both before it starts, so their contents
        ' never carry from one statement into the next.
        Dim sqlcmd1 As String = ""
        Dim sqlcmd2 As String = ""
        ' ExecuteScalar returns Object, so the count is held untyped and compared with 0 below.
        Dim recCount As Object = 0

        ' Each customer is processed inside its own Try. A conversion or database error is logged
        ' and the loop continues with the next customer.
        For Each f_Customer As Customer In _customerList
            ' StatusEvent and RecordEvent are raised inside this Try. An exception thrown by a
            ' handler of either event is therefore caught and logged the same way as a database
            ' error, and the loop moves on to the next customer.
            Try
                ' The status text is raised once per customer, before the cancel check.
                RaiseEvent StatusEvent("Sending to database: Customer")

                ' Cancel is checked once per customer, before any write for it. Exit Sub leaves
                ' the method at once. Customers already written stay written, and none of the
                ' sub-table passes run for any customer.
                If gCancel = True Then
                    ' This method only reads gCancel and never resets it, so the flag is still set
                    ' when the method returns.
                    RaiseEvent CancelEvent()
                    ' Exit Sub is not an exception, so the Catch does not run and no log entry or
                    ' NewError call is made for a cancel.
                    Exit Sub
                End If

                ' The counter is raised before the database work. A customer whose statement then
                ' fails is still counted as sent. The second argument of RecordEvent is passed
                ' through unchanged.
                gRecordSent += 1
                ' gRecordSent is not reset in this method, so counting continues from its value at
                ' entry. gtotalRecord is read but never changed here. For example, entering with
                ' gRecordSent at 0 and three customers reports 1, 2 and 3 in turn, unless a cancel
                ' stops the loop first.
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' Visual Basic's Or evaluates both operands. The existence lookup runs only when
                ' this condition is true.
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    ' recCount is assigned only inside this block. When the condition is false,
                    ' the comparison below sees the value left from before. That value is 0 if no
                    ' lookup has run yet in this call, and otherwise the count returned for the
                    ' most recent customer that was looked up.
                    sqlstring = "SELECT COUNT(*) FROM customer WHERE ListID = @ListID"
                    ' commandAccess is a field, not a local. Every statement in this method
                    ' assigns a new OleDbCommand to it, so only the command currently being built
                    ' or run is reachable through it.
                    commandAccess = New OleDbCommand(sqlstring, oConnAccess)
                    ' If(..., "") turns a Nothing ListID into an empty string, so the parameter
                    ' value is never Nothing. The name "@ListID" is only a label for OLE DB. The
                    ' value binds to the single ? position by order.
                    commandAccess.Parameters.AddWithValue("@ListID", If(f_Customer.ListID, ""))
                    ' ExecuteScalar needs oConnAccess to be open when it is called. It returns the
                    ' COUNT(*) result boxed as an Object.
                    recCount = commandAccess.ExecuteScalar()
                    ' The lookup command is disposed as soon as its one value has been read. The
                    ' update or insert branch then reassigns the variable before using it again.
                    commandAccess.Dispose()
                End If

                ' recCount is an Object, so this comparison compiles only with Option Strict Off
                ' and is resolved at run time. Any count of 1 or more takes the update branch. The
                ' WHERE clause then updates every row carrying that ListID.
                If recCount > 0 Then
                    ' OLE DB ignores parameter names and binds purely by position. The order of
                    ' the AddWithValue calls below must therefore match the order of the
                    ' placeholders in the SET text, followed by the WHERE placeholder. A block
                    ' that adds its parameter without appending its placeholder, or the reverse,
                    ' shifts every later value into the wrong column.
                    sqlCmd = "UPDATE customer Set "
                    ' The command starts empty. Each block below adds its parameter to the
                    ' collection and its SET item to sqlCmd, so the collection and the text grow
                    ' together, block by block.
                    commandAccess = New OleDbCommand
                    With commandAccess
                        ' TimeCreated is the only SET item appended without a leading comma, so it
                        ' has to stay the first block. Every later block starts with a comma and
                        ' assumes something came before it. Convert.ToDateTime parses with the
                        ' current culture and throws FormatException on text it cannot read. The
                        ' Catch below handles that for this customer.
                        If f_Customer.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(f_Customer.TimeCreated))
                            ' When this block runs, sqlCmd becomes "UPDATE customer Set
                            ' TimeCreated=@TimeCreated". When it is skipped, the next filled block
                            ' leaves a comma straight after "Set", and the Replace after the
                            ' LSData item removes it.
                            sqlCmd += "TimeCreated=@TimeCreated"
                        End If

                        ' Every block below follows the same rule. In Visual Basic, a Nothing
                        ' string compares equal to "", so both an empty and a Nothing value skip
                        ' the block. The column is then left out of the SET list and keeps its
                        ' stored value rather than being blanked.
                        If f_Customer.TimeModified <> "" Then
                            ' Every conversion runs while the statement is still being built. A
                            ' throw here comes before ExecuteNonQuery, so none of this customer's
                            ' columns are written, not even those whose parameters were already
                            ' added.
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(f_Customer.TimeModified))
                            sqlCmd += ",TimeModified=@TimeModified"
                        End If

                        If f_Customer.EditSequence <> "" Then
                            ' EditSequence is passed through as text with no conversion.
                            ' AddWithValue infers the parameter's OLE DB type from the .NET type
                            ' of the value, which here is String.
                            .Parameters.AddWithValue("@EditSequence", f_Customer.EditSequence)
                            sqlCmd += ",EditSequence=@EditSequence"
                        End If

                        ' Name and FullName are tested independently. A customer that carries only
                        ' one of them updates only that column, and the other keeps its stored
                        ' value.
                        If f_Customer.Name <> "" Then
                            .Parameters.AddWithValue("@Name", f_Customer.Name)
                            sqlCmd += ",Name=@Name"
                        End If

                        If f_Customer.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", f_Customer.FullName)
                            sqlCmd += ",FullName=@FullName"
                        End If

                        ' Convert.ToBoolean accepts only "True" or "False", in any letter case and
                        ' with surrounding whitespace. Text such as "1" or "Y" throws
                        ' FormatException, which ends this customer's write in the Catch.
                        If f_Customer.IsActive <> "" Then
                            ' The parameter holds a Boolean, not the original text, so the column
                            ' receives a true or false value.
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(f_Customer.IsActive))
                            sqlCmd += ",IsActive=@IsActive"
                        End If

                        ' Each reference is stored as two columns, a ListID and a FullName, in
                        ' adjacent blocks. They are tested separately, so one half of a reference
                        ' can be updated while the other half keeps its stored value.
                        If f_Customer.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", f_Customer.ClassRef_ListID)
                            sqlCmd += ",ClassRef_ListID=@ClassRef_ListID"
                        End If

                        If f_Customer.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", f_Customer.ClassRef_FullName)
                            sqlCmd += ",ClassRef_FullName=@ClassRef_FullName"
                        End If

                        ' The parent reference is written as plain text. This method does not
                        ' check that a customer row with that ListID exists.
                        If f_Customer.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", f_Customer.ParentRef_ListID)
                            sqlCmd += ",ParentRef_ListID=@ParentRef_ListID"
                        End If

                        If f_Customer.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", f_Customer.ParentRef_FullName)
                            sqlCmd += ",ParentRef_FullName=@ParentRef_FullName"
                        End If

                        ' Integer.Parse accepts whole numbers only. For example, "2" gives 2,
                        ' while "2.0" throws FormatException and a value beyond the Int32 range
                        ' throws OverflowException.
                        If f_Customer.Sublevel <> "" Then
                            .Parameters.AddWithValue("@Sublevel", Integer.Parse(f_Customer.Sublevel))
                            sqlCmd += ",Sublevel=@Sublevel"
                        End If

                        ' From CompanyName through PrintAs, each name part is copied as received,
                        ' with no trimming, so leading and trailing spaces reach the database
                        ' unchanged.
                        If f_Customer.CompanyName <> "" Then
                            .Parameters.AddWithValue("@CompanyName", f_Customer.CompanyName)
                            sqlCmd += ",CompanyName=@CompanyName"
                        End If

                        If f_Customer.Salutation <> "" Then
                            .Parameters.AddWithValue("@Salutation", f_Customer.Salutation)
                            sqlCmd += ",Salutation=@Salutation"
                        End If

                        If f_Customer.FirstName <> "" Then
                            .Parameters.AddWithValue("@FirstName", f_Customer.FirstName)
                            sqlCmd += ",FirstName=@FirstName"
                        End If

                        If f_Customer.MiddleName <> "" Then
                            .Parameters.AddWithValue("@MiddleName", f_Customer.MiddleName)
                            sqlCmd += ",MiddleName=@MiddleName"
                        End If

                        If f_Customer.LastName <> "" Then
                            .Parameters.AddWithValue("@LastName", f_Customer.LastName)
                            sqlCmd += ",LastName=@LastName"
                        End If

                        If f_Customer.Suffix <> "" Then
                            .Parameters.AddWithValue("@Suffix", f_Customer.Suffix)
                            sqlCmd += ",Suffix=@Suffix"
                        End If

                        If f_Customer.PrintAs <> "" Then
                            .Parameters.AddWithValue("@PrintAs", f_Customer.PrintAs)
                            sqlCmd += ",PrintAs=@PrintAs"
                        End If

                        ' The five bill address lines are tested one by one. For example, a
                        ' customer with Addr1 and Addr3 filled and Addr2 empty updates Addr1 and
                        ' Addr3, and Addr2 keeps whatever the row already held.
                        If f_Customer.BillAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr1", f_Customer.BillAddress_Addr1)
                            sqlCmd += ",BillAddress_Addr1=@BillAddress_Addr1"
                        End If

                        If f_Customer.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", f_Customer.BillAddress_Addr2)
                            sqlCmd += ",BillAddress_Addr2=@BillAddress_Addr2"
                        End If

                        If f_Customer.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", f_Customer.BillAddress_Addr3)
                            sqlCmd += ",BillAddress_Addr3=@BillAddress_Addr3"
                        End If

                        If f_Customer.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", f_Customer.BillAddress_Addr4)
                            sqlCmd += ",BillAddress_Addr4=@BillAddress_Addr4"
                        End If

                        If f_Customer.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", f_Customer.BillAddress_Addr5)
                            sqlCmd += ",BillAddress_Addr5=@BillAddress_Addr5"
                        End If

                        If f_Customer.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", f_Customer.BillAddress_City)
                            sqlCmd += ",BillAddress_City=@BillAddress_City"
                        End If

                        If f_Customer.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", f_Customer.BillAddress_State)
                            sqlCmd += ",BillAddress_State=@BillAddress_State"
                        End If

                        ' The postal code is never converted to a number, so text such as "02134"
                        ' keeps its leading zero.
                        If f_Customer.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", f_Customer.BillAddress_PostalCode)
                            sqlCmd += ",BillAddress_PostalCode=@BillAddress_PostalCode"
                        End If

                        If f_Customer.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", f_Customer.BillAddress_Country)
                            sqlCmd += ",BillAddress_Country=@BillAddress_Country"
                        End If

                        If f_Customer.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", f_Customer.BillAddress_Note)
                            sqlCmd += ",BillAddress_Note=@BillAddress_Note"
                        End If

                        ' The ship-to blocks mirror the bill-to blocks column for column. Their
                        ' relative order among other blocks does not matter for binding, because
                        ' each block adds its parameter and its SET item together. The order
                        ' matters only within a block.
                        If f_Customer.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", f_Customer.ShipAddress_Addr1)
                            sqlCmd += ",ShipAddress_Addr1=@ShipAddress_Addr1"
                        End If

                        If f_Customer.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", f_Customer.ShipAddress_Addr2)
                            sqlCmd += ",ShipAddress_Addr2=@ShipAddress_Addr2"
                        End If

                        If f_Customer.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", f_Customer.ShipAddress_Addr3)
                            sqlCmd += ",ShipAddress_Addr3=@ShipAddress_Addr3"
                        End If

                        If f_Customer.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", f_Customer.ShipAddress_Addr4)
                            sqlCmd += ",ShipAddress_Addr4=@ShipAddress_Addr4"
                        End If

                        If f_Customer.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", f_Customer.ShipAddress_Addr5)
                            sqlCmd += ",ShipAddress_Addr5=@ShipAddress_Addr5"
                        End If

                        If f_Customer.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", f_Customer.ShipAddress_City)
                            sqlCmd += ",ShipAddress_City=@ShipAddress_City"
                        End If

                        If f_Customer.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", f_Customer.ShipAddress_State)
                            sqlCmd += ",ShipAddress_State=@ShipAddress_State"
                        End If

                        If f_Customer.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", f_Customer.ShipAddress_PostalCode)
                            sqlCmd += ",ShipAddress_PostalCode=@ShipAddress_PostalCode"
                        End If

                        If f_Customer.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", f_Customer.ShipAddress_Country)
                            sqlCmd += ",ShipAddress_Country=@ShipAddress_Country"
                        End If

                        If f_Customer.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", f_Customer.ShipAddress_Note)
                            sqlCmd += ",ShipAddress_Note=@ShipAddress_Note"
                        End If

                        ' Phone numbers are stored exactly as received, with no reformatting, so
                        ' the same number can appear in different formats for different customers.
                        If f_Customer.Phone <> "" Then
                            .Parameters.AddWithValue("@Phone", f_Customer.Phone)
                            sqlCmd += ",Phone=@Phone"
                        End If

                        If f_Customer.Mobile <> "" Then
                            .Parameters.AddWithValue("@Mobile", f_Customer.Mobile)
                            sqlCmd += ",Mobile=@Mobile"
                        End If

                        If f_Customer.Pager <> "" Then
                            .Parameters.AddWithValue("@Pager", f_Customer.Pager)
                            sqlCmd += ",Pager=@Pager"
                        End If

                        If f_Customer.AltPhone <> "" Then
                            .Parameters.AddWithValue("@AltPhone", f_Customer.AltPhone)
                            sqlCmd += ",AltPhone=@AltPhone"
                        End If

                        If f_Customer.Fax <> "" Then
                            .Parameters.AddWithValue("@Fax", f_Customer.Fax)
                            sqlCmd += ",Fax=@Fax"
                        End If

                        If f_Customer.Email <> "" Then
                            .Parameters.AddWithValue("@Email", f_Customer.Email)
                            sqlCmd += ",Email=@Email"
                        End If

                        If f_Customer.Contact <> "" Then
                            .Parameters.AddWithValue("@Contact", f_Customer.Contact)
                            sqlCmd += ",Contact=@Contact"
                        End If

                        If f_Customer.AltContact <> "" Then
                            .Parameters.AddWithValue("@AltContact", f_Customer.AltContact)
                            sqlCmd += ",AltContact=@AltContact"
                        End If

                        ' As with the other references, the customer type's ListID and FullName
                        ' are written independently of each other.
                        If f_Customer.CustomerTypeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerTypeRef_ListID", f_Customer.CustomerTypeRef_ListID)
                            sqlCmd += ",CustomerTypeRef_ListID=@CustomerTypeRef_ListID"
                        End If

                        If f_Customer.CustomerTypeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerTypeRef_FullName", f_Customer.CustomerTypeRef_FullName)
                            sqlCmd += ",CustomerTypeRef_FullName=@CustomerTypeRef_FullName"
                        End If

                        If f_Customer.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", f_Customer.TermsRef_ListID)
                            sqlCmd += ",TermsRef_ListID=@TermsRef_ListID"
                        End If

                        If f_Customer.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", f_Customer.TermsRef_FullName)
                            sqlCmd += ",TermsRef_FullName=@TermsRef_FullName"
                        End If

                        If f_Customer.SalesRepRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", f_Customer.SalesRepRef_ListID)
                            sqlCmd += ",SalesRepRef_ListID=@SalesRepRef_ListID"
                        End If

                        If f_Customer.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", f_Customer.SalesRepRef_FullName)
                            sqlCmd += ",SalesRepRef_FullName=@SalesRepRef_FullName"
                        End If

                        ' Convert.ToDecimal parses with the invariant culture, so "1,234.50" gives
                        ' 1234.50 on any machine. The value is bound as a Decimal, not as text.
                        If f_Customer.Balance <> "" Then
                            ' Convert.ToDecimal with a format provider parses using the Number
                            ' style. Signs, a decimal point and grouping separators are accepted,
                            ' but a currency symbol is not, so a value such as "$5" throws
                            ' FormatException.
                            .Parameters.AddWithValue("@Balance", Convert.ToDecimal(f_Customer.Balance, Globalization.CultureInfo.InvariantCulture))
                            sqlCmd += ",Balance=@Balance"
                        End If

                        ' The date is parsed with the current culture. The same text can give a
                        ' different day and month under a different regional setting.
                        If f_Customer.OpenBalanceDate <> "" Then
                            .Parameters.AddWithValue("@OpenBalanceDate", Convert.ToDateTime(f_Customer.OpenBalanceDate))
                            sqlCmd += ",OpenBalanceDate=@OpenBalanceDate"
                        End If

                        If f_Customer.TotalBalance <> "" Then
                            ' TotalBalance is parsed exactly as Balance is. Whitespace around the
                            ' number is accepted, so " 12.50 " gives 12.50.
                            .Parameters.AddWithValue("@TotalBalance", Convert.ToDecimal(f_Customer.TotalBalance, Globalization.CultureInfo.InvariantCulture))
                            sqlCmd += ",TotalBalance=@TotalBalance"
                        End If

                        If f_Customer.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", f_Customer.SalesTaxCodeRef_ListID)
                            sqlCmd += ",SalesTaxCodeRef_ListID=@SalesTaxCodeRef_ListID"
                        End If

                        If f_Customer.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", f_Customer.SalesTaxCodeRef_FullName)
                            sqlCmd += ",SalesTaxCodeRef_FullName=@SalesTaxCodeRef_FullName"
                        End If

                        If f_Customer.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", f_Customer.ItemSalesTaxRef_ListID)
                            sqlCmd += ",ItemSalesTaxRef_ListID=@ItemSalesTaxRef_ListID"
                        End If

                        If f_Customer.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", f_Customer.ItemSalesTaxRef_FullName)
                            sqlCmd += ",ItemSalesTaxRef_FullName=@ItemSalesTaxRef_FullName"
                        End If

                        If f_Customer.SalesTaxCountry <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCountry", f_Customer.SalesTaxCountry)
                            sqlCmd += ",SalesTaxCountry=@SalesTaxCountry"
                        End If

                        If f_Customer.ResaleNumber <> "" Then
                            .Parameters.AddWithValue("@ResaleNumber", f_Customer.ResaleNumber)
                            sqlCmd += ",ResaleNumber=@ResaleNumber"
                        End If

                        If f_Customer.AccountNumber <> "" Then
                            .Parameters.AddWithValue("@AccountNumber", f_Customer.AccountNumber)
                            sqlCmd += ",AccountNumber=@AccountNumber"
                        End If

                        If f_Customer.CreditLimit <> "" Then
                            ' Under the invariant culture, a comma is a grouping separator and the
                            ' position of a group is not checked. Text such as "12,5" is therefore
                            ' read as 125, not 12.5.
                            .Parameters.AddWithValue("@CreditLimit", Convert.ToDecimal(f_Customer.CreditLimit, Globalization.CultureInfo.InvariantCulture))
                            sqlCmd += ",CreditLimit=@CreditLimit"
                        End If

                        If f_Customer.PFDPaymentMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PFDPaymentMethodRef_ListID", f_Customer.PFDPaymentMethodRef_ListID)
                            sqlCmd += ",PFDPaymentMethodRef_ListID=@PFDPaymentMethodRef_ListID"
                        End If

                        If f_Customer.PFDPaymentMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PFDPaymentMethodRef_FullName", f_Customer.PFDPaymentMethodRef_FullName)
                            sqlCmd += ",PFDPaymentMethodRef_FullName=@PFDPaymentMethodRef_FullName"
                        End If

                        ' The card number, the name on the card and the card address fields are
                        ' written as plain text exactly as received.
                        If f_Customer.CreditCardNumber <> "" Then
                            .Parameters.AddWithValue("@CreditCardNumber", f_Customer.CreditCardNumber)
                            sqlCmd += ",CreditCardNumber=@CreditCardNumber"
                        End If

                        ' Integer.Parse allows leading zeros, so "07" becomes 7. Non-numeric text
                        ' throws and is handled by the Catch for this customer.
                        If f_Customer.ExpirationMonth <> "" Then
                            .Parameters.AddWithValue("@ExpirationMonth", Integer.Parse(f_Customer.ExpirationMonth))
                            sqlCmd += ",ExpirationMonth=@ExpirationMonth"
                        End If

                        If f_Customer.ExpirationYear <> "" Then
                            ' Integer.Parse accepts surrounding spaces and a leading sign, so " 30
                            ' " gives 30 and "-1" gives -1. A decimal point or a grouping comma
                            ' throws FormatException.
                            .Parameters.AddWithValue("@ExpirationYear", Integer.Parse(f_Customer.ExpirationYear))
                            sqlCmd += ",ExpirationYear=@ExpirationYear"
                        End If

                        If f_Customer.NameOnCard <> "" Then
                            .Parameters.AddWithValue("@NameOnCard", f_Customer.NameOnCard)
                            sqlCmd += ",NameOnCard=@NameOnCard"
                        End If

                        If f_Customer.CreditCardAddress <> "" Then
                            .Parameters.AddWithValue("@CreditCardAddress", f_Customer.CreditCardAddress)
                            sqlCmd += ",CreditCardAddress=@CreditCardAddress"
                        End If

                        If f_Customer.CreditCardPostalCode <> "" Then
                            .Parameters.AddWithValue("@CreditCardPostalCode", f_Customer.CreditCardPostalCode)
                            sqlCmd += ",CreditCardPostalCode=@CreditCardPostalCode"
                        End If

                        ' JobStatus is copied as text, with no check against a fixed set of
                        ' values.
                        If f_Customer.JobStatus <> "" Then
                            .Parameters.AddWithValue("@JobStatus", f_Customer.JobStatus)
                            sqlCmd += ",JobStatus=@JobStatus"
                        End If

                        If f_Customer.JobStartDate <> "" Then
                            ' The three job dates are parsed separately with the current culture.
                            ' An empty projected end date skips only its own column, and the start
                            ' and end dates are still written.
                            .Parameters.AddWithValue("@JobStartDate", Convert.ToDateTime(f_Customer.JobStartDate))
                            sqlCmd += ",JobStartDate=@JobStartDate"
                        End If

                        If f_Customer.JobProjectedEndDate <> "" Then
                            .Parameters.AddWithValue("@JobProjectedEndDate", Convert.ToDateTime(f_Customer.JobProjectedEndDate))
                            sqlCmd += ",JobProjectedEndDate=@JobProjectedEndDate"
                        End If

                        If f_Customer.JobEndDate <> "" Then
                            .Parameters.AddWithValue("@JobEndDate", Convert.ToDateTime(f_Customer.JobEndDate))
                            sqlCmd += ",JobEndDate=@JobEndDate"
                        End If

                        If f_Customer.JobDesc <> "" Then
                            .Parameters.AddWithValue("@JobDesc", f_Customer.JobDesc)
                            sqlCmd += ",JobDesc=@JobDesc"
                        End If

                        If f_Customer.JobTypeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@JobTypeRef_ListID", f_Customer.JobTypeRef_ListID)
                            sqlCmd += ",JobTypeRef_ListID=@JobTypeRef_ListID"
                        End If

                        If f_Customer.JobTypeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@JobTypeRef_FullName", f_Customer.JobTypeRef_FullName)
                            sqlCmd += ",JobTypeRef_FullName=@JobTypeRef_FullName"
                        End If

                        ' This Notes column is a single field on the customer row. It is separate
                        ' from the rows that the notes pass later writes to additionalnotesret.
                        If f_Customer.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", f_Customer.Notes)
                            sqlCmd += ",Notes=@Notes"
                        End If

                        If f_Customer.PriceLevelRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PriceLevelRef_ListID", f_Customer.PriceLevelRef_ListID)
                            sqlCmd += ",PriceLevelRef_ListID=@PriceLevelRef_ListID"
                        End If

                        If f_Customer.PriceLevelRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PriceLevelRef_FullName", f_Customer.PriceLevelRef_FullName)
                            sqlCmd += ",PriceLevelRef_FullName=@PriceLevelRef_FullName"
                        End If

                        ' ExternalGUID is bound as a String, not as a Guid, so the column receives
                        ' the text as given, including any braces or hyphens.
                        If f_Customer.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", f_Customer.ExternalGUID)
                            sqlCmd += ",ExternalGUID=@ExternalGUID"
                        End If

                        If f_Customer.TaxRegistrationNumber <> "" Then
                            .Parameters.AddWithValue("@TaxRegistrationNumber", f_Customer.TaxRegistrationNumber)
                            sqlCmd += ",TaxRegistrationNumber=@TaxRegistrationNumber"
                        End If

                        If f_Customer.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", f_Customer.CurrencyRef_ListID)
                            sqlCmd += ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If

                        If f_Customer.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", f_Customer.CurrencyRef_FullName)
                            sqlCmd += ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If

                        ' DeliveryMethod and PreferredDeliveryMethod are two distinct columns,
                        ' each written only when its own property is non-empty.
                        If f_Customer.DeliveryMethod <> "" Then
                            .Parameters.AddWithValue("@DeliveryMethod", f_Customer.DeliveryMethod)
                            sqlCmd += ",DeliveryMethod=@DeliveryMethod"
                        End If

                        If f_Customer.JobTitle <> "" Then
                            .Parameters.AddWithValue("@JobTitle", f_Customer.JobTitle)
                            sqlCmd += ",JobTitle=@JobTitle"
                        End If

                        If f_Customer.Cc <> "" Then
                            .Parameters.AddWithValue("@Cc", f_Customer.Cc)
                            sqlCmd += ",Cc=@Cc"
                        End If

                        If f_Customer.PreferredDeliveryMethod <> "" Then
                            .Parameters.AddWithValue("@PreferredDeliveryMethod", f_Customer.PreferredDeliveryMethod)
                            sqlCmd += ",PreferredDeliveryMethod=@PreferredDeliveryMethod"
                        End If

                        ' Fifteen custom-field blocks follow, each mapping CustomFieldN to the
                        ' column of the same name. Another column can be added by inserting one
                        ' property test that adds one parameter and one SET item. It can go
                        ' anywhere before the WHERE clause is appended.
                        If f_Customer.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", f_Customer.CustomField1)
                            sqlCmd += ",CustomField1=@CustomField1"
                        End If

                        If f_Customer.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", f_Customer.CustomField2)
                            sqlCmd += ",CustomField2=@CustomField2"
                        End If

                        If f_Customer.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", f_Customer.CustomField3)
                            sqlCmd += ",CustomField3=@CustomField3"
                        End If

                        If f_Customer.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", f_Customer.CustomField4)
                            sqlCmd += ",CustomField4=@CustomField4"
                        End If

                        If f_Customer.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", f_Customer.CustomField5)
                            sqlCmd += ",CustomField5=@CustomField5"
                        End If

                        If f_Customer.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", f_Customer.CustomField6)
                            sqlCmd += ",CustomField6=@CustomField6"
                        End If

                        If f_Customer.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", f_Customer.CustomField7)
                            sqlCmd += ",CustomField7=@CustomField7"
                        End If

                        If f_Customer.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", f_Customer.CustomField8)
                            sqlCmd += ",CustomField8=@CustomField8"
                        End If

                        If f_Customer.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", f_Customer.CustomField9)
                            sqlCmd += ",CustomField9=@CustomField9"
                        End If

                        If f_Customer.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", f_Customer.CustomField10)
                            sqlCmd += ",CustomField10=@CustomField10"
                        End If

                        If f_Customer.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", f_Customer.CustomField11)
                            sqlCmd += ",CustomField11=@CustomField11"
                        End If

                        If f_Customer.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", f_Customer.CustomField12)
                            sqlCmd += ",CustomField12=@CustomField12"
                        End If

                        If f_Customer.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", f_Customer.CustomField13)
                            sqlCmd += ",CustomField13=@CustomField13"
                        End If

                        If f_Customer.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", f_Customer.CustomField14)
                            sqlCmd += ",CustomField14=@CustomField14"
                        End If

                        If f_Customer.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", f_Customer.CustomField15)
                            sqlCmd += ",CustomField15=@CustomField15"
                        End If


                        ' LSData is written as an empty string on every update, whatever the
                        ' customer holds. The insert branch never names this column, so new rows
                        ' get the table's default instead.
                        .Parameters.AddWithValue("@LSData", "")
                        ' This item is always appended, so the SET list is never empty. Even a
                        ' customer with every other field blank produces a valid SET clause that
                        ' assigns LSData.
                        sqlCmd += ",LSData=@LSData"
                        ' The Replace removes the stray comma left when TimeCreated was skipped.
                        ' For example, with TimeCreated empty and only Name filled, "UPDATE
                        ' customer Set ,Name=@Name,LSData=@LSData" becomes "UPDATE customer Set
                        ' Name=@Name,LSData=@LSData". The match is case-sensitive and tied to the
                        ' exact prefix, so a change to the opening text above needs the same
                        ' change here. Parameter order is unaffected.
                        sqlCmd = sqlCmd.Replace("UPDATE customer Set ,", "UPDATE customer Set ")

                        ' UserData is written only when it is non-empty. Unlike LSData, it is
                        ' never cleared by an update.
                        If f_Customer.UserData <> "" Then
                            ' UserData is appended after the Replace. This does not matter,
                            ' because the Replace acts only on the fixed prefix at the start of
                            ' the text.
                            .Parameters.AddWithValue("@UserData", f_Customer.UserData)
                            sqlCmd += ",UserData=@UserData"
                        End If


                        ' The ListID parameter is added last because its placeholder is last in
                        ' the text, after the SET list. With positional binding, adding it earlier
                        ' would feed the ListID value into whichever SET column sits at that
                        ' position.
                        .Parameters.AddWithValue("@ListID", If(f_Customer.ListID, ""))
                        ' If ListID is Nothing, the parameter value is the empty string. The
                        ' update then matches only rows whose ListID is the empty string, because
                        ' rows where ListID is NULL never satisfy an equality test.
                        sqlCmd += " WHERE ListID=@ListID"

                        ' Nothing runs until ExecuteNonQuery, so attaching the connection after
                        ' the parameters does not matter. Only the final CommandText and parameter
                        ' order count.
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sqlCmd

                    End With
                    ' The number of rows affected, returned by ExecuteNonQuery, is not read.
                    commandAccess.ExecuteNonQuery()


                    ' The counter advances only when the statement returns without an exception. A
                    ' failed update leaves it unchanged.
                    GlobalVariable.gRowsUpdated = GlobalVariable.gRowsUpdated + 1

                Else
                    ' Both lists are declared outside the loop and would otherwise still hold the
                    ' columns of the previous customer's insert. They must be emptied before this
                    ' customer's columns are appended.
                    sqlcmd1 = ""
                    sqlcmd2 = ""

                    ' sqlcmd1 collects column names and sqlcmd2 collects the matching
                    ' placeholders. Each block appends to both and adds exactly one parameter,
                    ' which keeps the three in step. The column count must equal the value count,
                    ' and the parameter order must equal the placeholder order, because OLE DB
                    ' binds by position.
                    sqlCmd = "INSERT INTO customer ( "

                    ' As in the update branch, each block below extends three things together: the
                    ' column list, the placeholder list and the parameter collection.
                    commandAccess = New OleDbCommand

                    With commandAccess
                        ' ListID is the only insert column appended without a leading comma, so
                        ' this block has to stay first. Every later block prefixes its column and
                        ' placeholder with a comma.
                        If f_Customer.ListID <> "" Then
                            ' The insert uses ListID without the If(..., "") form used in the
                            ' lookup and the update. A Nothing ListID never reaches this call,
                            ' because Nothing compares equal to "" and the block is skipped.
                            .Parameters.AddWithValue("@ListID", f_Customer.ListID)
                            sqlcmd1 += "ListID"
                            sqlcmd2 += "@ListID"
                        End If

                        If f_Customer.TimeCreated <> "" Then
                            ' TimeCreated and TimeModified are converted exactly as in the update,
                            ' so a value that fails there also fails here. The throw comes before
                            ' ExecuteNonQuery, so nothing is inserted for this customer.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(f_Customer.TimeCreated))
                            sqlcmd1 += ",TimeCreated"
                            sqlcmd2 += ",@TimeCreated"
                        End If

                        If f_Customer.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(f_Customer.TimeModified))
                            sqlcmd1 += ",TimeModified"
                            sqlcmd2 += ",@TimeModified"
                        End If

                        ' The insert blocks repeat the update blocks in the same order but are
                        ' written separately. A new column must be added to both branches to be
                        ' stored for both new and existing customers.
                        If f_Customer.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", f_Customer.EditSequence)
                            sqlcmd1 += ",EditSequence"
                            sqlcmd2 += ",@EditSequence"
                        End If

                        If f_Customer.Name <> "" Then
                            .Parameters.AddWithValue("@Name", f_Customer.Name)
                            sqlcmd1 += ",Name"
                            sqlcmd2 += ",@Name"
                        End If

                        If f_Customer.FullName <> "" Then
                            .Parameters.AddWithValue("@FullName", f_Customer.FullName)
                            sqlcmd1 += ",FullName"
                            sqlcmd2 += ",@FullName"
                        End If

                        If f_Customer.IsActive <> "" Then
                            .Parameters.AddWithValue("@IsActive", Convert.ToBoolean(f_Customer.IsActive))
                            sqlcmd1 += ",IsActive"
                            sqlcmd2 += ",@IsActive"
                        End If

                        If f_Customer.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", f_Customer.ClassRef_ListID)
                            sqlcmd1 += ",ClassRef_ListID"
                            sqlcmd2 += ",@ClassRef_ListID"
                        End If

                        If f_Customer.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", f_Customer.ClassRef_FullName)
                            sqlcmd1 += ",ClassRef_FullName"
                            sqlcmd2 += ",@ClassRef_FullName"
                        End If

                        If f_Customer.ParentRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ParentRef_ListID", f_Customer.ParentRef_ListID)
                            sqlcmd1 += ",ParentRef_ListID"
                            sqlcmd2 += ",@ParentRef_ListID"
                        End If

                        If f_Customer.ParentRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ParentRef_FullName", f_Customer.ParentRef_FullName)
                            sqlcmd1 += ",ParentRef_FullName"
                            sqlcmd2 += ",@ParentRef_FullName"
                        End If

                        If f_Customer.Sublevel <> "" Then
                            ' Sublevel uses the same Integer.Parse as the update, so a value
                            ' rejected there is rejected here too.
                            .Parameters.AddWithValue("@Sublevel", Integer.Parse(f_Customer.Sublevel))
                            sqlcmd1 += ",Sublevel"
                            sqlcmd2 += ",@Sublevel"
                        End If

                        If f_Customer.CompanyName <> "" Then
                            .Parameters.AddWithValue("@CompanyName", f_Customer.CompanyName)
                            sqlcmd1 += ",CompanyName"
                            sqlcmd2 += ",@CompanyName"
                        End If

                        If f_Customer.Salutation <> "" Then
                            .Parameters.AddWithValue("@Salutation", f_Customer.Salutation)
                            sqlcmd1 += ",Salutation"
                            sqlcmd2 += ",@Salutation"
                        End If

                        If f_Customer.FirstName <> "" Then
                            .Parameters.AddWithValue("@FirstName", f_Customer.FirstName)
                            sqlcmd1 += ",FirstName"
                            sqlcmd2 += ",@FirstName"
                        End If

                        If f_Customer.MiddleName <> "" Then
                            .Parameters.AddWithValue("@MiddleName", f_Customer.MiddleName)
                            sqlcmd1 += ",MiddleName"
                            sqlcmd2 += ",@MiddleName"
                        End If

                        If f_Customer.LastName <> "" Then
                            .Parameters.AddWithValue("@LastName", f_Customer.LastName)
                            sqlcmd1 += ",LastName"
                            sqlcmd2 += ",@LastName"
                        End If

                        If f_Customer.Suffix <> "" Then
                            .Parameters.AddWithValue("@Suffix", f_Customer.Suffix)
                            sqlcmd1 += ",Suffix"
                            sqlcmd2 += ",@Suffix"
                        End If

                        If f_Customer.PrintAs <> "" Then
                            .Parameters.AddWithValue("@PrintAs", f_Customer.PrintAs)
                            sqlcmd1 += ",PrintAs"
                            sqlcmd2 += ",@PrintAs"
                        End If

                        If f_Customer.BillAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr1", f_Customer.BillAddress_Addr1)
                            sqlcmd1 += ",BillAddress_Addr1"
                            sqlcmd2 += ",@BillAddress_Addr1"
                        End If

                        If f_Customer.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", f_Customer.BillAddress_Addr2)
                            sqlcmd1 += ",BillAddress_Addr2"
                            sqlcmd2 += ",@BillAddress_Addr2"
                        End If

                        If f_Customer.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", f_Customer.BillAddress_Addr3)
                            sqlcmd1 += ",BillAddress_Addr3"
                            sqlcmd2 += ",@BillAddress_Addr3"
                        End If

                        If f_Customer.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", f_Customer.BillAddress_Addr4)
                            sqlcmd1 += ",BillAddress_Addr4"
                            sqlcmd2 += ",@BillAddress_Addr4"
                        End If

                        If f_Customer.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", f_Customer.BillAddress_Addr5)
                            sqlcmd1 += ",BillAddress_Addr5"
                            sqlcmd2 += ",@BillAddress_Addr5"
                        End If

                        If f_Customer.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", f_Customer.BillAddress_City)
                            sqlcmd1 += ",BillAddress_City"
                            sqlcmd2 += ",@BillAddress_City"
                        End If

                        If f_Customer.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", f_Customer.BillAddress_State)
                            sqlcmd1 += ",BillAddress_State"
                            sqlcmd2 += ",@BillAddress_State"
                        End If

                        If f_Customer.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", f_Customer.BillAddress_PostalCode)
                            sqlcmd1 += ",BillAddress_PostalCode"
                            sqlcmd2 += ",@BillAddress_PostalCode"
                        End If

                        If f_Customer.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", f_Customer.BillAddress_Country)
                            sqlcmd1 += ",BillAddress_Country"
                            sqlcmd2 += ",@BillAddress_Country"
                        End If

                        If f_Customer.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", f_Customer.BillAddress_Note)
                            sqlcmd1 += ",BillAddress_Note"
                            sqlcmd2 += ",@BillAddress_Note"
                        End If

                        If f_Customer.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", f_Customer.ShipAddress_Addr1)
                            sqlcmd1 += ",ShipAddress_Addr1"
                            sqlcmd2 += ",@ShipAddress_Addr1"
                        End If

                        If f_Customer.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", f_Customer.ShipAddress_Addr2)
                            sqlcmd1 += ",ShipAddress_Addr2"
                            sqlcmd2 += ",@ShipAddress_Addr2"
                        End If

                        If f_Customer.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", f_Customer.ShipAddress_Addr3)
                            sqlcmd1 += ",ShipAddress_Addr3"
                            sqlcmd2 += ",@ShipAddress_Addr3"
                        End If

                        If f_Customer.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", f_Customer.ShipAddress_Addr4)
                            sqlcmd1 += ",ShipAddress_Addr4"
                            sqlcmd2 += ",@ShipAddress_Addr4"
                        End If

                        If f_Customer.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", f_Customer.ShipAddress_Addr5)
                            sqlcmd1 += ",ShipAddress_Addr5"
                            sqlcmd2 += ",@ShipAddress_Addr5"
                        End If

                        If f_Customer.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", f_Customer.ShipAddress_City)
                            sqlcmd1 += ",ShipAddress_City"
                            sqlcmd2 += ",@ShipAddress_City"
                        End If

                        If f_Customer.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", f_Customer.ShipAddress_State)
                            sqlcmd1 += ",ShipAddress_State"
                            sqlcmd2 += ",@ShipAddress_State"
                        End If

                        If f_Customer.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", f_Customer.ShipAddress_PostalCode)
                            sqlcmd1 += ",ShipAddress_PostalCode"
                            sqlcmd2 += ",@ShipAddress_PostalCode"
                        End If

                        If f_Customer.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", f_Customer.ShipAddress_Country)
                            sqlcmd1 += ",ShipAddress_Country"
                            sqlcmd2 += ",@ShipAddress_Country"
                        End If

                        If f_Customer.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", f_Customer.ShipAddress_Note)
                            sqlcmd1 += ",ShipAddress_Note"
                            sqlcmd2 += ",@ShipAddress_Note"
                        End If

                        If f_Customer.Phone <> "" Then
                            .Parameters.AddWithValue("@Phone", f_Customer.Phone)
                            sqlcmd1 += ",Phone"
                            sqlcmd2 += ",@Phone"
                        End If

                        If f_Customer.Mobile <> "" Then
                            .Parameters.AddWithValue("@Mobile", f_Customer.Mobile)
                            sqlcmd1 += ",Mobile"
                            sqlcmd2 += ",@Mobile"
                        End If

                        If f_Customer.Pager <> "" Then
                            .Parameters.AddWithValue("@Pager", f_Customer.Pager)
                            sqlcmd1 += ",Pager"
                            sqlcmd2 += ",@Pager"
                        End If

                        ' For strings, > "" is true for every non-empty value, and Nothing counts
                        ' as "". This test therefore selects the same values as the <> "" used by
                        ' the other blocks.
                        If f_Customer.AltPhone > "" Then
                            .Parameters.AddWithValue("@AltPhone", f_Customer.AltPhone)
                            sqlcmd1 += ",AltPhone"
                            sqlcmd2 += ",@AltPhone"
                        End If

                        If f_Customer.Fax <> "" Then
                            .Parameters.AddWithValue("@Fax", f_Customer.Fax)
                            sqlcmd1 += ",Fax"
                            sqlcmd2 += ",@Fax"
                        End If

                        If f_Customer.Email <> "" Then
                            .Parameters.AddWithValue("@Email", f_Customer.Email)
                            sqlcmd1 += ",Email"
                            sqlcmd2 += ",@Email"
                        End If

                        If f_Customer.Contact <> "" Then
                            .Parameters.AddWithValue("@Contact", f_Customer.Contact)
                            sqlcmd1 += ",Contact"
                            sqlcmd2 += ",@Contact"
                        End If

                        If f_Customer.AltContact <> "" Then
                            .Parameters.AddWithValue("@AltContact", f_Customer.AltContact)
                            sqlcmd1 += ",AltContact"
                            sqlcmd2 += ",@AltContact"
                        End If

                        If f_Customer.CustomerTypeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerTypeRef_ListID", f_Customer.CustomerTypeRef_ListID)
                            sqlcmd1 += ",CustomerTypeRef_ListID"
                            sqlcmd2 += ",@CustomerTypeRef_ListID"
                        End If

                        If f_Customer.CustomerTypeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerTypeRef_FullName", f_Customer.CustomerTypeRef_FullName)
                            sqlcmd1 += ",CustomerTypeRef_FullName"
                            sqlcmd2 += ",@CustomerTypeRef_FullName"
                        End If

                        If f_Customer.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", f_Customer.TermsRef_ListID)
                            sqlcmd1 += ",TermsRef_ListID"
                            sqlcmd2 += ",@TermsRef_ListID"
                        End If

                        If f_Customer.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", f_Customer.TermsRef_FullName)
                            sqlcmd1 += ",TermsRef_FullName"
                            sqlcmd2 += ",@TermsRef_FullName"
                        End If

                        If f_Customer.SalesRepRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", f_Customer.SalesRepRef_ListID)
                            sqlcmd1 += ",SalesRepRef_ListID"
                            sqlcmd2 += ",@SalesRepRef_ListID"
                        End If

                        If f_Customer.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", f_Customer.SalesRepRef_FullName)
                            sqlcmd1 += ",SalesRepRef_FullName"
                            sqlcmd2 += ",@SalesRepRef_FullName"
                        End If

                        If f_Customer.Balance <> "" Then
                            ' The insert parses Balance, TotalBalance and CreditLimit with the
                            ' invariant culture, just as the update does. Numeric text therefore
                            ' gives the same stored value whichever branch writes it.
                            .Parameters.AddWithValue("@Balance", Convert.ToDecimal(f_Customer.Balance, Globalization.CultureInfo.InvariantCulture))
                            sqlcmd1 += ",Balance"
                            sqlcmd2 += ",@Balance"
                        End If

                        If f_Customer.OpenBalanceDate <> "" Then
                            .Parameters.AddWithValue("@OpenBalanceDate", Convert.ToDateTime(f_Customer.OpenBalanceDate))
                            sqlcmd1 += ",OpenBalanceDate"
                            sqlcmd2 += ",@OpenBalanceDate"
                        End If

                        If f_Customer.TotalBalance <> "" Then
                            .Parameters.AddWithValue("@TotalBalance", Convert.ToDecimal(f_Customer.TotalBalance, Globalization.CultureInfo.InvariantCulture))
                            sqlcmd1 += ",TotalBalance"
                            sqlcmd2 += ",@TotalBalance"
                        End If

                        If f_Customer.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", f_Customer.SalesTaxCodeRef_ListID)
                            sqlcmd1 += ",SalesTaxCodeRef_ListID"
                            sqlcmd2 += ",@SalesTaxCodeRef_ListID"
                        End If

                        If f_Customer.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", f_Customer.SalesTaxCodeRef_FullName)
                            sqlcmd1 += ",SalesTaxCodeRef_FullName"
                            sqlcmd2 += ",@SalesTaxCodeRef_FullName"
                        End If

                        If f_Customer.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", f_Customer.ItemSalesTaxRef_ListID)
                            sqlcmd1 += ",ItemSalesTaxRef_ListID"
                            sqlcmd2 += ",@ItemSalesTaxRef_ListID"
                        End If

                        If f_Customer.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", f_Customer.ItemSalesTaxRef_FullName)
                            sqlcmd1 += ",ItemSalesTaxRef_FullName"
                            sqlcmd2 += ",@ItemSalesTaxRef_FullName"
                        End If

                        If f_Customer.SalesTaxCountry <> "" Then
                            .Parameters.AddWithValue("@SalesTaxCountry", f_Customer.SalesTaxCountry)
                            sqlcmd1 += ",SalesTaxCountry"
                            sqlcmd2 += ",@SalesTaxCountry"
                        End If

                        If f_Customer.ResaleNumber <> "" Then
                            .Parameters.AddWithValue("@ResaleNumber", f_Customer.ResaleNumber)
                            sqlcmd1 += ",ResaleNumber"
                            sqlcmd2 += ",@ResaleNumber"
                        End If

                        If f_Customer.AccountNumber <> "" Then
                            .Parameters.AddWithValue("@AccountNumber", f_Customer.AccountNumber)
                            sqlcmd1 += ",AccountNumber"
                            sqlcmd2 += ",@AccountNumber"
                        End If

                        If f_Customer.CreditLimit <> "" Then
                            .Parameters.AddWithValue("@CreditLimit", Convert.ToDecimal(f_Customer.CreditLimit, Globalization.CultureInfo.InvariantCulture))
                            sqlcmd1 += ",CreditLimit"
                            sqlcmd2 += ",@CreditLimit"
                        End If

                        If f_Customer.PFDPaymentMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PFDPaymentMethodRef_ListID", f_Customer.PFDPaymentMethodRef_ListID)
                            sqlcmd1 += ",PFDPaymentMethodRef_ListID"
                            sqlcmd2 += ",@PFDPaymentMethodRef_ListID"
                        End If

                        If f_Customer.PFDPaymentMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PFDPaymentMethodRef_FullName", f_Customer.PFDPaymentMethodRef_FullName)
                            sqlcmd1 += ",PFDPaymentMethodRef_FullName"
                            sqlcmd2 += ",@PFDPaymentMethodRef_FullName"
                        End If

                        If f_Customer.CreditCardNumber <> "" Then
                            .Parameters.AddWithValue("@CreditCardNumber", f_Customer.CreditCardNumber)
                            sqlcmd1 += ",CreditCardNumber"
                            sqlcmd2 += ",@CreditCardNumber"
                        End If

                        If f_Customer.ExpirationMonth <> "" Then
                            .Parameters.AddWithValue("@ExpirationMonth", Integer.Parse(f_Customer.ExpirationMonth))
                            sqlcmd1 += ",ExpirationMonth"
                            sqlcmd2 += ",@ExpirationMonth"
                        End If

                        If f_Customer.ExpirationYear <> "" Then
                            .Parameters.AddWithValue("@ExpirationYear", Integer.Parse(f_Customer.ExpirationYear))
                            sqlcmd1 += ",ExpirationYear"
                            sqlcmd2 += ",@ExpirationYear"
                        End If

                        If f_Customer.NameOnCard <> "" Then
                            .Parameters.AddWithValue("@NameOnCard", f_Customer.NameOnCard)
                            sqlcmd1 += ",NameOnCard"
                            sqlcmd2 += ",@NameOnCard"
                        End If

                        If f_Customer.CreditCardAddress <> "" Then
                            .Parameters.AddWithValue("@CreditCardAddress", f_Customer.CreditCardAddress)
                            sqlcmd1 += ",CreditCardAddress"
                            sqlcmd2 += ",@CreditCardAddress"
                        End If

                        If f_Customer.CreditCardPostalCode <> "" Then
                            .Parameters.AddWithValue("@CreditCardPostalCode", f_Customer.CreditCardPostalCode)
                            sqlcmd1 += ",CreditCardPostalCode"
                            sqlcmd2 += ",@CreditCardPostalCode"
                        End If

                        If f_Customer.JobStatus <> "" Then
                            .Parameters.AddWithValue("@JobStatus", f_Customer.JobStatus)
                            sqlcmd1 += ",JobStatus"
                            sqlcmd2 += ",@JobStatus"
                        End If
                        ' Each job date is parsed only when its own text is non-empty. A blank
                        ' date leaves its column out of the column list entirely, so the table's
                        ' default applies to it.
                        If f_Customer.JobStartDate <> "" Then
                            .Parameters.AddWithValue("@JobStartDate", Convert.ToDateTime(f_Customer.JobStartDate))
                            sqlcmd1 += ",JobStartDate"
                            sqlcmd2 += ",@JobStartDate"
                        End If

                        If f_Customer.JobProjectedEndDate <> "" Then
                            .Parameters.AddWithValue("@JobProjectedEndDate", Convert.ToDateTime(f_Customer.JobProjectedEndDate))
                            sqlcmd1 += ",JobProjectedEndDate"
                            sqlcmd2 += ",@JobProjectedEndDate"
                        End If

                        If f_Customer.JobEndDate <> "" Then
                            .Parameters.AddWithValue("@JobEndDate", Convert.ToDateTime(f_Customer.JobEndDate))
                            sqlcmd1 += ",JobEndDate"
                            sqlcmd2 += ",@JobEndDate"
                        End If

                        If f_Customer.JobDesc <> "" Then
                            .Parameters.AddWithValue("@JobDesc", f_Customer.JobDesc)
                            sqlcmd1 += ",JobDesc"
                            sqlcmd2 += ",@JobDesc"
                        End If

                        If f_Customer.JobTypeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@JobTypeRef_ListID", f_Customer.JobTypeRef_ListID)
                            sqlcmd1 += ",JobTypeRef_ListID"
                            sqlcmd2 += ",@JobTypeRef_ListID"
                        End If

                        If f_Customer.JobTypeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@JobTypeRef_FullName", f_Customer.JobTypeRef_FullName)
                            sqlcmd1 += ",JobTypeRef_FullName"
                            sqlcmd2 += ",@JobTypeRef_FullName"
                        End If

                        If f_Customer.Notes <> "" Then
                            .Parameters.AddWithValue("@Notes", f_Customer.Notes)
                            sqlcmd1 += ",Notes"
                            sqlcmd2 += ",@Notes"
                        End If

                        If f_Customer.PriceLevelRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PriceLevelRef_ListID", f_Customer.PriceLevelRef_ListID)
                            sqlcmd1 += ",PriceLevelRef_ListID"
                            sqlcmd2 += ",@PriceLevelRef_ListID"
                        End If

                        If f_Customer.PriceLevelRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PriceLevelRef_FullName", f_Customer.PriceLevelRef_FullName)
                            sqlcmd1 += ",PriceLevelRef_FullName"
                            sqlcmd2 += ",@PriceLevelRef_FullName"
                        End If

                        If f_Customer.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", f_Customer.ExternalGUID)
                            sqlcmd1 += ",ExternalGUID"
                            sqlcmd2 += ",@ExternalGUID"
                        End If

                        If f_Customer.TaxRegistrationNumber <> "" Then
                            .Parameters.AddWithValue("@TaxRegistrationNumber", f_Customer.TaxRegistrationNumber)
                            sqlcmd1 += ",TaxRegistrationNumber"
                            sqlcmd2 += ",@TaxRegistrationNumber"
                        End If

                        If f_Customer.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", f_Customer.CurrencyRef_ListID)
                            sqlcmd1 += ",CurrencyRef_ListID"
                            sqlcmd2 += ",@CurrencyRef_ListID"
                        End If

                        If f_Customer.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", f_Customer.CurrencyRef_FullName)
                            sqlcmd1 += ",CurrencyRef_FullName"
                            sqlcmd2 += ",@CurrencyRef_FullName"
                        End If

                        If f_Customer.DeliveryMethod <> "" Then
                            .Parameters.AddWithValue("@DeliveryMethod", f_Customer.DeliveryMethod)
                            sqlcmd1 += ",DeliveryMethod"
                            sqlcmd2 += ",@DeliveryMethod"
                        End If

                        If f_Customer.JobTitle <> "" Then
                            .Parameters.AddWithValue("@JobTitle", f_Customer.JobTitle)
                            sqlcmd1 += ",JobTitle"
                            sqlcmd2 += ",@JobTitle"
                        End If

                        If f_Customer.Cc <> "" Then
                            .Parameters.AddWithValue("@Cc", f_Customer.Cc)
                            sqlcmd1 += ",Cc"
                            sqlcmd2 += ",@Cc"
                        End If

                        If f_Customer.PreferredDeliveryMethod <> "" Then
                            .Parameters.AddWithValue("@PreferredDeliveryMethod", f_Customer.PreferredDeliveryMethod)
                            sqlcmd1 += ",PreferredDeliveryMethod"
                            sqlcmd2 += ",@PreferredDeliveryMethod"
                        End If

                        ' The fifteen custom fields are inserted in the same order and under the
                        ' same names as in the update.
                        If f_Customer.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", f_Customer.CustomField1)
                            sqlcmd1 += ",CustomField1"
                            sqlcmd2 += ",@CustomField1"
                        End If

                        If f_Customer.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", f_Customer.CustomField2)
                            sqlcmd1 += ",CustomField2"
                            sqlcmd2 += ",@CustomField2"
                        End If

                        If f_Customer.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", f_Customer.CustomField3)
                            sqlcmd1 += ",CustomField3"
                            sqlcmd2 += ",@CustomField3"
                        End If

                        If f_Customer.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", f_Customer.CustomField4)
                            sqlcmd1 += ",CustomField4"
                            sqlcmd2 += ",@CustomField4"
                        End If

                        If f_Customer.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", f_Customer.CustomField5)
                            sqlcmd1 += ",CustomField5"
                            sqlcmd2 += ",@CustomField5"
                        End If

                        If f_Customer.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", f_Customer.CustomField6)
                            sqlcmd1 += ",CustomField6"
                            sqlcmd2 += ",@CustomField6"
                        End If

                        If f_Customer.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", f_Customer.CustomField7)
                            sqlcmd1 += ",CustomField7"
                            sqlcmd2 += ",@CustomField7"
                        End If

                        If f_Customer.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", f_Customer.CustomField8)
                            sqlcmd1 += ",CustomField8"
                            sqlcmd2 += ",@CustomField8"
                        End If

                        If f_Customer.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", f_Customer.CustomField9)
                            sqlcmd1 += ",CustomField9"
                            sqlcmd2 += ",@CustomField9"
                        End If

                        If f_Customer.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", f_Customer.CustomField10)
                            sqlcmd1 += ",CustomField10"
                            sqlcmd2 += ",@CustomField10"
                        End If

                        If f_Customer.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", f_Customer.CustomField11)
                            sqlcmd1 += ",CustomField11"
                            sqlcmd2 += ",@CustomField11"
                        End If

                        If f_Customer.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", f_Customer.CustomField12)
                            sqlcmd1 += ",CustomField12"
                            sqlcmd2 += ",@CustomField12"
                        End If

                        If f_Customer.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", f_Customer.CustomField13)
                            sqlcmd1 += ",CustomField13"
                            sqlcmd2 += ",@CustomField13"
                        End If

                        If f_Customer.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", f_Customer.CustomField14)
                            sqlcmd1 += ",CustomField14"
                            sqlcmd2 += ",@CustomField14"
                        End If

                        If f_Customer.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", f_Customer.CustomField15)
                            sqlcmd1 += ",CustomField15"
                            sqlcmd2 += ",@CustomField15"
                        End If

                        ' UserData is the last insert column. LSData is not inserted at all.
                        If f_Customer.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", f_Customer.UserData)
                            sqlcmd1 += ",UserData"
                            sqlcmd2 += ",@UserData"
                        End If

                        ' For example, if only ListID and Name are filled in, this yields "INSERT
                        ' INTO customer ( ListID,Name ) VALUES ( @ListID,@Name )". All operands
                        ' are strings, so & and + both concatenate here.
                        sqlCmd += sqlcmd1 & " ) VALUES ( " + sqlcmd2 + " )"
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = sqlCmd

                    End With

                    ' oConnAccess must still be open here. The statement runs outside any
                    ' transaction started in this method.
                    commandAccess.ExecuteNonQuery()
                    ' The counter advances only after the insert returns without an exception.
                    GlobalVariable.gRowsAdded = GlobalVariable.gRowsAdded + 1

                End If


            Catch ex As Exception
                ' The log line holds the customer's ListID and the statement text, but not the
                ' parameter values. A Nothing ListID is concatenated as empty. If the failure
                ' happened before a new statement was built, sqlCmd still holds the text built for
                ' the previous customer.
                glog.LogEntry(gError, "Error Populating Access db. ListID:" & f_Customer.ListID & ". " & sqlCmd & " " & ex.Message, gMyName, False)
                ' After logging, the error is passed to NewError with TableNameQB and the fixed
                ' label "Populating Access". Only ex.Message is forwarded, not the exception
                ' object or the statement text.
                NewError(TableNameQB, "Populating Access", ex.Message, "", Nothing)
            End Try

        Next

        ' The sub-table phase starts only after every customer row has been handled. It walks the
        ' whole list four times, in this order: ship-to addresses, customer-level additional
        ' contacts, contacts with their own additional contacts, then notes.
        If gSupportSubTablesPopulate = True Then
            ' This loop walks the same list again from the start, including customers whose main
            ' row failed in the first loop. Their child rows are still written here.
            For Each f_Cust As Customer In _customerList

                ' A customer with no ship-to addresses skips this block. Only
                ' DeleteChildRecordFromDB is called for it, in the Else below, so whatever
                ' shiptoaddressret already holds for that customer is removed by this pass.
                If f_Cust.shipToAddressRetList.Count > 0 Then
                    ' One Try covers the cancel check, the DeleteChildRecordFromDB call and every
                    ' insert for this customer. A failure at any of these steps skips the rest of
                    ' this customer's addresses, but the next customer is still processed.
                    Try
                        ' The cancel check comes before DeleteChildRecordFromDB. A cancel
                        ' therefore never falls between that call and the inserts that follow it
                        ' for the same customer.
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            ' Leaving here also skips the customer-level additional contact,
                            ' contacts and notes passes for every customer.
                            Exit Sub
                        End If

                        ' This is called once per customer, with the customer's ListID, before any
                        ' of that customer's ship-to rows are inserted.
                        DeleteChildRecordFromDB("shiptoaddressret", f_Cust.ListID)

                        ' The status text is raised once per customer that has addresses, after
                        ' DeleteChildRecordFromDB has returned.
                        RaiseEvent StatusEvent("Sending to database: ShipToAddress")

                        ' Progress restarts for every customer. For example, three addresses
                        ' report (1,3), (2,3) and (3,3), and the next customer starts again at 1.
                        Dim pos As Long = 0
                        Dim max As Long = f_Cust.shipToAddressRetList.Count
                        ' An exception on one address jumps to the Catch below. The remaining
                        ' addresses of this customer are skipped, and the pass continues with the
                        ' next customer.
                        For Each f_ShipToAddress As ShipToAddressRet In f_Cust.shipToAddressRetList
                            pos += 1
                            ' In this phase RecordEvent carries a per-customer position and count,
                            ' not gRecordSent and gtotalRecord. A handler therefore sees the count
                            ' drop back each time a new customer starts.
                            RaiseEvent RecordEvent(pos, max)

                            ' Both lists are cleared for each address. Otherwise the previous
                            ' address's columns would stay at the front of this one's list.
                            sqlcmd1 = ""
                            sqlcmd2 = ""

                            ' sqlCmd is reset to the table prefix for each address. If a
                            ' conversion fails before the final concatenation, the logged text is
                            ' just this prefix.
                            sqlCmd = "INSERT INTO shiptoaddressret ( "

                            ' A new command is created for each address, so no parameters from the
                            ' previous address remain in the collection.
                            commandAccess = New OleDbCommand

                            With commandAccess
                                ' Name is the only ship-to column appended without a leading
                                ' comma, so this block has to stay first.
                                If f_ShipToAddress.Name <> "" Then
                                    .Parameters.AddWithValue("@Name", f_ShipToAddress.Name)
                                    sqlcmd1 += "Name"
                                    sqlcmd2 += "@Name"
                                End If


                                ' Addr1 to Addr5 are separate optional columns. An address with
                                ' only Addr2 filled inserts Addr2 and leaves Addr1 out of the
                                ' statement.
                                If f_ShipToAddress.Addr1 <> "" Then
                                    .Parameters.AddWithValue("@Addr1", f_ShipToAddress.Addr1)
                                    sqlcmd1 += ",Addr1"
                                    sqlcmd2 += ",@Addr1"
                                End If

                                If f_ShipToAddress.Addr2 <> "" Then
                                    .Parameters.AddWithValue("@Addr2", f_ShipToAddress.Addr2)
                                    sqlcmd1 += ",Addr2"
                                    sqlcmd2 += ",@Addr2"
                                End If

                                If f_ShipToAddress.Addr3 <> "" Then
                                    .Parameters.AddWithValue("@Addr3", f_ShipToAddress.Addr3)
                                    sqlcmd1 += ",Addr3"
                                    sqlcmd2 += ",@Addr3"
                                End If

                                If f_ShipToAddress.Addr4 <> "" Then
                                    .Parameters.AddWithValue("@Addr4", f_ShipToAddress.Addr4)
                                    sqlcmd1 += ",Addr4"
                                    sqlcmd2 += ",@Addr4"
                                End If

                                If f_ShipToAddress.Addr5 <> "" Then
                                    .Parameters.AddWithValue("@Addr5", f_ShipToAddress.Addr5)
                                    sqlcmd1 += ",Addr5"
                                    sqlcmd2 += ",@Addr5"
                                End If


                                If f_ShipToAddress.City <> "" Then
                                    .Parameters.AddWithValue("@City", f_ShipToAddress.City)
                                    sqlcmd1 += ",City"
                                    sqlcmd2 += ",@City"
                                End If


                                If f_ShipToAddress.State <> "" Then
                                    .Parameters.AddWithValue("@State", f_ShipToAddress.State)
                                    sqlcmd1 += ",State"
                                    sqlcmd2 += ",@State"
                                End If

                                If f_ShipToAddress.PostalCode <> "" Then
                                    .Parameters.AddWithValue("@PostalCode", f_ShipToAddress.PostalCode)
                                    sqlcmd1 += ",PostalCode"
                                    sqlcmd2 += ",@PostalCode"
                                End If

                                If f_ShipToAddress.Country <> "" Then
                                    .Parameters.AddWithValue("@Country", f_ShipToAddress.Country)
                                    sqlcmd1 += ",Country"
                                    sqlcmd2 += ",@Country"
                                End If

                                ' Notes is written as text exactly as received.
                                If f_ShipToAddress.Notes <> "" Then
                                    .Parameters.AddWithValue("@Notes", f_ShipToAddress.Notes)
                                    sqlcmd1 += ",Notes"
                                    sqlcmd2 += ",@Notes"
                                End If

                                If f_ShipToAddress.DefaultShipTo <> "" Then
                                    ' Convert.ToBoolean accepts only "True" or "False", in any
                                    ' case. Other text throws and ends this customer's ship-to
                                    ' pass.
                                    .Parameters.AddWithValue("@DefaultShipTo", Convert.ToBoolean(f_ShipToAddress.DefaultShipTo))
                                    sqlcmd1 += ",DefaultShipTo"
                                    sqlcmd2 += ",@DefaultShipTo"
                                End If

                                ' The parent key is taken from the address object itself, not from
                                ' f_Cust.ListID.
                                If f_ShipToAddress.PARENT_IDKEY <> "" Then
                                    ' When PARENT_IDKEY is empty, the column is left out of the
                                    ' insert, so the row is written without a parent key value
                                    ' from this method.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", f_ShipToAddress.PARENT_IDKEY)
                                    sqlcmd1 += ",PARENT_IDKEY"
                                    sqlcmd2 += ",@PARENT_IDKEY"
                                End If

                                ' A SeqNum of -1 means there is no sequence number, and the column
                                ' is left out. Any other value is bound as its string form, not as
                                ' a number.
                                If f_ShipToAddress.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", f_ShipToAddress.SeqNum.ToString)
                                    sqlcmd1 += ",SeqNum"
                                    sqlcmd2 += ",@SeqNum"
                                End If


                                ' For example, an address with Name and City only gives "INSERT
                                ' INTO shiptoaddressret ( Name,City ) VALUES ( @Name,@City )".
                                sqlcmd1 = sqlcmd1.TrimStart(","c)
                                ' sqlcmd2 is trimmed the same way, which keeps the placeholder
                                ' list aligned with the column list. For example, with Name empty
                                ' and Addr1 and City filled, ",Addr1,City" and ",@Addr1,@City"
                                ' become "Addr1,City" and "@Addr1,@City".
                                sqlcmd2 = sqlcmd2.TrimStart(","c)
                                ' If every field is empty and SeqNum is -1, both lists are empty.
                                ' The statement is then built with nothing between the parentheses
                                ' and is still sent to ExecuteNonQuery.
                                sqlCmd += sqlcmd1 & " ) VALUES ( " + sqlcmd2 + " )"
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = sqlCmd

                            End With

                            ' Each address is inserted by its own statement as soon as it is
                            ' built. If one fails, the addresses already inserted for this
                            ' customer stay in the table.
                            commandAccess.ExecuteNonQuery()

                        Next
                    Catch ex As Exception
                        ' The log names the customer's ListID and the last statement text built.
                        ' It does not identify which address failed.
                        glog.LogEntry(gError, "Error Populating Access db. ListID:" & f_Cust.ListID & ". " & sqlCmd & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Access", ex.Message, "", Nothing)
                    End Try
                Else
                    ' In this branch, DeleteChildRecordFromDB runs outside any Try in this method
                    ' and with no cancel check before it. An exception it throws leaves this
                    ' method and ends all the remaining passes.
                    DeleteChildRecordFromDB("shiptoaddressret", f_Cust.ListID)
                End If
            Next
            ' This pass writes the customer-level additional contacts. It runs after every
            ' customer's ship-to addresses are done.
            For Each f_Cust As Customer In _customerList

                ' An empty list skips this block, and only DeleteChildRecordFromDB is called for
                ' the customer in this pass, in the Else below.
                If f_Cust.additionalContactList.Count > 0 Then
                    ' As in the ship-to pass, one Try spans the cancel check, the delete and every
                    ' insert for this customer.
                    Try
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' This is called with the customer's ListID, before the inserts. The
                        ' contacts pass later writes to the same table using each contact's
                        ' ListID.
                        DeleteChildRecordFromDB("additionalcontactret", f_Cust.ListID)

                        RaiseEvent StatusEvent("Sending to database: AdditionalContactRef")

                        ' Progress counts this customer's additional contacts only, starting at 1.
                        Dim pos As Long = 0
                        Dim max As Long = f_Cust.additionalContactList.Count
                        ' Each contact gets its own new command and freshly cleared lists, so no
                        ' values carry over from the previous contact.
                        For Each f_AdditionalContactRef As AdditionalContact In f_Cust.additionalContactList
                            pos += 1
                            RaiseEvent RecordEvent(pos, max)

                            sqlcmd1 = ""
                            sqlcmd2 = ""

                            sqlCmd = "INSERT INTO additionalcontactret ( "

                            commandAccess = New OleDbCommand

                            With commandAccess
                                .Parameters.Clear()

                                ' ContactName is the only column appended without a leading comma,
                                ' so this block has to stay first.
                                If f_AdditionalContactRef.ContactName <> "" Then
                                    .Parameters.AddWithValue("@ContactName", f_AdditionalContactRef.ContactName)
                                    sqlcmd1 += "ContactName"
                                    sqlcmd2 += "@ContactName"
                                End If

                                If f_AdditionalContactRef.ContactValue <> "" Then
                                    ' ContactValue is written as text with no check on its format.
                                    .Parameters.AddWithValue("@ContactValue", f_AdditionalContactRef.ContactValue)
                                    sqlcmd1 += ",ContactValue"
                                    sqlcmd2 += ",@ContactValue"
                                End If


                                If f_AdditionalContactRef.PARENT_IDKEY <> "" Then
                                    ' The parent key comes from the contact object itself. The
                                    ' customer's ListID passed to DeleteChildRecordFromDB above is
                                    ' not written into the row here.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", f_AdditionalContactRef.PARENT_IDKEY)
                                    sqlcmd1 += ",PARENT_IDKEY"
                                    sqlcmd2 += ",@PARENT_IDKEY"
                                End If

                                ' A SeqNum of -1 leaves the column out. Other values are bound as
                                ' text.
                                If f_AdditionalContactRef.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", f_AdditionalContactRef.SeqNum.ToString)
                                    sqlcmd1 += ",SeqNum"
                                    sqlcmd2 += ",@SeqNum"
                                End If


                                ' For example, a contact with a name and a value only gives
                                ' "INSERT INTO additionalcontactret ( ContactName,ContactValue )
                                ' VALUES ( @ContactName,@ContactValue )".
                                sqlCmd += sqlcmd1 & " ) VALUES ( " + sqlcmd2 + " )"
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = sqlCmd

                            End With

                            ' A failure on one contact ends this customer's remaining contacts.
                            ' Contacts of the customer that were already inserted remain.
                            commandAccess.ExecuteNonQuery()

                        Next
                    Catch ex As Exception
                        ' The logged text is the last additionalcontactret statement begun for
                        ' this customer, which may be only its prefix if a value failed before
                        ' concatenation.
                        glog.LogEntry(gError, "Error Populating Access db. ListID:" & f_Cust.ListID & ". " & sqlCmd & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Access", ex.Message, "", Nothing)
                    End Try
                Else
                    ' This call also runs outside any Try in this method and is not preceded by a
                    ' cancel check. An exception from it leaves the method.
                    DeleteChildRecordFromDB("additionalcontactret", f_Cust.ListID)
                End If
            Next

            ' The contacts pass writes one contactsret row per contact. It then writes that
            ' contact's own additional contacts into additionalcontactret, after the
            ' customer-level pass has already written there.
            For Each f_Cust As Customer In _customerList

                ' An empty contacts list skips this block, and only the DeleteChildRecordFromDB
                ' call for contactsret runs for the customer, in the Else below.
                If f_Cust.contactsRetList.Count > 0 Then
                    ' This Try covers both the contact inserts and the nested additional-contact
                    ' inserts of every contact of this customer.
                    Try
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' This is called with the customer's ListID before any contact of that
                        ' customer is inserted.
                        DeleteChildRecordFromDB("contactsret", f_Cust.ListID)

                        RaiseEvent StatusEvent("Sending to database: ContactsRet")

                        Dim pos As Long = 0
                        ' max counts contacts only. The additional contacts nested under each
                        ' contact add nothing to it, so (3,3) is reported before the third
                        ' contact's own additional contacts are written.
                        Dim max As Long = f_Cust.contactsRetList.Count
                        For Each f_ContactsRet As ContactsRet In f_Cust.contactsRetList
                            pos += 1
                            RaiseEvent RecordEvent(pos, max)

                            sqlcmd1 = ""
                            sqlcmd2 = ""

                            sqlCmd = "INSERT INTO contactsret ( "

                            commandAccess = New OleDbCommand

                            With commandAccess
                                ' ListID is the only contact column appended without a leading
                                ' comma, so this block has to stay first.
                                If f_ContactsRet.ListID <> "" Then
                                    .Parameters.AddWithValue("@ListID", f_ContactsRet.ListID)
                                    sqlcmd1 += "ListID"
                                    sqlcmd2 += "@ListID"
                                End If

                                ' The date is parsed with the current culture. Unreadable text
                                ' throws and ends this customer's contacts pass.
                                If f_ContactsRet.TimeCreated <> "" Then
                                    .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(f_ContactsRet.TimeCreated))
                                    sqlcmd1 += ",TimeCreated"
                                    sqlcmd2 += ",@TimeCreated"
                                End If

                                If f_ContactsRet.TimeModified <> "" Then
                                    .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(f_ContactsRet.TimeModified))
                                    sqlcmd1 += ",TimeModified"
                                    sqlcmd2 += ",@TimeModified"
                                End If

                                If f_ContactsRet.EditSequence <> "" Then
                                    ' EditSequence is copied as text, the same as for the customer
                                    ' row.
                                    .Parameters.AddWithValue("@EditSequence", f_ContactsRet.EditSequence)
                                    sqlcmd1 += ",EditSequence"
                                    sqlcmd2 += ",@EditSequence"
                                End If

                                If f_ContactsRet.Contact <> "" Then
                                    .Parameters.AddWithValue("@Contact", f_ContactsRet.Contact)
                                    sqlcmd1 += ",Contact"
                                    sqlcmd2 += ",@Contact"
                                End If

                                If f_ContactsRet.Salutation <> "" Then
                                    .Parameters.AddWithValue("@Salutation", f_ContactsRet.Salutation)
                                    sqlcmd1 += ",Salutation"
                                    sqlcmd2 += ",@Salutation"
                                End If

                                If f_ContactsRet.FirstName <> "" Then
                                    .Parameters.AddWithValue("@FirstName", f_ContactsRet.FirstName)
                                    sqlcmd1 += ",FirstName"
                                    sqlcmd2 += ",@FirstName"
                                End If

                                If f_ContactsRet.MiddleName <> "" Then
                                    .Parameters.AddWithValue("@MiddleName", f_ContactsRet.MiddleName)
                                    sqlcmd1 += ",MiddleName"
                                    sqlcmd2 += ",@MiddleName"
                                End If

                                If f_ContactsRet.LastName <> "" Then
                                    .Parameters.AddWithValue("@LastName", f_ContactsRet.LastName)
                                    sqlcmd1 += ",LastName"
                                    sqlcmd2 += ",@LastName"
                                End If

                                If f_ContactsRet.JobTitle <> "" Then
                                    .Parameters.AddWithValue("@JobTitle", f_ContactsRet.JobTitle)
                                    sqlcmd1 += ",JobTitle"
                                    sqlcmd2 += ",@JobTitle"
                                End If

                                If f_ContactsRet.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY is taken from the contact object. This method
                                    ' does not compare it with the customer's ListID.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", f_ContactsRet.PARENT_IDKEY)
                                    sqlcmd1 += ",PARENT_IDKEY"
                                    sqlcmd2 += ",@PARENT_IDKEY"
                                End If

                                ' A SeqNum of -1 leaves the column out. Other values are bound as
                                ' text.
                                If f_ContactsRet.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", f_ContactsRet.SeqNum.ToString)
                                    sqlcmd1 += ",SeqNum"
                                    sqlcmd2 += ",@SeqNum"
                                End If


                                ' For example, a contact with ListID, FirstName and LastName gives
                                ' "INSERT INTO contactsret ( ListID,FirstName,LastName ) VALUES (
                                ' @ListID,@FirstName,@LastName )".
                                sqlCmd += sqlcmd1 & " ) VALUES ( " + sqlcmd2 + " )"
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = sqlCmd

                            End With

                            ' The contact row is inserted before its additional contacts are
                            ' handled.
                            commandAccess.ExecuteNonQuery()

                            ' This is keyed by the contact's ListID, not the customer's. It runs
                            ' for every contact, even when that contact's additional-contact list
                            ' is empty.
                            DeleteChildRecordFromDB("additionalcontactret", f_ContactsRet.ListID)
                            ' This inner loop raises no RecordEvent and checks no cancel flag. An
                            ' exception here jumps to the outer Catch, which skips the remaining
                            ' contacts of this customer.
                            For Each f_AdditionalContactRef As AdditionalContact In f_ContactsRet.additionalContactList

                                ' The lists are cleared for each nested contact, because the
                                ' contact's statement above left its own columns in them.
                                sqlcmd1 = ""
                                sqlcmd2 = ""

                                ' sqlCmd, both lists and commandAccess are reused here. This is
                                ' possible because the contact's own statement has already been
                                ' executed.
                                sqlCmd = "INSERT INTO additionalcontactret ( "

                                ' A fresh command is used for every nested contact, so each insert
                                ' carries at most its own four parameters.
                                commandAccess = New OleDbCommand

                                With commandAccess

                                    ' ContactName has to stay first because it is the only column
                                    ' without a leading comma.
                                    If f_AdditionalContactRef.ContactName <> "" Then
                                        .Parameters.AddWithValue("@ContactName", f_AdditionalContactRef.ContactName)
                                        sqlcmd1 += "ContactName"
                                        sqlcmd2 += "@ContactName"
                                    End If

                                    If f_AdditionalContactRef.ContactValue <> "" Then
                                        .Parameters.AddWithValue("@ContactValue", f_AdditionalContactRef.ContactValue)
                                        sqlcmd1 += ",ContactValue"
                                        sqlcmd2 += ",@ContactValue"
                                    End If

                                    ' The parent key comes from the nested contact object. The
                                    ' contact's ListID passed to DeleteChildRecordFromDB above is
                                    ' not copied into it by this method.
                                    If f_AdditionalContactRef.PARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", f_AdditionalContactRef.PARENT_IDKEY)
                                        sqlcmd1 += ",PARENT_IDKEY"
                                        sqlcmd2 += ",@PARENT_IDKEY"
                                    End If

                                    ' A SeqNum of -1 leaves the column out. Other values are bound
                                    ' as text.
                                    If f_AdditionalContactRef.SeqNum <> -1 Then
                                        .Parameters.AddWithValue("@SeqNum", f_AdditionalContactRef.SeqNum.ToString)
                                        sqlcmd1 += ",SeqNum"
                                        sqlcmd2 += ",@SeqNum"
                                    End If


                                    sqlCmd += sqlcmd1 & " ) VALUES ( " + sqlcmd2 + " )"
                                    .Connection = oConnAccess
                                    .CommandType = CommandType.Text
                                    .CommandText = sqlCmd

                                End With

                                ' Each nested insert runs at once. A failure here ends both the
                                ' nested loop and the customer's remaining contacts, and rows
                                ' already inserted stay.
                                commandAccess.ExecuteNonQuery()

                            Next

                        Next

                    Catch ex As Exception
                        ' The log names the customer's ListID. A failure in a contact or in one of
                        ' its additional contacts shows up under the same customer.
                        glog.LogEntry(gError, "Error Populating Access db. ListID:" & f_Cust.ListID & ". " & sqlCmd & " " & ex.Message, gMyName, False)
                        ' Only the customer's ListID and the last statement text appear in the
                        ' log. Neither the contact nor the nested entry that failed is named.
                        NewError(TableNameQB, "Populating Access", ex.Message, "", Nothing)
                    End Try
                Else
                    ' As in the other passes, this call runs outside any Try in this method and
                    ' without a cancel check.
                    DeleteChildRecordFromDB("contactsret", f_Cust.ListID)
                End If
            Next

            ' This notes pass runs last, after the contacts pass has finished for every customer.
            For Each f_Cust As Customer In _customerList

                ' An empty notes list skips this block, and only DeleteChildRecordFromDB is
                ' called for the customer, in the Else below.
                If f_Cust.additionalNotesRetList.Count > 0 Then
                    ' One Try covers the cancel check, the delete and every note insert for this
                    ' customer.
                    Try
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' This is called with the customer's ListID before any of that customer's
                        ' notes are inserted.
                        DeleteChildRecordFromDB("additionalnotesret", f_Cust.ListID)

                        RaiseEvent StatusEvent("Sending to database: AdditionalNotesRet")

                        ' Progress counts this customer's notes only, starting at 1.
                        Dim pos As Long = 0
                        Dim max As Long = f_Cust.additionalNotesRetList.Count
                        ' Each note gets its own command and freshly cleared lists before its
                        ' columns are appended.
                        For Each f_AdditionalNotesRet As AdditionalNotesRet In f_Cust.additionalNotesRetList
                            pos += 1
                            RaiseEvent RecordEvent(pos, max)

                            sqlcmd1 = ""
                            sqlcmd2 = ""

                            sqlCmd = "INSERT INTO additionalnotesret ( "

                            commandAccess = New OleDbCommand

                            With commandAccess
                                .Parameters.Clear()

                                ' NoteID is the only column appended without a leading comma, so
                                ' this block has to stay first.
                                If f_AdditionalNotesRet.NoteID <> "" Then
                                    ' Integer.Parse accepts whole numbers only. For example, "12"
                                    ' gives 12, while non-numeric text or a value beyond the Int32
                                    ' range throws.
                                    .Parameters.AddWithValue("@NoteID", Integer.Parse(f_AdditionalNotesRet.NoteID))
                                    sqlcmd1 += "NoteID"
                                    sqlcmd2 += "@NoteID"
                                End If

                                If f_AdditionalNotesRet.DateNote <> "" Then
                                    ' DateNote is parsed with the current culture. Text it cannot
                                    ' read throws and ends this customer's notes pass.
                                    .Parameters.AddWithValue("@DateNote", Convert.ToDateTime(f_AdditionalNotesRet.DateNote))
                                    sqlcmd1 += ",DateNote"
                                    sqlcmd2 += ",@DateNote"
                                End If


                                If f_AdditionalNotesRet.Notes <> "" Then
                                    ' The note text is written exactly as received, with no
                                    ' trimming.
                                    .Parameters.AddWithValue("@Notes", f_AdditionalNotesRet.Notes)
                                    sqlcmd1 += ",Notes"
                                    sqlcmd2 += ",@Notes"
                                End If

                                If f_AdditionalNotesRet.PARENT_IDKEY <> "" Then
                                    ' The parent key comes from the note object and is omitted
                                    ' when it is empty.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", f_AdditionalNotesRet.PARENT_IDKEY)
                                    sqlcmd1 += ",PARENT_IDKEY"
                                    sqlcmd2 += ",@PARENT_IDKEY"
                                End If

                                ' A SeqNum of -1 leaves the column out. Other values are bound as
                                ' text.
                                If f_AdditionalNotesRet.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", f_AdditionalNotesRet.SeqNum.ToString)
                                    sqlcmd1 += ",SeqNum"
                                    sqlcmd2 += ",@SeqNum"
                                End If


                                ' For example, a note with NoteID and Notes only gives "INSERT
                                ' INTO additionalnotesret ( NoteID,Notes ) VALUES ( @NoteID,@Notes
                                ' )".
                                sqlCmd += sqlcmd1 & " ) VALUES ( " + sqlcmd2 + " )"
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = sqlCmd

                            End With

                            ' Notes are inserted one statement at a time. Earlier notes of the
                            ' same customer remain if a later one fails.
                            commandAccess.ExecuteNonQuery()

                        Next
                    Catch ex As Exception
                        ' One failed note skips the remaining notes of this customer. The pass
                        ' then moves on to the next customer.
                        glog.LogEntry(gError, "Error Populating Access db. ListID:" & f_Cust.ListID & ". " & sqlCmd & " " & ex.Message, gMyName, False)
                        ' As in the other passes, only ex.Message reaches NewError, together with
                        ' TableNameQB and the fixed label "Populating Access".
                        NewError(TableNameQB, "Populating Access", ex.Message, "", Nothing)
                    End Try
                Else
                    ' This call runs outside any Try in this method and without a cancel check, so
                    ' an exception from it reaches the caller.
                    DeleteChildRecordFromDB("additionalnotesret", f_Cust.ListID)
                End If
            Next

        End If
    End Sub

End Class
