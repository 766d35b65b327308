Imports Oracle.ManagedDataAccess.Client

Partial Public Class Customers
    ''' <summary>
    ''' Writes every customer in the list to the customer table and then, if enabled, rewrites their
    ''' child rows. Each customer is checked by ListID and is then either updated or inserted. Only
    ''' non-empty fields take part in either statement. A failure on one customer is logged and the
    ''' loop moves on to the next. Cancellation is checked before each customer and before each
    ''' child list. Work already sent stays in the database when the method stops. The child tables
    ''' are filled in separate passes after every customer row has been attempted.
    ''' </summary>
    Private Sub OracleServerPopulate(ByVal _customerList As List(Of Customer))
        ' sSQLCmd holds only the text of the existence query. The other three strings are shared
        ' by the customer statements and by every child-table pass, so each block that uses them
        ' sets them again first. sSQLIndex is declared here, outside the Try, so each Catch can
        ' put the statement built so far into its log line. When a date or decimal parse throws
        ' while parameters are still being added, that text stops partway through and shows how
        ' far the build had got.
        Dim sSQLCmd As String = ""
        ' sSQLIndex grows one clause at a time. In the update branch it holds the whole statement
        ' as it is built. In the insert branches it holds only the opening 'INSERT INTO table ( '
        ' until the field and value lists are joined to it at the end.
        Dim sSQLIndex As String = ""
        ' sSQLFields and sSQLValues are the two halves of an INSERT: the column list and the
        ' placeholder list that matches it. Every insert block clears both before use, so no
        ' column from an earlier customer or child row leaks into the next statement.
        Dim sSQLFields As String = ""
        Dim sSQLValues As String = ""
        ' check to see if we have an entry in the db
        Dim sID As Object = 0
        ' Customers are handled strictly in list order, with up to two statements each: the
        ' optional COUNT lookup and then one UPDATE or INSERT. Nothing in this method opens or
        ' closes oConnOracle, so the connection must be open before the call and is left open
        ' afterwards. With an empty list this loop does nothing, and the child-table passes below
        ' then have no customers to visit either.
        For Each oRecord In _customerList
            ' The Try covers all the work for one customer, from the cancel check to the counters.
            ' Any exception, whether from parsing a field, adding a parameter or running SQL, ends
            ' work on this customer only, and the For Each carries on with the next. The
            ' customer's write is a single statement and runs last, so a failure before it leaves
            ' this customer's row exactly as it was.
            Try
                ' Raised for every customer before the cancel check. The status line therefore
                ' updates even on the record where the cancel is noticed.
                RaiseEvent StatusEvent("Sending to database: Customer")
                ' Cancel is checked once per customer, before any SQL for that customer runs.
                ' Customers written earlier stay written. Exit Sub also skips all four child-table
                ' passes below, so no child rows are rewritten after a cancel here.
                If gCancel Then
                    ' RaiseEvent calls the handlers synchronously, so they have all finished
                    ' before Exit Sub leaves the method. No exception is involved, so the Catch
                    ' below does not run on this path.
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' Counts customers attempted, including ones that later fail inside the Catch. The
                ' total lives outside this method and is not reset here, so it keeps growing
                ' across calls.
                gRecordSent = gRecordSent + 1
                ' Raised before any SQL for this customer, so a listener sees, for example, 5 of
                ' 20 even when the fifth customer then fails. This pair reports progress across
                ' all customers. The child-table passes later reuse the same event with numbers
                ' that count within a single list.
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' The existence lookup runs only when gSupportUserDataField is True, gAppendData
                ' is an empty string or a refresh is writing. In every other case sID is not refreshed for this customer
                ' and keeps its earlier value.
                If (gSupportUserDataField = True) Or (gAppendData = "") Or mRefreshing Then
                    ' ListID is bound as a parameter rather than concatenated, so its text is
                    ' never parsed as SQL. The table name is a fixed literal.
                    sSQLCmd = "SELECT COUNT(*) FROM " & "customer" & " WHERE ListID = :ListID"
                    ' The query text and the connection are given to the constructor, so the
                    ' command is ready once its one parameter is added. With a single parameter,
                    ' its position and its name agree, and the default positional binding cannot
                    ' misplace it.
                    commandOracle = New OracleCommand(sSQLCmd, oConnOracle)
                    ' An empty ListID is treated by Oracle as NULL, and a comparison with NULL is
                    ' never true. An empty ListID therefore counts 0 rows, and the customer takes
                    ' the insert branch.
                    commandOracle.Parameters.Add(New OracleParameter("ListID", oRecord.ListID))
                    ' ExecuteScalar returns the first column of the first row. For COUNT(*) that
                    ' is always a single number, even when no row matches, so a customer with no
                    ' stored row yields 0 here rather than an empty result. The value replaces
                    ' whatever sID held from the previous customer.
                    sID = commandOracle.ExecuteScalar()
                    ' Disposed straight after the read, before commandOracle is reassigned for the
                    ' write. The lookup command therefore does not stay alive into the UPDATE or
                    ' INSERT step.
                    commandOracle.Dispose()
                End If
                ' COUNT(*) comes back boxed in an Object, and this comparison is resolved
                ' late-bound at run time. Any count above zero takes the UPDATE path. A count of 2
                ' or more also goes this way, and the WHERE clause then updates every row carrying
                ' this ListID.
                If sID > 0 Then
                    ' we have a duplicate TxnID
                    sSQLIndex = "UPDATE " & "customer" & " Set "
                    ' ODP.NET binds parameters by position unless BindByName is set, and this
                    ' command leaves it at its default. The names given to each OracleParameter
                    ' are therefore only labels. The first parameter added fills the first
                    ' placeholder in the text, the second fills the second, and so on. Each block
                    ' below adds its parameter and appends its placeholder in the same step, which
                    ' keeps the two in matching order. A new column must follow the same pairing.
                    ' A parameter added without its placeholder, or the reverse, would shift every
                    ' later value into the wrong column or leave the counts unequal.
                    commandOracle = New OracleCommand
                    ' The With block fills the new command's parameter collection first. The text
                    ' that holds the placeholders is assigned only at the end, so the order of the
                    ' Parameters.Add calls alone decides which value lands in which column.
                    With commandOracle
                        ' TimeCreated is the only SET assignment written without a leading comma,
                        ' so it has to stay first in this list. Every later field adds its own
                        ' comma before its assignment. Convert.ToDateTime parses with the current
                        ' culture. A string it cannot read throws a FormatException, and the Catch
                        ' at the end of the loop turns that into a logged error for this customer
                        ' alone.
                        If oRecord.TimeCreated <> "" Then
                            ' Worked example: with TimeCreated set, the text becomes 'UPDATE
                            ' customer Set TimeCreated=:TimeCreated' and the collection holds one
                            ' parameter. The value is bound as a DateTime produced by the parse,
                            ' not as the record's original text.
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(oRecord.TimeCreated)))
                            sSQLIndex = sSQLIndex & "TimeCreated=:TimeCreated"
                        End If
                        ' A field holding an empty string is left out of the SET list entirely. An
                        ' empty value in the source therefore leaves the stored column as it was
                        ' instead of clearing it. Once a column has a value in Oracle, this path
                        ' cannot blank it. The same rule holds for every optional field that
                        ' follows.
                        If oRecord.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(oRecord.TimeModified)))
                            ' Continuing the example, with TimeModified also set the text reads
                            ' 'UPDATE customer Set
                            ' TimeCreated=:TimeCreated,TimeModified=:TimeModified', and the two
                            ' parameters sit in the same order as their placeholders. Had
                            ' TimeCreated been empty, the text would read 'UPDATE customer Set
                            ' ,TimeModified=:TimeModified' until the Replace after LSData removes
                            ' the stray comma.
                            sSQLIndex = sSQLIndex & ",TimeModified=:TimeModified"
                        End If
                        If oRecord.EditSequence <> "" Then
                            ' EditSequence and the other plain text fields are bound exactly as
                            ' the record holds them, with no trimming or length check in this
                            ' method. A value longer than its column makes Oracle reject the whole
                            ' UPDATE when it runs, and the Catch then handles this customer.
                            .Parameters.Add(New OracleParameter("EditSequence", oRecord.EditSequence))
                            sSQLIndex = sSQLIndex & ",EditSequence=:EditSequence"
                        End If
                        If oRecord.Name <> "" Then
                            ' Each test uses Visual Basic string comparison, in which a Nothing
                            ' string equals the empty string. A property that is Nothing is
                            ' therefore skipped in the same way as one holding an empty string,
                            ' and its column is not named in the statement.
                            .Parameters.Add(New OracleParameter("Name", oRecord.Name))
                            sSQLIndex = sSQLIndex & ",Name=:Name"
                        End If
                        If oRecord.FullName <> "" Then
                            ' FullName is tested on its own, apart from Name. An update can change
                            ' one and keep the other as stored, and this method never derives one
                            ' value from the other.
                            .Parameters.Add(New OracleParameter("FullName", oRecord.FullName))
                            sSQLIndex = sSQLIndex & ",FullName=:FullName"
                        End If
                        If oRecord.IsActive <> "" Then
                            ' IsActive is passed as the record's text and is not converted to a
                            ' Boolean or a number here. Any conversion the column needs is left to
                            ' the database when the statement runs.
                            .Parameters.Add(New OracleParameter("IsActive", oRecord.IsActive))
                            sSQLIndex = sSQLIndex & ",IsActive=:IsActive"
                        End If
                        If oRecord.ClassRef_ListID <> "" Then
                            ' Each Ref pair, a ListID and a FullName, is written column by column.
                            ' If a record carries only ClassRef_FullName, the update changes that
                            ' column and keeps the stored ClassRef_ListID, so the two columns of a
                            ' pair are not forced to change together.
                            .Parameters.Add(New OracleParameter("ClassRef_ListID", oRecord.ClassRef_ListID))
                            sSQLIndex = sSQLIndex & ",ClassRef_ListID=:ClassRef_ListID"
                        End If
                        If oRecord.ClassRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_FullName", oRecord.ClassRef_FullName))
                            sSQLIndex = sSQLIndex & ",ClassRef_FullName=:ClassRef_FullName"
                        End If
                        If oRecord.ParentRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ParentRef_ListID", oRecord.ParentRef_ListID))
                            sSQLIndex = sSQLIndex & ",ParentRef_ListID=:ParentRef_ListID"
                        End If
                        If oRecord.ParentRef_FullName <> "" Then
                            ' ParentRef_ListID and ParentRef_FullName are written as given. No
                            ' lookup of the parent is made here, so the position of the parent in
                            ' the list has no effect on what is stored.
                            .Parameters.Add(New OracleParameter("ParentRef_FullName", oRecord.ParentRef_FullName))
                            sSQLIndex = sSQLIndex & ",ParentRef_FullName=:ParentRef_FullName"
                        End If
                        If oRecord.Sublevel <> "" Then
                            ' Sublevel is also sent as text. A value the column cannot convert
                            ' raises a database error only when ExecuteNonQuery runs. That comes
                            ' later than the date and decimal parses, which fail while the
                            ' parameters are still being built.
                            .Parameters.Add(New OracleParameter("Sublevel", oRecord.Sublevel))
                            sSQLIndex = sSQLIndex & ",Sublevel=:Sublevel"
                        End If
                        If oRecord.CompanyName <> "" Then
                            .Parameters.Add(New OracleParameter("CompanyName", oRecord.CompanyName))
                            sSQLIndex = sSQLIndex & ",CompanyName=:CompanyName"
                        End If
                        If oRecord.Salutation <> "" Then
                            .Parameters.Add(New OracleParameter("Salutation", oRecord.Salutation))
                            sSQLIndex = sSQLIndex & ",Salutation=:Salutation"
                        End If
                        If oRecord.FirstName <> "" Then
                            ' The name parts, Salutation, FirstName, MiddleName, LastName and
                            ' Suffix, are independent columns. An update that carries only
                            ' LastName leaves the stored first and middle names in place.
                            .Parameters.Add(New OracleParameter("FirstName", oRecord.FirstName))
                            sSQLIndex = sSQLIndex & ",FirstName=:FirstName"
                        End If
                        If oRecord.MiddleName <> "" Then
                            .Parameters.Add(New OracleParameter("MiddleName", oRecord.MiddleName))
                            sSQLIndex = sSQLIndex & ",MiddleName=:MiddleName"
                        End If
                        If oRecord.LastName <> "" Then
                            .Parameters.Add(New OracleParameter("LastName", oRecord.LastName))
                            sSQLIndex = sSQLIndex & ",LastName=:LastName"
                        End If
                        If oRecord.Suffix <> "" Then
                            .Parameters.Add(New OracleParameter("Suffix", oRecord.Suffix))
                            sSQLIndex = sSQLIndex & ",Suffix=:Suffix"
                        End If
                        If oRecord.PrintAs <> "" Then
                            .Parameters.Add(New OracleParameter("PrintAs", oRecord.PrintAs))
                            sSQLIndex = sSQLIndex & ",PrintAs=:PrintAs"
                        End If
                        If oRecord.BillAddress_Addr1 <> "" Then
                            ' The five bill-to lines, city, state, postal code, country and note
                            ' are each written only when set. An update that carries only
                            ' BillAddress_City rewrites the city and keeps the old street lines,
                            ' so a stored address can combine lines from different sends.
                            .Parameters.Add(New OracleParameter("BillAddress_Addr1", oRecord.BillAddress_Addr1))
                            sSQLIndex = sSQLIndex & ",BillAddress_Addr1=:BillAddress_Addr1"
                        End If
                        If oRecord.BillAddress_Addr2 <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Addr2", oRecord.BillAddress_Addr2))
                            sSQLIndex = sSQLIndex & ",BillAddress_Addr2=:BillAddress_Addr2"
                        End If
                        If oRecord.BillAddress_Addr3 <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Addr3", oRecord.BillAddress_Addr3))
                            sSQLIndex = sSQLIndex & ",BillAddress_Addr3=:BillAddress_Addr3"
                        End If
                        If oRecord.BillAddress_Addr4 <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Addr4", oRecord.BillAddress_Addr4))
                            sSQLIndex = sSQLIndex & ",BillAddress_Addr4=:BillAddress_Addr4"
                        End If
                        If oRecord.BillAddress_Addr5 <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Addr5", oRecord.BillAddress_Addr5))
                            sSQLIndex = sSQLIndex & ",BillAddress_Addr5=:BillAddress_Addr5"
                        End If
                        If oRecord.BillAddress_City <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_City", oRecord.BillAddress_City))
                            sSQLIndex = sSQLIndex & ",BillAddress_City=:BillAddress_City"
                        End If
                        If oRecord.BillAddress_State <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_State", oRecord.BillAddress_State))
                            sSQLIndex = sSQLIndex & ",BillAddress_State=:BillAddress_State"
                        End If
                        If oRecord.BillAddress_PostalCode <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_PostalCode", oRecord.BillAddress_PostalCode))
                            sSQLIndex = sSQLIndex & ",BillAddress_PostalCode=:BillAddress_PostalCode"
                        End If
                        If oRecord.BillAddress_Country <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Country", oRecord.BillAddress_Country))
                            sSQLIndex = sSQLIndex & ",BillAddress_Country=:BillAddress_Country"
                        End If
                        If oRecord.BillAddress_Note <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Note", oRecord.BillAddress_Note))
                            sSQLIndex = sSQLIndex & ",BillAddress_Note=:BillAddress_Note"
                        End If
                        If oRecord.ShipAddress_Addr1 <> "" Then
                            ' The ship-to columns follow the same per-column rule as the bill-to
                            ' block. These are columns of the customer row itself. The rows in
                            ' shiptoaddressret are written separately in the first child pass,
                            ' which does not read these columns.
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr1", oRecord.ShipAddress_Addr1))
                            sSQLIndex = sSQLIndex & ",ShipAddress_Addr1=:ShipAddress_Addr1"
                        End If
                        If oRecord.ShipAddress_Addr2 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr2", oRecord.ShipAddress_Addr2))
                            sSQLIndex = sSQLIndex & ",ShipAddress_Addr2=:ShipAddress_Addr2"
                        End If
                        If oRecord.ShipAddress_Addr3 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr3", oRecord.ShipAddress_Addr3))
                            sSQLIndex = sSQLIndex & ",ShipAddress_Addr3=:ShipAddress_Addr3"
                        End If
                        If oRecord.ShipAddress_Addr4 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr4", oRecord.ShipAddress_Addr4))
                            sSQLIndex = sSQLIndex & ",ShipAddress_Addr4=:ShipAddress_Addr4"
                        End If
                        If oRecord.ShipAddress_Addr5 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr5", oRecord.ShipAddress_Addr5))
                            sSQLIndex = sSQLIndex & ",ShipAddress_Addr5=:ShipAddress_Addr5"
                        End If
                        If oRecord.ShipAddress_City <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_City", oRecord.ShipAddress_City))
                            sSQLIndex = sSQLIndex & ",ShipAddress_City=:ShipAddress_City"
                        End If
                        If oRecord.ShipAddress_State <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_State", oRecord.ShipAddress_State))
                            sSQLIndex = sSQLIndex & ",ShipAddress_State=:ShipAddress_State"
                        End If
                        If oRecord.ShipAddress_PostalCode <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_PostalCode", oRecord.ShipAddress_PostalCode))
                            sSQLIndex = sSQLIndex & ",ShipAddress_PostalCode=:ShipAddress_PostalCode"
                        End If
                        If oRecord.ShipAddress_Country <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Country", oRecord.ShipAddress_Country))
                            sSQLIndex = sSQLIndex & ",ShipAddress_Country=:ShipAddress_Country"
                        End If
                        If oRecord.ShipAddress_Note <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Note", oRecord.ShipAddress_Note))
                            sSQLIndex = sSQLIndex & ",ShipAddress_Note=:ShipAddress_Note"
                        End If
                        If oRecord.Phone <> "" Then
                            ' For a record whose only non-empty fields are Phone and Email, the
                            ' text at this point is 'UPDATE customer Set ,Phone=:Phone'. It later
                            ' becomes 'UPDATE customer Set
                            ' Phone=:Phone,Email=:Email,LSData=:LSData WHERE ListID=:ListID', with
                            ' four parameters bound in that order.
                            .Parameters.Add(New OracleParameter("Phone", oRecord.Phone))
                            sSQLIndex = sSQLIndex & ",Phone=:Phone"
                        End If
                        If oRecord.Mobile <> "" Then
                            .Parameters.Add(New OracleParameter("Mobile", oRecord.Mobile))
                            sSQLIndex = sSQLIndex & ",Mobile=:Mobile"
                        End If
                        If oRecord.Pager <> "" Then
                            .Parameters.Add(New OracleParameter("Pager", oRecord.Pager))
                            sSQLIndex = sSQLIndex & ",Pager=:Pager"
                        End If
                        If oRecord.AltPhone <> "" Then
                            .Parameters.Add(New OracleParameter("AltPhone", oRecord.AltPhone))
                            sSQLIndex = sSQLIndex & ",AltPhone=:AltPhone"
                        End If
                        If oRecord.Fax <> "" Then
                            .Parameters.Add(New OracleParameter("Fax", oRecord.Fax))
                            sSQLIndex = sSQLIndex & ",Fax=:Fax"
                        End If
                        If oRecord.Email <> "" Then
                            .Parameters.Add(New OracleParameter("Email", oRecord.Email))
                            sSQLIndex = sSQLIndex & ",Email=:Email"
                        End If
                        If oRecord.Contact <> "" Then
                            .Parameters.Add(New OracleParameter("Contact", oRecord.Contact))
                            sSQLIndex = sSQLIndex & ",Contact=:Contact"
                        End If
                        If oRecord.AltContact <> "" Then
                            .Parameters.Add(New OracleParameter("AltContact", oRecord.AltContact))
                            sSQLIndex = sSQLIndex & ",AltContact=:AltContact"
                        End If
                        If oRecord.CustomerTypeRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CustomerTypeRef_ListID", oRecord.CustomerTypeRef_ListID))
                            sSQLIndex = sSQLIndex & ",CustomerTypeRef_ListID=:CustomerTypeRef_ListID"
                        End If
                        If oRecord.CustomerTypeRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CustomerTypeRef_FullName", oRecord.CustomerTypeRef_FullName))
                            sSQLIndex = sSQLIndex & ",CustomerTypeRef_FullName=:CustomerTypeRef_FullName"
                        End If
                        If oRecord.TermsRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("TermsRef_ListID", oRecord.TermsRef_ListID))
                            sSQLIndex = sSQLIndex & ",TermsRef_ListID=:TermsRef_ListID"
                        End If
                        If oRecord.TermsRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("TermsRef_FullName", oRecord.TermsRef_FullName))
                            sSQLIndex = sSQLIndex & ",TermsRef_FullName=:TermsRef_FullName"
                        End If
                        If oRecord.SalesRepRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("SalesRepRef_ListID", oRecord.SalesRepRef_ListID))
                            sSQLIndex = sSQLIndex & ",SalesRepRef_ListID=:SalesRepRef_ListID"
                        End If
                        If oRecord.SalesRepRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("SalesRepRef_FullName", oRecord.SalesRepRef_FullName))
                            sSQLIndex = sSQLIndex & ",SalesRepRef_FullName=:SalesRepRef_FullName"
                        End If
                        ' Convert.ToDecimal uses the invariant culture's separators, so "1,234.50"
                        ' reads as 1234.50 on any machine. Text that does not parse throws, and
                        ' the whole customer is then skipped by the Catch.
                        If oRecord.Balance <> "" Then
                            .Parameters.Add(New OracleParameter("Balance", Convert.ToDecimal(oRecord.Balance, Globalization.CultureInfo.InvariantCulture)))
                            sSQLIndex = sSQLIndex & ",Balance=:Balance"
                        End If
                        ' Parsed with the current culture like the other dates. A value that
                        ' cannot be read aborts this customer's update and leaves its row
                        ' unchanged.
                        If oRecord.OpenBalanceDate <> "" Then
                            .Parameters.Add(New OracleParameter("OpenBalanceDate", Convert.ToDateTime(oRecord.OpenBalanceDate)))
                            sSQLIndex = sSQLIndex & ",OpenBalanceDate=:OpenBalanceDate"
                        End If
                        ' Same invariant-culture parse as Balance. A failure here abandons this
                        ' customer before the statement is ever executed.
                        If oRecord.TotalBalance <> "" Then
                            .Parameters.Add(New OracleParameter("TotalBalance", Convert.ToDecimal(oRecord.TotalBalance, Globalization.CultureInfo.InvariantCulture)))
                            sSQLIndex = sSQLIndex & ",TotalBalance=:TotalBalance"
                        End If
                        If oRecord.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", oRecord.SalesTaxCodeRef_ListID))
                            sSQLIndex = sSQLIndex & ",SalesTaxCodeRef_ListID=:SalesTaxCodeRef_ListID"
                        End If
                        If oRecord.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", oRecord.SalesTaxCodeRef_FullName))
                            sSQLIndex = sSQLIndex & ",SalesTaxCodeRef_FullName=:SalesTaxCodeRef_FullName"
                        End If
                        If oRecord.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ItemSalesTaxRef_ListID", oRecord.ItemSalesTaxRef_ListID))
                            sSQLIndex = sSQLIndex & ",ItemSalesTaxRef_ListID=:ItemSalesTaxRef_ListID"
                        End If
                        If oRecord.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ItemSalesTaxRef_FullName", oRecord.ItemSalesTaxRef_FullName))
                            sSQLIndex = sSQLIndex & ",ItemSalesTaxRef_FullName=:ItemSalesTaxRef_FullName"
                        End If
                        If oRecord.SalesTaxCountry <> "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxCountry", oRecord.SalesTaxCountry))
                            sSQLIndex = sSQLIndex & ",SalesTaxCountry=:SalesTaxCountry"
                        End If
                        If oRecord.ResaleNumber <> "" Then
                            .Parameters.Add(New OracleParameter("ResaleNumber", oRecord.ResaleNumber))
                            sSQLIndex = sSQLIndex & ",ResaleNumber=:ResaleNumber"
                        End If
                        If oRecord.AccountNumber <> "" Then
                            ' AccountNumber stays text, so a value such as '0042' reaches the
                            ' database with its leading zeros. Only the column's own type could
                            ' change that.
                            .Parameters.Add(New OracleParameter("AccountNumber", oRecord.AccountNumber))
                            sSQLIndex = sSQLIndex & ",AccountNumber=:AccountNumber"
                        End If
                        ' Same decimal parse as Balance and TotalBalance. A non-numeric value
                        ' abandons this customer before any SQL is sent.
                        If oRecord.CreditLimit <> "" Then
                            .Parameters.Add(New OracleParameter("CreditLimit", Convert.ToDecimal(oRecord.CreditLimit, Globalization.CultureInfo.InvariantCulture)))
                            sSQLIndex = sSQLIndex & ",CreditLimit=:CreditLimit"
                        End If
                        If oRecord.PFDPaymentMethodRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("PFDPaymentMethodRef_ListID", oRecord.PFDPaymentMethodRef_ListID))
                            sSQLIndex = sSQLIndex & ",PFDPaymentMethodRef_ListID=:PFDPaymentMethodRef_ListID"
                        End If
                        If oRecord.PFDPaymentMethodRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("PFDPaymentMethodRef_FullName", oRecord.PFDPaymentMethodRef_FullName))
                            sSQLIndex = sSQLIndex & ",PFDPaymentMethodRef_FullName=:PFDPaymentMethodRef_FullName"
                        End If
                        If oRecord.CreditCardNumber <> "" Then
                            ' The card number, the expiry month and year, the name on the card,
                            ' the card address and the card postal code are bound as the record's
                            ' text. This method applies no masking or format check to them.
                            .Parameters.Add(New OracleParameter("CreditCardNumber", oRecord.CreditCardNumber))
                            sSQLIndex = sSQLIndex & ",CreditCardNumber=:CreditCardNumber"
                        End If
                        If oRecord.ExpirationMonth <> "" Then
                            ' ExpirationMonth and ExpirationYear are strings here, and they are
                            ' not converted to numbers before binding. A month such as '07'
                            ' reaches the database as that exact text.
                            .Parameters.Add(New OracleParameter("ExpirationMonth", oRecord.ExpirationMonth))
                            sSQLIndex = sSQLIndex & ",ExpirationMonth=:ExpirationMonth"
                        End If
                        If oRecord.ExpirationYear <> "" Then
                            .Parameters.Add(New OracleParameter("ExpirationYear", oRecord.ExpirationYear))
                            sSQLIndex = sSQLIndex & ",ExpirationYear=:ExpirationYear"
                        End If
                        If oRecord.NameOnCard <> "" Then
                            .Parameters.Add(New OracleParameter("NameOnCard", oRecord.NameOnCard))
                            sSQLIndex = sSQLIndex & ",NameOnCard=:NameOnCard"
                        End If
                        If oRecord.CreditCardAddress <> "" Then
                            .Parameters.Add(New OracleParameter("CreditCardAddress", oRecord.CreditCardAddress))
                            sSQLIndex = sSQLIndex & ",CreditCardAddress=:CreditCardAddress"
                        End If
                        If oRecord.CreditCardPostalCode <> "" Then
                            .Parameters.Add(New OracleParameter("CreditCardPostalCode", oRecord.CreditCardPostalCode))
                            sSQLIndex = sSQLIndex & ",CreditCardPostalCode=:CreditCardPostalCode"
                        End If
                        If oRecord.JobStatus <> "" Then
                            .Parameters.Add(New OracleParameter("JobStatus", oRecord.JobStatus))
                            sSQLIndex = sSQLIndex & ",JobStatus=:JobStatus"
                        End If
                        ' The three job dates below are parsed with the current culture. Any one
                        ' of them failing stops the update for this customer.
                        If oRecord.JobStartDate <> "" Then
                            .Parameters.Add(New OracleParameter("JobStartDate", Convert.ToDateTime(oRecord.JobStartDate)))
                            sSQLIndex = sSQLIndex & ",JobStartDate=:JobStartDate"
                        End If
                        If oRecord.JobProjectedEndDate <> "" Then
                            ' The dates are parsed one after another as the parameters are added.
                            ' If JobStartDate parses but JobProjectedEndDate does not, the
                            ' exception is thrown here, and none of the parameters gathered so far
                            ' is ever sent.
                            .Parameters.Add(New OracleParameter("JobProjectedEndDate", Convert.ToDateTime(oRecord.JobProjectedEndDate)))
                            sSQLIndex = sSQLIndex & ",JobProjectedEndDate=:JobProjectedEndDate"
                        End If
                        If oRecord.JobEndDate <> "" Then
                            .Parameters.Add(New OracleParameter("JobEndDate", Convert.ToDateTime(oRecord.JobEndDate)))
                            sSQLIndex = sSQLIndex & ",JobEndDate=:JobEndDate"
                        End If
                        If oRecord.JobDesc <> "" Then
                            .Parameters.Add(New OracleParameter("JobDesc", oRecord.JobDesc))
                            sSQLIndex = sSQLIndex & ",JobDesc=:JobDesc"
                        End If
                        If oRecord.JobTypeRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("JobTypeRef_ListID", oRecord.JobTypeRef_ListID))
                            sSQLIndex = sSQLIndex & ",JobTypeRef_ListID=:JobTypeRef_ListID"
                        End If
                        If oRecord.JobTypeRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("JobTypeRef_FullName", oRecord.JobTypeRef_FullName))
                            sSQLIndex = sSQLIndex & ",JobTypeRef_FullName=:JobTypeRef_FullName"
                        End If
                        If oRecord.Notes <> "" Then
                            .Parameters.Add(New OracleParameter("Notes", oRecord.Notes))
                            sSQLIndex = sSQLIndex & ",Notes=:Notes"
                        End If
                        If oRecord.PriceLevelRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("PriceLevelRef_ListID", oRecord.PriceLevelRef_ListID))
                            sSQLIndex = sSQLIndex & ",PriceLevelRef_ListID=:PriceLevelRef_ListID"
                        End If
                        If oRecord.PriceLevelRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("PriceLevelRef_FullName", oRecord.PriceLevelRef_FullName))
                            sSQLIndex = sSQLIndex & ",PriceLevelRef_FullName=:PriceLevelRef_FullName"
                        End If
                        If oRecord.ExternalGUID <> "" Then
                            ' ExternalGUID is passed as a string, not as a Guid. The stored form
                            ' is exactly the text the record holds, including its case and any
                            ' braces.
                            .Parameters.Add(New OracleParameter("ExternalGUID", oRecord.ExternalGUID))
                            sSQLIndex = sSQLIndex & ",ExternalGUID=:ExternalGUID"
                        End If
                        If oRecord.TaxRegistrationNumber <> "" Then
                            .Parameters.Add(New OracleParameter("TaxRegistrationNumber", oRecord.TaxRegistrationNumber))
                            sSQLIndex = sSQLIndex & ",TaxRegistrationNumber=:TaxRegistrationNumber"
                        End If
                        If oRecord.CurrencyRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_ListID", oRecord.CurrencyRef_ListID))
                            sSQLIndex = sSQLIndex & ",CurrencyRef_ListID=:CurrencyRef_ListID"
                        End If
                        If oRecord.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_FullName", oRecord.CurrencyRef_FullName))
                            sSQLIndex = sSQLIndex & ",CurrencyRef_FullName=:CurrencyRef_FullName"
                        End If
                        If oRecord.DeliveryMethod <> "" Then
                            .Parameters.Add(New OracleParameter("DeliveryMethod", oRecord.DeliveryMethod))
                            sSQLIndex = sSQLIndex & ",DeliveryMethod=:DeliveryMethod"
                        End If
                        If oRecord.JobTitle <> "" Then
                            .Parameters.Add(New OracleParameter("JobTitle", oRecord.JobTitle))
                            sSQLIndex = sSQLIndex & ",JobTitle=:JobTitle"
                        End If
                        If oRecord.Cc <> "" Then
                            .Parameters.Add(New OracleParameter("Cc", oRecord.Cc))
                            sSQLIndex = sSQLIndex & ",Cc=:Cc"
                        End If
                        If oRecord.PreferredDeliveryMethod <> "" Then
                            .Parameters.Add(New OracleParameter("PreferredDeliveryMethod", oRecord.PreferredDeliveryMethod))
                            sSQLIndex = sSQLIndex & ",PreferredDeliveryMethod=:PreferredDeliveryMethod"
                        End If
                        If oRecord.CustomField1 <> "" Then
                            ' Custom fields 1 to 15 each follow the skip-when-empty rule. Each one
                            ' that is set adds exactly one parameter and one assignment, so a
                            ' record with all fifteen set contributes fifteen parameters at this
                            ' point.
                            .Parameters.Add(New OracleParameter("CustomField1", oRecord.CustomField1))
                            sSQLIndex = sSQLIndex & ",CustomField1=:CustomField1"
                        End If
                        If oRecord.CustomField2 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField2", oRecord.CustomField2))
                            sSQLIndex = sSQLIndex & ",CustomField2=:CustomField2"
                        End If
                        If oRecord.CustomField3 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField3", oRecord.CustomField3))
                            sSQLIndex = sSQLIndex & ",CustomField3=:CustomField3"
                        End If
                        If oRecord.CustomField4 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField4", oRecord.CustomField4))
                            sSQLIndex = sSQLIndex & ",CustomField4=:CustomField4"
                        End If
                        If oRecord.CustomField5 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField5", oRecord.CustomField5))
                            sSQLIndex = sSQLIndex & ",CustomField5=:CustomField5"
                        End If
                        If oRecord.CustomField6 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField6", oRecord.CustomField6))
                            sSQLIndex = sSQLIndex & ",CustomField6=:CustomField6"
                        End If
                        If oRecord.CustomField7 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField7", oRecord.CustomField7))
                            sSQLIndex = sSQLIndex & ",CustomField7=:CustomField7"
                        End If
                        If oRecord.CustomField8 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField8", oRecord.CustomField8))
                            sSQLIndex = sSQLIndex & ",CustomField8=:CustomField8"
                        End If
                        If oRecord.CustomField9 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField9", oRecord.CustomField9))
                            sSQLIndex = sSQLIndex & ",CustomField9=:CustomField9"
                        End If
                        If oRecord.CustomField10 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField10", oRecord.CustomField10))
                            sSQLIndex = sSQLIndex & ",CustomField10=:CustomField10"
                        End If
                        If oRecord.CustomField11 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField11", oRecord.CustomField11))
                            sSQLIndex = sSQLIndex & ",CustomField11=:CustomField11"
                        End If
                        If oRecord.CustomField12 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField12", oRecord.CustomField12))
                            sSQLIndex = sSQLIndex & ",CustomField12=:CustomField12"
                        End If
                        If oRecord.CustomField13 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField13", oRecord.CustomField13))
                            sSQLIndex = sSQLIndex & ",CustomField13=:CustomField13"
                        End If
                        If oRecord.CustomField14 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField14", oRecord.CustomField14))
                            sSQLIndex = sSQLIndex & ",CustomField14=:CustomField14"
                        End If
                        If oRecord.CustomField15 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField15", oRecord.CustomField15))
                            sSQLIndex = sSQLIndex & ",CustomField15=:CustomField15"
                        End If
                        ' LSData is written on every update, and its value here is always the
                        ' empty string. Oracle stores a zero-length string as NULL, so each update
                        ' that reaches this point leaves LSData NULL. The INSERT branch never
                        ' names LSData, so a new row gets the table's default for it.
                        .Parameters.Add(New OracleParameter("LSData", ""))
                        ' Because LSData is always appended, the SET list always has at least one
                        ' assignment. The statement therefore never reaches the form 'UPDATE
                        ' customer Set  WHERE ...', which Oracle would reject.
                        sSQLIndex = sSQLIndex & ",LSData=:LSData"
                        ' Removes the comma left at the front when TimeCreated was empty. The
                        ' match is exact and case-sensitive against the text started above,
                        ' 'UPDATE customer Set '. The table literal and the word Set there must
                        ' stay in step with this pattern, or the comma stays and the statement
                        ' fails to parse. Because the Replace runs after LSData is appended, an
                        ' assignment always follows the removed comma.
                        sSQLIndex = sSQLIndex.Replace("UPDATE customer Set ,", "UPDATE customer Set ")
                        ' UserData is only written when non-empty. A stored value therefore
                        ' survives an update whose record carries none.
                        If oRecord.UserData <> "" Then
                            ' Appended after the Replace. Its leading comma is always correct,
                            ' because LSData always comes before it.
                            .Parameters.Add(New OracleParameter("UserData", oRecord.UserData))
                            sSQLIndex = sSQLIndex & ",UserData=:UserData"
                        End If
                        ' ListID is added last because its placeholder is the last one in the
                        ' text. Under positional binding its value must also be the final
                        ' parameter. Any new SET field must be inserted above this block, never
                        ' below it.
                        .Parameters.Add(New OracleParameter("ListID", If(oRecord.ListID, "")))
                        ' WHERE is appended last, so its placeholder follows every SET
                        ' placeholder. Worked example: with only Name set, the final text is
                        ' 'UPDATE customer Set Name=:Name,LSData=:LSData WHERE ListID=:ListID',
                        ' with three parameters, Name, LSData and ListID, added in that order.
                        sSQLIndex = sSQLIndex & " WHERE ListID=:ListID"

                        ' The connection and text are attached only after every parameter and SQL
                        ' piece is built. The shared oConnOracle must already be open, because
                        ' ExecuteNonQuery on a closed connection throws.
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sSQLIndex
                    End With
                    ' Runs the statement built above. Any database error, such as a type mismatch
                    ' or a constraint violation, goes to the Catch below, and this customer is not
                    ' counted as updated.
                    commandOracle.ExecuteNonQuery()
                    ' Disposing the command does not close oConnOracle. The same open connection
                    ' is used by the next customer's statements and by every child-table pass.
                    commandOracle.Dispose()
                    ' Counts UPDATE statements that ran without error, not rows affected. The
                    ' return value of ExecuteNonQuery is ignored, so an update that matched no row
                    ' still adds one.
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    ' Cleared per customer because these strings are shared by every iteration and
                    ' by the child-table passes below.
                    sSQLFields = ""
                    sSQLValues = ""
                    ' we have a new entry
                    sSQLIndex = "INSERT INTO " & "customer" & " ( "
                    ' The same positional-binding rule applies here. Parameter order must follow
                    ' placeholder order, and the field list and value list must grow in step.
                    commandOracle = New OracleCommand
                    With commandOracle
                        ' ListID is the only INSERT column written without a leading comma, so it
                        ' must stay first in both the field list and the value list. Every later
                        ' column prefixes its own comma in both strings.
                        If oRecord.ListID <> "" Then
                            ' This branch runs whenever sID is not above zero, and ListID opens
                            ' both lists. Worked example: with ListID and TimeCreated set, the
                            ' lists read 'ListID,TimeCreated' and ':ListID,:TimeCreated', with the
                            ' two parameters in that order.
                            .Parameters.Add(New OracleParameter("ListID", oRecord.ListID))
                            sSQLFields = sSQLFields & "ListID"
                            sSQLValues = sSQLValues & ":ListID"
                        End If
                        ' A field that is empty is omitted from both lists. The new row then gets
                        ' the column's default, or NULL, for it rather than a stored empty string.
                        ' This rule applies to every optional column below.
                        If oRecord.TimeCreated <> "" Then
                            ' Parsed with the current culture. A value that cannot be read throws
                            ' before the INSERT runs, so the customer is not added.
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(oRecord.TimeCreated)))
                            sSQLFields = sSQLFields & ",TimeCreated"
                            sSQLValues = sSQLValues & ",:TimeCreated"
                        End If
                        If oRecord.TimeModified <> "" Then
                            ' TimeModified is parsed the same way. With ListID, TimeCreated and
                            ' TimeModified all set, the lists read
                            ' 'ListID,TimeCreated,TimeModified' and
                            ' ':ListID,:TimeCreated,:TimeModified'.
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(oRecord.TimeModified)))
                            sSQLFields = sSQLFields & ",TimeModified"
                            sSQLValues = sSQLValues & ",:TimeModified"
                        End If
                        If oRecord.EditSequence <> "" Then
                            .Parameters.Add(New OracleParameter("EditSequence", oRecord.EditSequence))
                            sSQLFields = sSQLFields & ",EditSequence"
                            sSQLValues = sSQLValues & ",:EditSequence"
                        End If
                        If oRecord.Name <> "" Then
                            ' Name and FullName are added independently. A new row can therefore
                            ' have one of them set and the other left at its column default.
                            .Parameters.Add(New OracleParameter("Name", oRecord.Name))
                            sSQLFields = sSQLFields & ",Name"
                            sSQLValues = sSQLValues & ",:Name"
                        End If
                        If oRecord.FullName <> "" Then
                            .Parameters.Add(New OracleParameter("FullName", oRecord.FullName))
                            sSQLFields = sSQLFields & ",FullName"
                            sSQLValues = sSQLValues & ",:FullName"
                        End If
                        If oRecord.IsActive <> "" Then
                            .Parameters.Add(New OracleParameter("IsActive", oRecord.IsActive))
                            sSQLFields = sSQLFields & ",IsActive"
                            sSQLValues = sSQLValues & ",:IsActive"
                        End If
                        If oRecord.ClassRef_ListID <> "" Then
                            ' Ref pairs are written column by column here too. A new row can hold
                            ' a ClassRef_FullName with no ClassRef_ListID, or the reverse.
                            .Parameters.Add(New OracleParameter("ClassRef_ListID", oRecord.ClassRef_ListID))
                            sSQLFields = sSQLFields & ",ClassRef_ListID"
                            sSQLValues = sSQLValues & ",:ClassRef_ListID"
                        End If
                        If oRecord.ClassRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_FullName", oRecord.ClassRef_FullName))
                            sSQLFields = sSQLFields & ",ClassRef_FullName"
                            sSQLValues = sSQLValues & ",:ClassRef_FullName"
                        End If
                        If oRecord.ParentRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ParentRef_ListID", oRecord.ParentRef_ListID))
                            sSQLFields = sSQLFields & ",ParentRef_ListID"
                            sSQLValues = sSQLValues & ",:ParentRef_ListID"
                        End If
                        If oRecord.ParentRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ParentRef_FullName", oRecord.ParentRef_FullName))
                            sSQLFields = sSQLFields & ",ParentRef_FullName"
                            sSQLValues = sSQLValues & ",:ParentRef_FullName"
                        End If
                        If oRecord.Sublevel <> "" Then
                            .Parameters.Add(New OracleParameter("Sublevel", oRecord.Sublevel))
                            sSQLFields = sSQLFields & ",Sublevel"
                            sSQLValues = sSQLValues & ",:Sublevel"
                        End If
                        If oRecord.CompanyName <> "" Then
                            .Parameters.Add(New OracleParameter("CompanyName", oRecord.CompanyName))
                            sSQLFields = sSQLFields & ",CompanyName"
                            sSQLValues = sSQLValues & ",:CompanyName"
                        End If
                        If oRecord.Salutation <> "" Then
                            .Parameters.Add(New OracleParameter("Salutation", oRecord.Salutation))
                            sSQLFields = sSQLFields & ",Salutation"
                            sSQLValues = sSQLValues & ",:Salutation"
                        End If
                        If oRecord.FirstName <> "" Then
                            .Parameters.Add(New OracleParameter("FirstName", oRecord.FirstName))
                            sSQLFields = sSQLFields & ",FirstName"
                            sSQLValues = sSQLValues & ",:FirstName"
                        End If
                        If oRecord.MiddleName <> "" Then
                            .Parameters.Add(New OracleParameter("MiddleName", oRecord.MiddleName))
                            sSQLFields = sSQLFields & ",MiddleName"
                            sSQLValues = sSQLValues & ",:MiddleName"
                        End If
                        If oRecord.LastName <> "" Then
                            .Parameters.Add(New OracleParameter("LastName", oRecord.LastName))
                            sSQLFields = sSQLFields & ",LastName"
                            sSQLValues = sSQLValues & ",:LastName"
                        End If
                        If oRecord.Suffix <> "" Then
                            .Parameters.Add(New OracleParameter("Suffix", oRecord.Suffix))
                            sSQLFields = sSQLFields & ",Suffix"
                            sSQLValues = sSQLValues & ",:Suffix"
                        End If
                        If oRecord.PrintAs <> "" Then
                            .Parameters.Add(New OracleParameter("PrintAs", oRecord.PrintAs))
                            sSQLFields = sSQLFields & ",PrintAs"
                            sSQLValues = sSQLValues & ",:PrintAs"
                        End If
                        If oRecord.BillAddress_Addr1 <> "" Then
                            ' The bill-to and ship-to columns are named only when set. A new
                            ' customer that has only a city stores the city and leaves every
                            ' street line at the column default.
                            .Parameters.Add(New OracleParameter("BillAddress_Addr1", oRecord.BillAddress_Addr1))
                            sSQLFields = sSQLFields & ",BillAddress_Addr1"
                            sSQLValues = sSQLValues & ",:BillAddress_Addr1"
                        End If
                        If oRecord.BillAddress_Addr2 <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Addr2", oRecord.BillAddress_Addr2))
                            sSQLFields = sSQLFields & ",BillAddress_Addr2"
                            sSQLValues = sSQLValues & ",:BillAddress_Addr2"
                        End If
                        If oRecord.BillAddress_Addr3 <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Addr3", oRecord.BillAddress_Addr3))
                            sSQLFields = sSQLFields & ",BillAddress_Addr3"
                            sSQLValues = sSQLValues & ",:BillAddress_Addr3"
                        End If
                        If oRecord.BillAddress_Addr4 <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Addr4", oRecord.BillAddress_Addr4))
                            sSQLFields = sSQLFields & ",BillAddress_Addr4"
                            sSQLValues = sSQLValues & ",:BillAddress_Addr4"
                        End If
                        If oRecord.BillAddress_Addr5 <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Addr5", oRecord.BillAddress_Addr5))
                            sSQLFields = sSQLFields & ",BillAddress_Addr5"
                            sSQLValues = sSQLValues & ",:BillAddress_Addr5"
                        End If
                        If oRecord.BillAddress_City <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_City", oRecord.BillAddress_City))
                            sSQLFields = sSQLFields & ",BillAddress_City"
                            sSQLValues = sSQLValues & ",:BillAddress_City"
                        End If
                        If oRecord.BillAddress_State <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_State", oRecord.BillAddress_State))
                            sSQLFields = sSQLFields & ",BillAddress_State"
                            sSQLValues = sSQLValues & ",:BillAddress_State"
                        End If
                        If oRecord.BillAddress_PostalCode <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_PostalCode", oRecord.BillAddress_PostalCode))
                            sSQLFields = sSQLFields & ",BillAddress_PostalCode"
                            sSQLValues = sSQLValues & ",:BillAddress_PostalCode"
                        End If
                        If oRecord.BillAddress_Country <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Country", oRecord.BillAddress_Country))
                            sSQLFields = sSQLFields & ",BillAddress_Country"
                            sSQLValues = sSQLValues & ",:BillAddress_Country"
                        End If
                        If oRecord.BillAddress_Note <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Note", oRecord.BillAddress_Note))
                            sSQLFields = sSQLFields & ",BillAddress_Note"
                            sSQLValues = sSQLValues & ",:BillAddress_Note"
                        End If
                        If oRecord.ShipAddress_Addr1 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr1", oRecord.ShipAddress_Addr1))
                            sSQLFields = sSQLFields & ",ShipAddress_Addr1"
                            sSQLValues = sSQLValues & ",:ShipAddress_Addr1"
                        End If
                        If oRecord.ShipAddress_Addr2 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr2", oRecord.ShipAddress_Addr2))
                            sSQLFields = sSQLFields & ",ShipAddress_Addr2"
                            sSQLValues = sSQLValues & ",:ShipAddress_Addr2"
                        End If
                        If oRecord.ShipAddress_Addr3 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr3", oRecord.ShipAddress_Addr3))
                            sSQLFields = sSQLFields & ",ShipAddress_Addr3"
                            sSQLValues = sSQLValues & ",:ShipAddress_Addr3"
                        End If
                        If oRecord.ShipAddress_Addr4 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr4", oRecord.ShipAddress_Addr4))
                            sSQLFields = sSQLFields & ",ShipAddress_Addr4"
                            sSQLValues = sSQLValues & ",:ShipAddress_Addr4"
                        End If
                        If oRecord.ShipAddress_Addr5 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr5", oRecord.ShipAddress_Addr5))
                            sSQLFields = sSQLFields & ",ShipAddress_Addr5"
                            sSQLValues = sSQLValues & ",:ShipAddress_Addr5"
                        End If
                        If oRecord.ShipAddress_City <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_City", oRecord.ShipAddress_City))
                            sSQLFields = sSQLFields & ",ShipAddress_City"
                            sSQLValues = sSQLValues & ",:ShipAddress_City"
                        End If
                        If oRecord.ShipAddress_State <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_State", oRecord.ShipAddress_State))
                            sSQLFields = sSQLFields & ",ShipAddress_State"
                            sSQLValues = sSQLValues & ",:ShipAddress_State"
                        End If
                        If oRecord.ShipAddress_PostalCode <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_PostalCode", oRecord.ShipAddress_PostalCode))
                            sSQLFields = sSQLFields & ",ShipAddress_PostalCode"
                            sSQLValues = sSQLValues & ",:ShipAddress_PostalCode"
                        End If
                        If oRecord.ShipAddress_Country <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Country", oRecord.ShipAddress_Country))
                            sSQLFields = sSQLFields & ",ShipAddress_Country"
                            sSQLValues = sSQLValues & ",:ShipAddress_Country"
                        End If
                        If oRecord.ShipAddress_Note <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Note", oRecord.ShipAddress_Note))
                            sSQLFields = sSQLFields & ",ShipAddress_Note"
                            sSQLValues = sSQLValues & ",:ShipAddress_Note"
                        End If
                        If oRecord.Phone <> "" Then
                            ' Worked example: a record with ListID, Name and Phone set builds the
                            ' fields 'ListID,Name,Phone' and the values ':ListID,:Name,:Phone',
                            ' with three parameters added in that same order.
                            .Parameters.Add(New OracleParameter("Phone", oRecord.Phone))
                            sSQLFields = sSQLFields & ",Phone"
                            sSQLValues = sSQLValues & ",:Phone"
                        End If
                        If oRecord.Mobile <> "" Then
                            .Parameters.Add(New OracleParameter("Mobile", oRecord.Mobile))
                            sSQLFields = sSQLFields & ",Mobile"
                            sSQLValues = sSQLValues & ",:Mobile"
                        End If
                        If oRecord.Pager <> "" Then
                            .Parameters.Add(New OracleParameter("Pager", oRecord.Pager))
                            sSQLFields = sSQLFields & ",Pager"
                            sSQLValues = sSQLValues & ",:Pager"
                        End If
                        ' Any non-empty string compares greater than "", so this test behaves like
                        ' the <> tests around it. In Visual Basic a Nothing string compares equal
                        ' to "", so it is skipped here as well.
                        If oRecord.AltPhone > "" Then
                            .Parameters.Add(New OracleParameter("AltPhone", oRecord.AltPhone))
                            sSQLFields = sSQLFields & ",AltPhone"
                            sSQLValues = sSQLValues & ",:AltPhone"
                        End If
                        If oRecord.Fax <> "" Then
                            .Parameters.Add(New OracleParameter("Fax", oRecord.Fax))
                            sSQLFields = sSQLFields & ",Fax"
                            sSQLValues = sSQLValues & ",:Fax"
                        End If
                        If oRecord.Email <> "" Then
                            .Parameters.Add(New OracleParameter("Email", oRecord.Email))
                            sSQLFields = sSQLFields & ",Email"
                            sSQLValues = sSQLValues & ",:Email"
                        End If
                        If oRecord.Contact <> "" Then
                            .Parameters.Add(New OracleParameter("Contact", oRecord.Contact))
                            sSQLFields = sSQLFields & ",Contact"
                            sSQLValues = sSQLValues & ",:Contact"
                        End If
                        If oRecord.AltContact <> "" Then
                            .Parameters.Add(New OracleParameter("AltContact", oRecord.AltContact))
                            sSQLFields = sSQLFields & ",AltContact"
                            sSQLValues = sSQLValues & ",:AltContact"
                        End If
                        If oRecord.CustomerTypeRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CustomerTypeRef_ListID", oRecord.CustomerTypeRef_ListID))
                            sSQLFields = sSQLFields & ",CustomerTypeRef_ListID"
                            sSQLValues = sSQLValues & ",:CustomerTypeRef_ListID"
                        End If
                        If oRecord.CustomerTypeRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CustomerTypeRef_FullName", oRecord.CustomerTypeRef_FullName))
                            sSQLFields = sSQLFields & ",CustomerTypeRef_FullName"
                            sSQLValues = sSQLValues & ",:CustomerTypeRef_FullName"
                        End If
                        If oRecord.TermsRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("TermsRef_ListID", oRecord.TermsRef_ListID))
                            sSQLFields = sSQLFields & ",TermsRef_ListID"
                            sSQLValues = sSQLValues & ",:TermsRef_ListID"
                        End If
                        If oRecord.TermsRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("TermsRef_FullName", oRecord.TermsRef_FullName))
                            sSQLFields = sSQLFields & ",TermsRef_FullName"
                            sSQLValues = sSQLValues & ",:TermsRef_FullName"
                        End If
                        If oRecord.SalesRepRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("SalesRepRef_ListID", oRecord.SalesRepRef_ListID))
                            sSQLFields = sSQLFields & ",SalesRepRef_ListID"
                            sSQLValues = sSQLValues & ",:SalesRepRef_ListID"
                        End If
                        If oRecord.SalesRepRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("SalesRepRef_FullName", oRecord.SalesRepRef_FullName))
                            sSQLFields = sSQLFields & ",SalesRepRef_FullName"
                            sSQLValues = sSQLValues & ",:SalesRepRef_FullName"
                        End If
                        If oRecord.Balance <> "" Then
                            ' Parsed with the invariant culture's separators, as in the update
                            ' branch. A value that fails to parse means no row is inserted for
                            ' this customer.
                            .Parameters.Add(New OracleParameter("Balance", Convert.ToDecimal(oRecord.Balance, Globalization.CultureInfo.InvariantCulture)))
                            sSQLFields = sSQLFields & ",Balance"
                            sSQLValues = sSQLValues & ",:Balance"
                        End If
                        If oRecord.OpenBalanceDate <> "" Then
                            ' OpenBalanceDate is parsed with the current culture, while Balance
                            ' beside it is parsed with the invariant culture. On the same machine
                            ' these two kinds of value therefore follow different parsing rules.
                            .Parameters.Add(New OracleParameter("OpenBalanceDate", Convert.ToDateTime(oRecord.OpenBalanceDate)))
                            sSQLFields = sSQLFields & ",OpenBalanceDate"
                            sSQLValues = sSQLValues & ",:OpenBalanceDate"
                        End If
                        If oRecord.TotalBalance <> "" Then
                            .Parameters.Add(New OracleParameter("TotalBalance", Convert.ToDecimal(oRecord.TotalBalance, Globalization.CultureInfo.InvariantCulture)))
                            sSQLFields = sSQLFields & ",TotalBalance"
                            sSQLValues = sSQLValues & ",:TotalBalance"
                        End If
                        If oRecord.SalesTaxCodeRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", oRecord.SalesTaxCodeRef_ListID))
                            sSQLFields = sSQLFields & ",SalesTaxCodeRef_ListID"
                            sSQLValues = sSQLValues & ",:SalesTaxCodeRef_ListID"
                        End If
                        If oRecord.SalesTaxCodeRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", oRecord.SalesTaxCodeRef_FullName))
                            sSQLFields = sSQLFields & ",SalesTaxCodeRef_FullName"
                            sSQLValues = sSQLValues & ",:SalesTaxCodeRef_FullName"
                        End If
                        If oRecord.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ItemSalesTaxRef_ListID", oRecord.ItemSalesTaxRef_ListID))
                            sSQLFields = sSQLFields & ",ItemSalesTaxRef_ListID"
                            sSQLValues = sSQLValues & ",:ItemSalesTaxRef_ListID"
                        End If
                        If oRecord.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ItemSalesTaxRef_FullName", oRecord.ItemSalesTaxRef_FullName))
                            sSQLFields = sSQLFields & ",ItemSalesTaxRef_FullName"
                            sSQLValues = sSQLValues & ",:ItemSalesTaxRef_FullName"
                        End If
                        If oRecord.SalesTaxCountry <> "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxCountry", oRecord.SalesTaxCountry))
                            sSQLFields = sSQLFields & ",SalesTaxCountry"
                            sSQLValues = sSQLValues & ",:SalesTaxCountry"
                        End If
                        If oRecord.ResaleNumber <> "" Then
                            .Parameters.Add(New OracleParameter("ResaleNumber", oRecord.ResaleNumber))
                            sSQLFields = sSQLFields & ",ResaleNumber"
                            sSQLValues = sSQLValues & ",:ResaleNumber"
                        End If
                        If oRecord.AccountNumber <> "" Then
                            .Parameters.Add(New OracleParameter("AccountNumber", oRecord.AccountNumber))
                            sSQLFields = sSQLFields & ",AccountNumber"
                            sSQLValues = sSQLValues & ",:AccountNumber"
                        End If
                        If oRecord.CreditLimit <> "" Then
                            ' CreditLimit uses the same invariant-culture decimal parse as in the
                            ' update branch. The parse happens while parameters are being added,
                            ' so a bad CreditLimit throws before ExecuteNonQuery, and no partial
                            ' row is written.
                            .Parameters.Add(New OracleParameter("CreditLimit", Convert.ToDecimal(oRecord.CreditLimit, Globalization.CultureInfo.InvariantCulture)))
                            sSQLFields = sSQLFields & ",CreditLimit"
                            sSQLValues = sSQLValues & ",:CreditLimit"
                        End If
                        If oRecord.PFDPaymentMethodRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("PFDPaymentMethodRef_ListID", oRecord.PFDPaymentMethodRef_ListID))
                            sSQLFields = sSQLFields & ",PFDPaymentMethodRef_ListID"
                            sSQLValues = sSQLValues & ",:PFDPaymentMethodRef_ListID"
                        End If
                        If oRecord.PFDPaymentMethodRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("PFDPaymentMethodRef_FullName", oRecord.PFDPaymentMethodRef_FullName))
                            sSQLFields = sSQLFields & ",PFDPaymentMethodRef_FullName"
                            sSQLValues = sSQLValues & ",:PFDPaymentMethodRef_FullName"
                        End If
                        If oRecord.CreditCardNumber <> "" Then
                            .Parameters.Add(New OracleParameter("CreditCardNumber", oRecord.CreditCardNumber))
                            sSQLFields = sSQLFields & ",CreditCardNumber"
                            sSQLValues = sSQLValues & ",:CreditCardNumber"
                        End If
                        If oRecord.ExpirationMonth <> "" Then
                            .Parameters.Add(New OracleParameter("ExpirationMonth", oRecord.ExpirationMonth))
                            sSQLFields = sSQLFields & ",ExpirationMonth"
                            sSQLValues = sSQLValues & ",:ExpirationMonth"
                        End If
                        If oRecord.ExpirationYear <> "" Then
                            .Parameters.Add(New OracleParameter("ExpirationYear", oRecord.ExpirationYear))
                            sSQLFields = sSQLFields & ",ExpirationYear"
                            sSQLValues = sSQLValues & ",:ExpirationYear"
                        End If
                        If oRecord.NameOnCard <> "" Then
                            .Parameters.Add(New OracleParameter("NameOnCard", oRecord.NameOnCard))
                            sSQLFields = sSQLFields & ",NameOnCard"
                            sSQLValues = sSQLValues & ",:NameOnCard"
                        End If
                        If oRecord.CreditCardAddress <> "" Then
                            .Parameters.Add(New OracleParameter("CreditCardAddress", oRecord.CreditCardAddress))
                            sSQLFields = sSQLFields & ",CreditCardAddress"
                            sSQLValues = sSQLValues & ",:CreditCardAddress"
                        End If
                        If oRecord.CreditCardPostalCode <> "" Then
                            .Parameters.Add(New OracleParameter("CreditCardPostalCode", oRecord.CreditCardPostalCode))
                            sSQLFields = sSQLFields & ",CreditCardPostalCode"
                            sSQLValues = sSQLValues & ",:CreditCardPostalCode"
                        End If
                        If oRecord.JobStatus <> "" Then
                            .Parameters.Add(New OracleParameter("JobStatus", oRecord.JobStatus))
                            sSQLFields = sSQLFields & ",JobStatus"
                            sSQLValues = sSQLValues & ",:JobStatus"
                        End If
                        If oRecord.JobStartDate <> "" Then
                            ' The job dates are parsed with the current culture, as in the update
                            ' branch. A date string that reads under one machine's culture can
                            ' throw under another's, for example day-first text on a month-first
                            ' culture, and the customer is then not inserted.
                            .Parameters.Add(New OracleParameter("JobStartDate", Convert.ToDateTime(oRecord.JobStartDate)))
                            sSQLFields = sSQLFields & ",JobStartDate"
                            sSQLValues = sSQLValues & ",:JobStartDate"
                        End If
                        If oRecord.JobProjectedEndDate <> "" Then
                            .Parameters.Add(New OracleParameter("JobProjectedEndDate", Convert.ToDateTime(oRecord.JobProjectedEndDate)))
                            sSQLFields = sSQLFields & ",JobProjectedEndDate"
                            sSQLValues = sSQLValues & ",:JobProjectedEndDate"
                        End If
                        If oRecord.JobEndDate <> "" Then
                            .Parameters.Add(New OracleParameter("JobEndDate", Convert.ToDateTime(oRecord.JobEndDate)))
                            sSQLFields = sSQLFields & ",JobEndDate"
                            sSQLValues = sSQLValues & ",:JobEndDate"
                        End If
                        If oRecord.JobDesc <> "" Then
                            .Parameters.Add(New OracleParameter("JobDesc", oRecord.JobDesc))
                            sSQLFields = sSQLFields & ",JobDesc"
                            sSQLValues = sSQLValues & ",:JobDesc"
                        End If
                        If oRecord.JobTypeRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("JobTypeRef_ListID", oRecord.JobTypeRef_ListID))
                            sSQLFields = sSQLFields & ",JobTypeRef_ListID"
                            sSQLValues = sSQLValues & ",:JobTypeRef_ListID"
                        End If
                        If oRecord.JobTypeRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("JobTypeRef_FullName", oRecord.JobTypeRef_FullName))
                            sSQLFields = sSQLFields & ",JobTypeRef_FullName"
                            sSQLValues = sSQLValues & ",:JobTypeRef_FullName"
                        End If
                        If oRecord.Notes <> "" Then
                            .Parameters.Add(New OracleParameter("Notes", oRecord.Notes))
                            sSQLFields = sSQLFields & ",Notes"
                            sSQLValues = sSQLValues & ",:Notes"
                        End If
                        If oRecord.PriceLevelRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("PriceLevelRef_ListID", oRecord.PriceLevelRef_ListID))
                            sSQLFields = sSQLFields & ",PriceLevelRef_ListID"
                            sSQLValues = sSQLValues & ",:PriceLevelRef_ListID"
                        End If
                        If oRecord.PriceLevelRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("PriceLevelRef_FullName", oRecord.PriceLevelRef_FullName))
                            sSQLFields = sSQLFields & ",PriceLevelRef_FullName"
                            sSQLValues = sSQLValues & ",:PriceLevelRef_FullName"
                        End If
                        If oRecord.ExternalGUID <> "" Then
                            .Parameters.Add(New OracleParameter("ExternalGUID", oRecord.ExternalGUID))
                            sSQLFields = sSQLFields & ",ExternalGUID"
                            sSQLValues = sSQLValues & ",:ExternalGUID"
                        End If
                        If oRecord.TaxRegistrationNumber <> "" Then
                            .Parameters.Add(New OracleParameter("TaxRegistrationNumber", oRecord.TaxRegistrationNumber))
                            sSQLFields = sSQLFields & ",TaxRegistrationNumber"
                            sSQLValues = sSQLValues & ",:TaxRegistrationNumber"
                        End If
                        If oRecord.CurrencyRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_ListID", oRecord.CurrencyRef_ListID))
                            sSQLFields = sSQLFields & ",CurrencyRef_ListID"
                            sSQLValues = sSQLValues & ",:CurrencyRef_ListID"
                        End If
                        If oRecord.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_FullName", oRecord.CurrencyRef_FullName))
                            sSQLFields = sSQLFields & ",CurrencyRef_FullName"
                            sSQLValues = sSQLValues & ",:CurrencyRef_FullName"
                        End If
                        If oRecord.DeliveryMethod <> "" Then
                            .Parameters.Add(New OracleParameter("DeliveryMethod", oRecord.DeliveryMethod))
                            sSQLFields = sSQLFields & ",DeliveryMethod"
                            sSQLValues = sSQLValues & ",:DeliveryMethod"
                        End If
                        If oRecord.JobTitle <> "" Then
                            .Parameters.Add(New OracleParameter("JobTitle", oRecord.JobTitle))
                            sSQLFields = sSQLFields & ",JobTitle"
                            sSQLValues = sSQLValues & ",:JobTitle"
                        End If
                        If oRecord.Cc <> "" Then
                            .Parameters.Add(New OracleParameter("Cc", oRecord.Cc))
                            sSQLFields = sSQLFields & ",Cc"
                            sSQLValues = sSQLValues & ",:Cc"
                        End If
                        If oRecord.PreferredDeliveryMethod <> "" Then
                            .Parameters.Add(New OracleParameter("PreferredDeliveryMethod", oRecord.PreferredDeliveryMethod))
                            sSQLFields = sSQLFields & ",PreferredDeliveryMethod"
                            sSQLValues = sSQLValues & ",:PreferredDeliveryMethod"
                        End If
                        If oRecord.CustomField1 <> "" Then
                            ' Custom fields 1 to 15 each add one column and one placeholder when
                            ' set. The statement does not need any of them, so a record with all
                            ' fifteen empty still produces a complete INSERT.
                            .Parameters.Add(New OracleParameter("CustomField1", oRecord.CustomField1))
                            sSQLFields = sSQLFields & ",CustomField1"
                            sSQLValues = sSQLValues & ",:CustomField1"
                        End If
                        If oRecord.CustomField2 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField2", oRecord.CustomField2))
                            sSQLFields = sSQLFields & ",CustomField2"
                            sSQLValues = sSQLValues & ",:CustomField2"
                        End If
                        If oRecord.CustomField3 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField3", oRecord.CustomField3))
                            sSQLFields = sSQLFields & ",CustomField3"
                            sSQLValues = sSQLValues & ",:CustomField3"
                        End If
                        If oRecord.CustomField4 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField4", oRecord.CustomField4))
                            sSQLFields = sSQLFields & ",CustomField4"
                            sSQLValues = sSQLValues & ",:CustomField4"
                        End If
                        If oRecord.CustomField5 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField5", oRecord.CustomField5))
                            sSQLFields = sSQLFields & ",CustomField5"
                            sSQLValues = sSQLValues & ",:CustomField5"
                        End If
                        If oRecord.CustomField6 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField6", oRecord.CustomField6))
                            sSQLFields = sSQLFields & ",CustomField6"
                            sSQLValues = sSQLValues & ",:CustomField6"
                        End If
                        If oRecord.CustomField7 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField7", oRecord.CustomField7))
                            sSQLFields = sSQLFields & ",CustomField7"
                            sSQLValues = sSQLValues & ",:CustomField7"
                        End If
                        If oRecord.CustomField8 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField8", oRecord.CustomField8))
                            sSQLFields = sSQLFields & ",CustomField8"
                            sSQLValues = sSQLValues & ",:CustomField8"
                        End If
                        If oRecord.CustomField9 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField9", oRecord.CustomField9))
                            sSQLFields = sSQLFields & ",CustomField9"
                            sSQLValues = sSQLValues & ",:CustomField9"
                        End If
                        If oRecord.CustomField10 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField10", oRecord.CustomField10))
                            sSQLFields = sSQLFields & ",CustomField10"
                            sSQLValues = sSQLValues & ",:CustomField10"
                        End If
                        If oRecord.CustomField11 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField11", oRecord.CustomField11))
                            sSQLFields = sSQLFields & ",CustomField11"
                            sSQLValues = sSQLValues & ",:CustomField11"
                        End If
                        If oRecord.CustomField12 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField12", oRecord.CustomField12))
                            sSQLFields = sSQLFields & ",CustomField12"
                            sSQLValues = sSQLValues & ",:CustomField12"
                        End If
                        If oRecord.CustomField13 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField13", oRecord.CustomField13))
                            sSQLFields = sSQLFields & ",CustomField13"
                            sSQLValues = sSQLValues & ",:CustomField13"
                        End If
                        If oRecord.CustomField14 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField14", oRecord.CustomField14))
                            sSQLFields = sSQLFields & ",CustomField14"
                            sSQLValues = sSQLValues & ",:CustomField14"
                        End If
                        If oRecord.CustomField15 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField15", oRecord.CustomField15))
                            sSQLFields = sSQLFields & ",CustomField15"
                            sSQLValues = sSQLValues & ",:CustomField15"
                        End If

                        ' UserData is included only when present. This is the last column, and
                        ' nothing after it adds a separator.
                        If oRecord.UserData <> "" Then
                            .Parameters.Add(New OracleParameter("UserData", oRecord.UserData))
                            sSQLFields = sSQLFields & ",UserData"
                            sSQLValues = sSQLValues & ",:UserData"
                        End If

                        ' Example with only ListID and Name set: INSERT INTO customer (
                        ' ListID,Name ) VALUES ( :ListID,:Name ). The two lists always hold the
                        ' same number of entries, because every block appends to both.
                        sSQLIndex = sSQLIndex & sSQLFields & " ) VALUES ( " & sSQLValues & " )"

                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = sSQLIndex
                    End With
                    ' If the table has a key or unique constraint on ListID and a row with this
                    ' ListID already exists, this call throws. The Catch then logs the customer,
                    ' and gRowsAdded is not incremented.
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    ' Counts INSERT statements that completed. A failed insert never reaches this
                    ' line.
                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception
                ' The log line carries the customer's ListID and the SQL text as built so far. It
                ' shows placeholders only, never the bound values. After logging, the loop
                ' continues with the next customer. gRecordSent has already counted this one.
                glog.LogEntry(gError, "Error Populating Oracle Server db. " &
                  "ListID:" & oRecord.ListID & ". " & sSQLIndex & " " & ex.Message, gMyName, False)
                ' The same failure is reported a second time through NewError under TableNameQB,
                ' with the exception text.
                NewError(TableNameQB, "Populating Oracle", ex.Message, "", Nothing)
            End Try
        Next

        ' now do the sub tables

        If gSupportSubTablesPopulate = True Then
            ' The child tables are rewritten in four passes over the whole customer list, and only
            ' when gSupportSubTablesPopulate is set. Each pass deletes a customer's stored child
            ' rows before inserting the new ones. iRowsReceived and iTotalRows are reused by every
            ' pass and reset at the start of each list.
            Dim iRowsReceived As Long
            Dim iTotalRows As Long
            ' First pass: ship-to addresses. Every customer in the list is visited, including ones
            ' whose main row failed above, because this loop does not look at whether the customer
            ' write succeeded.
            For Each oRecord In _customerList
                ' A customer whose ship-to list is empty skips this block and gets only the
                ' delete in the Else below. Any ship-to rows already stored for it are removed.
                If oRecord.shipToAddressRetList.Count > 0 Then
                    ' The Try wraps one customer's whole ship-to list, so the delete and its
                    ' inserts share one error path. Nothing in this method begins or commits a
                    ' transaction. If the third of five inserts fails, the delete and the first
                    ' two inserts remain as sent.
                    Try
                        ' Cancel is checked once per customer that has ship-to rows. Exit Sub ends
                        ' this pass and every later pass.
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        ' delete all records
                        DeleteChildRecordFromDB("shiptoaddressret", oRecord.ListID)
                        ' The delete above runs before any insert, so sending the same customer
                        ' again replaces its rows rather than adding copies. If an insert later in
                        ' this list fails, the Catch ends the list, and its remaining entries are
                        ' not sent.
                        RaiseEvent StatusEvent("Sending to database: ShipToAddress")
                        ' Reset so that the first row of this customer's list reports 1 rather
                        ' than continuing from the previous customer.
                        iRowsReceived = 0
                        ' Progress restarts for each customer's list. RecordEvent now reports the
                        ' position within this one list, for example 2 of 3, rather than within
                        ' all customers.
                        iTotalRows = oRecord.shipToAddressRetList.Count
                        ' Every value written, including PARENT_IDKEY, comes from the child record
                        ' itself. Nothing in this loop copies the customer's ListID into the row.
                        For Each otestRecord In oRecord.shipToAddressRetList
                            iRowsReceived += 1
                            ' Raised before the insert, so the count shown includes a row that may
                            ' then fail.
                            RaiseEvent RecordEvent(iRowsReceived, iTotalRows)
                            ' Cleared for every ship-to row. Without this, the second row's lists
                            ' would begin with the first row's columns.
                            sSQLFields = ""
                            sSQLValues = ""
                            ' we have a new entry
                            sSQLIndex = "INSERT INTO " & "shiptoaddressret" & " ( "
                            ' A new command for each row starts with an empty parameter
                            ' collection, so the previous row's values are not bound again.
                            commandOracle = New OracleCommand
                            With commandOracle
                                ' Name is the only column written without a leading comma, so it
                                ' must remain first in both lists.
                                If otestRecord.Name <> "" Then
                                    .Parameters.Add(New OracleParameter("Name", otestRecord.Name))
                                    sSQLFields = sSQLFields & "Name"
                                    sSQLValues = sSQLValues & ":Name"
                                End If
                                If otestRecord.Addr1 <> "" Then
                                    ' Each address part is optional. An empty part is left out of
                                    ' both lists, and the inserted row takes the column default
                                    ' for it.
                                    .Parameters.Add(New OracleParameter("Addr1", otestRecord.Addr1))
                                    sSQLFields = sSQLFields & ",Addr1"
                                    sSQLValues = sSQLValues & ",:Addr1"
                                End If
                                If otestRecord.Addr2 <> "" Then
                                    .Parameters.Add(New OracleParameter("Addr2", otestRecord.Addr2))
                                    sSQLFields = sSQLFields & ",Addr2"
                                    sSQLValues = sSQLValues & ",:Addr2"
                                End If
                                If otestRecord.Addr3 <> "" Then
                                    .Parameters.Add(New OracleParameter("Addr3", otestRecord.Addr3))
                                    sSQLFields = sSQLFields & ",Addr3"
                                    sSQLValues = sSQLValues & ",:Addr3"
                                End If
                                If otestRecord.Addr4 <> "" Then
                                    .Parameters.Add(New OracleParameter("Addr4", otestRecord.Addr4))
                                    sSQLFields = sSQLFields & ",Addr4"
                                    sSQLValues = sSQLValues & ",:Addr4"
                                End If
                                If otestRecord.Addr5 <> "" Then
                                    .Parameters.Add(New OracleParameter("Addr5", otestRecord.Addr5))
                                    sSQLFields = sSQLFields & ",Addr5"
                                    sSQLValues = sSQLValues & ",:Addr5"
                                End If
                                If otestRecord.City <> "" Then
                                    .Parameters.Add(New OracleParameter("City", otestRecord.City))
                                    sSQLFields = sSQLFields & ",City"
                                    sSQLValues = sSQLValues & ",:City"
                                End If
                                If otestRecord.State <> "" Then
                                    .Parameters.Add(New OracleParameter("State", otestRecord.State))
                                    sSQLFields = sSQLFields & ",State"
                                    sSQLValues = sSQLValues & ",:State"
                                End If
                                If otestRecord.PostalCode <> "" Then
                                    .Parameters.Add(New OracleParameter("PostalCode", otestRecord.PostalCode))
                                    sSQLFields = sSQLFields & ",PostalCode"
                                    sSQLValues = sSQLValues & ",:PostalCode"
                                End If
                                If otestRecord.Country <> "" Then
                                    .Parameters.Add(New OracleParameter("Country", otestRecord.Country))
                                    sSQLFields = sSQLFields & ",Country"
                                    sSQLValues = sSQLValues & ",:Country"
                                End If
                                If otestRecord.Notes <> "" Then
                                    .Parameters.Add(New OracleParameter("Notes", otestRecord.Notes))
                                    sSQLFields = sSQLFields & ",Notes"
                                    sSQLValues = sSQLValues & ",:Notes"
                                End If
                                If otestRecord.DefaultShipTo <> "" Then
                                    ' DefaultShipTo is sent as the record's text, with no
                                    ' conversion to a Boolean here.
                                    .Parameters.Add(New OracleParameter("DefaultShipTo", otestRecord.DefaultShipTo))
                                    sSQLFields = sSQLFields & ",DefaultShipTo"
                                    sSQLValues = sSQLValues & ",:DefaultShipTo"
                                End If

                                ' PARENT_IDKEY links the row to its customer. When it is empty,
                                ' the column is left out of the INSERT altogether.
                                If otestRecord.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", otestRecord.PARENT_IDKEY))
                                    sSQLFields = sSQLFields & ",PARENT_IDKEY"
                                    sSQLValues = sSQLValues & ",:PARENT_IDKEY"
                                End If
                                ' -1 marks a missing sequence number, and any other value,
                                ' including 0, is sent. The value is bound as text, so the
                                ' database converts it to the column's type.
                                If otestRecord.SeqNum <> -1 Then
                                    .Parameters.Add(New OracleParameter("SeqNum", otestRecord.SeqNum.ToString))
                                    sSQLFields = sSQLFields & ",SeqNum"
                                    sSQLValues = sSQLValues & ",:SeqNum"
                                End If

                                ' Example with Name, City and SeqNum set: INSERT INTO
                                ' shiptoaddressret ( Name,City,SeqNum ) VALUES (
                                ' :Name,:City,:SeqNum ).
                                sSQLFields = sSQLFields.TrimStart(","c)
                                sSQLValues = sSQLValues.TrimStart(","c)
                                sSQLIndex = sSQLIndex & sSQLFields & " ) VALUES ( " & sSQLValues & " )"
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = sSQLIndex
                            End With
                            ' Each ship-to entry is its own statement. A list of 3 entries means 3
                            ' INSERTs after the delete.
                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()
                        Next
                    Catch ex As Exception
                        ' One failing ship-to row stops the rest of this customer's list. The next
                        ' customer in the pass is still processed.
                        glog.LogEntry(gError, "Error Populating Oracle Server db. " &
                                      "ListID:" & oRecord.ListID & ". " & sSQLIndex & " " & ex.Message, gMyName, False)
                        ' The same double reporting as in the customer Catch: once to the log with
                        ' the SQL text, and once through NewError with only the exception message.
                        NewError(TableNameQB, "Populating Oracle", ex.Message, "", Nothing)
                    End Try
                Else
                    ' This delete runs for customers whose ship-to list is empty, and gCancel is
                    ' not checked first. After a cancel, customers with empty lists still have
                    ' their rows deleted until the next customer with entries reaches the check
                    ' and ends the method. The call also sits outside the Try, so anything it
                    ' throws leaves this method instead of being logged here.
                    DeleteChildRecordFromDB("shiptoaddressret", oRecord.ListID)
                End If
            Next

            ' Second pass: customer-level additional contacts. It starts only after the ship-to
            ' pass has covered every customer, so the child tables are filled one table at a time,
            ' not one customer at a time.
            For Each oRecord In _customerList
                ' Same rules as the ship-to pass. An empty list means only the delete, so the
                ' stored rows are removed, and a non-empty list replaces them.
                If oRecord.additionalContactList.Count > 0 Then
                    Try
                        ' Checked once per customer with additional contacts, before that
                        ' customer's delete.
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        ' delete all records
                        DeleteChildRecordFromDB("additionalcontactret", oRecord.ListID)
                        ' Raised once for each customer that has additional contacts, after its
                        ' delete. The status line therefore repeats for every such customer in the
                        ' pass.
                        RaiseEvent StatusEvent("Sending to database: AdditionalContactRef")
                        iRowsReceived = 0
                        ' Progress restarts at 1 of n for this customer's additional contacts.
                        iTotalRows = oRecord.additionalContactList.Count
                        ' Each entry becomes its own INSERT. A customer with 4 additional contacts
                        ' produces 1 delete followed by 4 inserts.
                        For Each otestRecord In oRecord.additionalContactList
                            iRowsReceived += 1
                            RaiseEvent RecordEvent(iRowsReceived, iTotalRows)
                            sSQLFields = ""
                            sSQLValues = ""
                            ' we have a new entry
                            sSQLIndex = "INSERT INTO " & "additionalcontactret" & " ( "
                            commandOracle = New OracleCommand
                            With commandOracle
                                .Parameters.Clear()
                                ' ContactName carries no leading comma and must stay first in both
                                ' lists.
                                If otestRecord.ContactName <> "" Then
                                    .Parameters.Add(New OracleParameter("ContactName", otestRecord.ContactName))
                                    sSQLFields = sSQLFields & "ContactName"
                                    sSQLValues = sSQLValues & ":ContactName"
                                End If
                                If otestRecord.ContactValue <> "" Then
                                    ' ContactValue is written only when non-empty. An entry that
                                    ' has a name but no value inserts a row holding just the name
                                    ' and its link columns.
                                    .Parameters.Add(New OracleParameter("ContactValue", otestRecord.ContactValue))
                                    sSQLFields = sSQLFields & ",ContactValue"
                                    sSQLValues = sSQLValues & ",:ContactValue"
                                End If

                                If otestRecord.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", otestRecord.PARENT_IDKEY))
                                    sSQLFields = sSQLFields & ",PARENT_IDKEY"
                                    sSQLValues = sSQLValues & ",:PARENT_IDKEY"
                                End If
                                ' -1 means no sequence number. Any other value is sent as text.
                                If otestRecord.SeqNum <> -1 Then
                                    .Parameters.Add(New OracleParameter("SeqNum", otestRecord.SeqNum.ToString))
                                    sSQLFields = sSQLFields & ",SeqNum"
                                    sSQLValues = sSQLValues & ",:SeqNum"
                                End If

                                ' Example with ContactName and ContactValue set: INSERT INTO
                                ' additionalcontactret ( ContactName,ContactValue ) VALUES (
                                ' :ContactName,:ContactValue ).
                                sSQLIndex = sSQLIndex & sSQLFields & " ) VALUES ( " & sSQLValues & " )"
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = sSQLIndex
                            End With
                            ' Runs one INSERT per entry. An error here jumps to the Catch while
                            ' sSQLIndex still holds this entry's text for the log.
                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()
                        Next

                    Catch ex As Exception
                        ' A failing row ends this customer's additional contacts. Earlier rows in
                        ' the list stay inserted.
                        glog.LogEntry(gError, "Error Populating Oracle Server db. " &
                                      "ListID:" & oRecord.ListID & ". " & sSQLIndex & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Oracle", ex.Message, "", Nothing)
                    End Try
                Else
                    ' As in the ship-to pass, this runs for customers with no additional contacts,
                    ' skips the cancel check and sits outside the Try.
                    DeleteChildRecordFromDB("additionalcontactret", oRecord.ListID)
                End If
            Next

            ' Third pass: contacts, each followed by its own nested additional contacts. This is
            ' the only pass that writes two tables for a customer, contactsret and
            ' additionalcontactret.
            For Each oRecord In _customerList
                ' Contacts are replaced per customer in the same way. An empty list only deletes
                ' the stored contacts.
                If oRecord.contactsRetList.Count > 0 Then
                    Try
                        ' Checked per customer with contacts. The nested additional contacts
                        ' inside are not checked separately.
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        ' delete all records
                        DeleteChildRecordFromDB("contactsret", oRecord.ListID)
                        RaiseEvent StatusEvent("Sending to database: ContactsRet")
                        iRowsReceived = 0
                        ' Progress counts contacts only. The nested additional contacts written
                        ' for each contact do not advance it.
                        iTotalRows = oRecord.contactsRetList.Count
                        ' For each contact, the order is: insert the contact row, delete what is
                        ' stored in additionalcontactret under the contact's ListID, then insert
                        ' the contact's nested list.
                        For Each otestRecord In oRecord.contactsRetList
                            iRowsReceived += 1
                            RaiseEvent RecordEvent(iRowsReceived, iTotalRows)
                            sSQLFields = ""
                            sSQLValues = ""
                            ' we have a new entry
                            sSQLIndex = "INSERT INTO " & "contactsret" & " ( "
                            commandOracle = New OracleCommand
                            With commandOracle
                                ' ListID is the only contact column without a leading comma, so it
                                ' must remain first.
                                If otestRecord.ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("ListID", otestRecord.ListID))
                                    sSQLFields = sSQLFields & "ListID"
                                    sSQLValues = sSQLValues & ":ListID"
                                End If
                                If otestRecord.TimeCreated <> "" Then
                                    ' Parsed with the current culture. An unreadable value stops
                                    ' this customer's remaining contacts.
                                    .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(otestRecord.TimeCreated)))
                                    sSQLFields = sSQLFields & ",TimeCreated"
                                    sSQLValues = sSQLValues & ",:TimeCreated"
                                End If
                                If otestRecord.TimeModified <> "" Then
                                    ' Parsed with the current culture, like TimeCreated. A failure
                                    ' here ends this customer's contacts before the current
                                    ' contact row is sent.
                                    .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(otestRecord.TimeModified)))
                                    sSQLFields = sSQLFields & ",TimeModified"
                                    sSQLValues = sSQLValues & ",:TimeModified"
                                End If
                                If otestRecord.EditSequence <> "" Then
                                    .Parameters.Add(New OracleParameter("EditSequence", otestRecord.EditSequence))
                                    sSQLFields = sSQLFields & ",EditSequence"
                                    sSQLValues = sSQLValues & ",:EditSequence"
                                End If
                                If otestRecord.Contact <> "" Then
                                    .Parameters.Add(New OracleParameter("Contact", otestRecord.Contact))
                                    sSQLFields = sSQLFields & ",Contact"
                                    sSQLValues = sSQLValues & ",:Contact"
                                End If
                                If otestRecord.Salutation <> "" Then
                                    .Parameters.Add(New OracleParameter("Salutation", otestRecord.Salutation))
                                    sSQLFields = sSQLFields & ",Salutation"
                                    sSQLValues = sSQLValues & ",:Salutation"
                                End If
                                If otestRecord.FirstName <> "" Then
                                    .Parameters.Add(New OracleParameter("FirstName", otestRecord.FirstName))
                                    sSQLFields = sSQLFields & ",FirstName"
                                    sSQLValues = sSQLValues & ",:FirstName"
                                End If
                                If otestRecord.MiddleName <> "" Then
                                    .Parameters.Add(New OracleParameter("MiddleName", otestRecord.MiddleName))
                                    sSQLFields = sSQLFields & ",MiddleName"
                                    sSQLValues = sSQLValues & ",:MiddleName"
                                End If
                                If otestRecord.LastName <> "" Then
                                    .Parameters.Add(New OracleParameter("LastName", otestRecord.LastName))
                                    sSQLFields = sSQLFields & ",LastName"
                                    sSQLValues = sSQLValues & ",:LastName"
                                End If
                                If otestRecord.JobTitle <> "" Then
                                    .Parameters.Add(New OracleParameter("JobTitle", otestRecord.JobTitle))
                                    sSQLFields = sSQLFields & ",JobTitle"
                                    sSQLValues = sSQLValues & ",:JobTitle"
                                End If

                                If otestRecord.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", otestRecord.PARENT_IDKEY))
                                    sSQLFields = sSQLFields & ",PARENT_IDKEY"
                                    sSQLValues = sSQLValues & ",:PARENT_IDKEY"
                                End If
                                ' -1 marks no sequence number. Any other value, 0 included, is
                                ' written as text.
                                If otestRecord.SeqNum <> -1 Then
                                    .Parameters.Add(New OracleParameter("SeqNum", otestRecord.SeqNum.ToString))
                                    sSQLFields = sSQLFields & ",SeqNum"
                                    sSQLValues = sSQLValues & ",:SeqNum"
                                End If

                                ' Worked example: with ListID, FirstName and LastName set, the
                                ' text reads 'INSERT INTO contactsret ( ListID,FirstName,LastName
                                ' ) VALUES ( :ListID,:FirstName,:LastName )'.
                                sSQLIndex = sSQLIndex & sSQLFields & " ) VALUES ( " & sSQLValues & " )"
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = sSQLIndex
                            End With
                            ' The contact row is inserted before its own additional contacts, so
                            ' the nested rows always follow a contact row from this run.
                            commandOracle.ExecuteNonQuery()
                            ' The contact's command is disposed before the nested inserts assign
                            ' new commands to commandOracle.
                            commandOracle.Dispose()

                            ' do the additional contacts list

                            DeleteChildRecordFromDB("additionalcontactret", otestRecord.ListID)
                            ' This delete runs for every contact, even when the contact's own list
                            ' is empty. A contact with no entries therefore has its previously
                            ' stored ones removed, as the customer-level passes do for an empty
                            ' list. The rows land in the same
                            ' additionalcontactret table as the customer-level pass above. Here
                            ' the delete is keyed by the contact's ListID, not the customer's.
                            ' These nested rows raise no RecordEvent, so progress stays on the
                            ' contact count.
                            For Each otestRecord1 In otestRecord.additionalContactList
                                ' Cleared for each nested row, because the contact's own field and
                                ' value lists are still held in these strings when the first
                                ' nested row begins.
                                sSQLFields = ""
                                sSQLValues = ""
                                ' we have a new entry
                                sSQLIndex = "INSERT INTO " & "additionalcontactret" & " ( "
                                ' A new command for each nested row keeps the contact's parameters
                                ' out of this statement.
                                commandOracle = New OracleCommand
                                With commandOracle
                                    ' The nested rows use the same four columns as the
                                    ' customer-level additional contacts: ContactName,
                                    ' ContactValue, PARENT_IDKEY and SeqNum. ContactName again
                                    ' opens both lists without a leading comma.
                                    If otestRecord1.ContactName <> "" Then
                                        .Parameters.Add(New OracleParameter("ContactName", otestRecord1.ContactName))
                                        sSQLFields = sSQLFields & "ContactName"
                                        sSQLValues = sSQLValues & ":ContactName"
                                    End If
                                    If otestRecord1.ContactValue <> "" Then
                                        .Parameters.Add(New OracleParameter("ContactValue", otestRecord1.ContactValue))
                                        sSQLFields = sSQLFields & ",ContactValue"
                                        sSQLValues = sSQLValues & ",:ContactValue"
                                    End If

                                    If otestRecord1.PARENT_IDKEY <> "" Then
                                        .Parameters.Add(New OracleParameter("PARENT_IDKEY", otestRecord1.PARENT_IDKEY))
                                        sSQLFields = sSQLFields & ",PARENT_IDKEY"
                                        sSQLValues = sSQLValues & ",:PARENT_IDKEY"
                                    End If
                                    ' -1 again means no sequence number. Any other value, 0
                                    ' included, is sent as its text.
                                    If otestRecord1.SeqNum <> -1 Then
                                        .Parameters.Add(New OracleParameter("SeqNum", otestRecord1.SeqNum.ToString))
                                        sSQLFields = sSQLFields & ",SeqNum"
                                        sSQLValues = sSQLValues & ",:SeqNum"
                                    End If

                                    ' Example with ContactName and SeqNum set: INSERT INTO
                                    ' additionalcontactret ( ContactName,SeqNum ) VALUES (
                                    ' :ContactName,:SeqNum ).
                                    sSQLIndex = sSQLIndex & sSQLFields & " ) VALUES ( " & sSQLValues & " )"
                                    .Connection = oConnOracle
                                    .CommandType = CommandType.Text
                                    .CommandText = sSQLIndex
                                End With
                                ' Each nested entry is its own statement. A contact with 2 nested
                                ' entries adds 2 inserts after its own row, and a failure in
                                ' either one ends the customer's whole contact list through the
                                ' Catch.
                                commandOracle.ExecuteNonQuery()
                                commandOracle.Dispose()
                            Next

                        Next
                    Catch ex As Exception
                        ' A failure in a contact, or in one of its nested rows, abandons the rest
                        ' of this customer's contacts. Rows inserted before the failure remain.
                        glog.LogEntry(gError, "Error Populating Oracle Server db. " &
                                      "ListID:" & oRecord.ListID & ". " & sSQLIndex & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Oracle", ex.Message, "", Nothing)
                    End Try
                Else
                    ' Only contactsret is cleared here, keyed by the customer's ListID. Rows in
                    ' additionalcontactret are deleted only inside the loop above, under each
                    ' contact's ListID, so this branch does not touch them.
                    DeleteChildRecordFromDB("contactsret", oRecord.ListID)
                End If
            Next

            ' Fourth and last pass: additional notes. It starts only after the contacts pass has
            ' gone through every customer.
            For Each oRecord In _customerList
                ' Notes are replaced per customer with the same rule: no notes means only the
                ' delete.
                If oRecord.additionalNotesRetList.Count > 0 Then
                    Try
                        ' The last cancel point. Exiting here leaves earlier passes complete.
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        ' delete all records
                        DeleteChildRecordFromDB("additionalnotesret", oRecord.ListID)
                        RaiseEvent StatusEvent("Sending to database: AdditionalNotesRet")
                        iRowsReceived = 0
                        iTotalRows = oRecord.additionalNotesRetList.Count
                        ' One INSERT per note. A customer with 2 notes produces 1 delete followed
                        ' by 2 inserts.
                        For Each otestRecord In oRecord.additionalNotesRetList
                            iRowsReceived += 1
                            RaiseEvent RecordEvent(iRowsReceived, iTotalRows)
                            sSQLFields = ""
                            sSQLValues = ""
                            ' we have a new entry
                            sSQLIndex = "INSERT INTO " & "additionalnotesret" & " ( "
                            commandOracle = New OracleCommand
                            With commandOracle
                                .Parameters.Clear()
                                ' NoteID carries no leading comma and must stay first in both
                                ' lists.
                                If otestRecord.NoteID <> "" Then
                                    .Parameters.Add(New OracleParameter("NoteID", otestRecord.NoteID))
                                    sSQLFields = sSQLFields & "NoteID"
                                    sSQLValues = sSQLValues & ":NoteID"
                                End If
                                If otestRecord.DateNote <> "" Then
                                    ' Parsed with the current culture. A note date that cannot be
                                    ' read ends this customer's notes at that entry.
                                    .Parameters.Add(New OracleParameter("DateNote", Convert.ToDateTime(otestRecord.DateNote)))
                                    sSQLFields = sSQLFields & ",DateNote"
                                    sSQLValues = sSQLValues & ",:DateNote"
                                End If
                                If otestRecord.Notes <> "" Then
                                    ' The note text is bound exactly as the record holds it, with
                                    ' no trimming.
                                    .Parameters.Add(New OracleParameter("Notes", otestRecord.Notes))
                                    sSQLFields = sSQLFields & ",Notes"
                                    sSQLValues = sSQLValues & ",:Notes"
                                End If
                                If otestRecord.PARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", otestRecord.PARENT_IDKEY))
                                    sSQLFields = sSQLFields & ",PARENT_IDKEY"
                                    sSQLValues = sSQLValues & ",:PARENT_IDKEY"
                                End If
                                ' -1 marks no sequence number. Any other value is sent as text.
                                If otestRecord.SeqNum <> -1 Then
                                    .Parameters.Add(New OracleParameter("SeqNum", otestRecord.SeqNum.ToString))
                                    sSQLFields = sSQLFields & ",SeqNum"
                                    sSQLValues = sSQLValues & ",:SeqNum"
                                End If

                                ' Example with NoteID, Notes and PARENT_IDKEY set: INSERT INTO
                                ' additionalnotesret ( NoteID,Notes,PARENT_IDKEY ) VALUES (
                                ' :NoteID,:Notes,:PARENT_IDKEY ).
                                sSQLIndex = sSQLIndex & sSQLFields & " ) VALUES ( " & sSQLValues & " )"
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = sSQLIndex
                            End With
                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()
                        Next
                    Catch ex As Exception
                        ' One failing note stops the rest of this customer's notes. Later
                        ' customers still get their notes written.
                        glog.LogEntry(gError, "Error Populating Oracle Server db. " &
                                      "ListID:" & oRecord.ListID & ". " & sSQLIndex & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Oracle", ex.Message, "", Nothing)
                    End Try
                Else
                    ' Runs for customers with no notes, and gCancel is not checked first. Stored
                    ' notes are therefore still removed after a cancel, until the next customer
                    ' with notes reaches the check and ends the method.
                    DeleteChildRecordFromDB("additionalnotesret", oRecord.ListID)
                End If
            Next
        End If

    End Sub

End Class
