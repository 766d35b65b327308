Imports MySql.Data.MySqlClient


Partial Public Class Invoices

#Region "Populate"

    '*********************************************************************************************************************
    '
    ' MySQLServerPopulate
    '*********************************************************************************************************************
    Private Sub MySQLServerPopulate(ByVal _invoiceList As List(Of Invoice))
        ' Writes each invoice in _invoiceList to the invoice table. It updates the row when one
        ' with the same TxnID is found and inserts one otherwise. When gSupportSubTablesPopulate
        ' is set, it then replaces the linkedtxnret, invoicelineret and invoicelinegroupret rows
        ' of every invoice that has children of that kind, and deletes them for an invoice that
        ' has none.
        Dim sql As String = ""
        ' sqlins and sqlval hold the column list and the parameter list of whichever INSERT is
        ' being built. The invoice insert and all three sub-table passes share them, and each
        ' statement clears them before it starts. No column or parameter name from one row can
        ' therefore leak into the next row's statement.
        Dim sqlins As String = ""
        ' sqlfld holds only the text of the row-count lookup. The UPDATE and INSERT statements are
        ' built in sql, so the lookup text is never mixed into them.
        Dim sqlfld As String = ""
        ' sqlval is appended in step with sqlins. After any number of fields, its nth entry is the
        ' parameter for the nth column in sqlins.
        Dim sqlval As String = ""
        ' RecCount lives outside the loop and is only set when the lookup below runs. An invoice
        ' whose lookup is skipped therefore sees the count from the last lookup made, or 0 if none
        ' has run yet. A 0 sends it down the insert path.
        Dim RecCount As Object = 0

        '--------- Populate table data
        For Each recInvoice As Invoice In _invoiceList
            ' Each invoice has its own Try. A value that will not convert, or a statement that
            ' fails, only costs that one invoice: the Catch logs it and the loop continues.
            Try
                ' Cancellation is checked before each invoice. Invoices already written stay
                ' written. Exit Sub also skips the whole sub-table phase, so no child rows are
                ' written for any invoice in this call.
                If gCancel = True Then
                    ' CancelEvent handlers run before Exit Sub returns, so they see the counters
                    ' as they stand. gRecordSent does not yet include this invoice, and
                    ' gRowsUpdated and gRowsAdded count only the invoices already written.
                    RaiseEvent CancelEvent()
                    ' Exit Sub leaves from inside the Try, so no Catch runs and no error is logged
                    ' or recorded through NewError for a cancel. The caller sees a normal return.
                    Exit Sub
                End If
                ' gRecordSent counts invoices attempted, not invoices written. It is raised before
                ' any statement runs, so a failing invoice still counts. gRowsUpdated and
                ' gRowsAdded move only after a statement succeeds.
                gRecordSent += 1

                ' sql is cleared before each invoice. Each path below then sets it again from its
                ' own starting text, either the UPDATE or the INSERT, so nothing from the previous
                ' invoice's statement stays in it.
                sql = ""
                ' The status text is raised once per invoice, before the lookup and the write. It
                ' tells which table is being written, not whether this invoice then succeeds.
                RaiseEvent StatusEvent("Sending to database: Invoice")
                ' Progress here is per invoice, against gtotalRecord. The sub-table loops raise
                ' the same event with counts for one parent's children, so the two kinds of
                ' progress share this event.
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                '   If there is possibility that records may already exist in the table then....
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    ' See if the record exists so we know wether to update or insert
                    sqlfld = "SELECT COUNT(*) FROM invoice WHERE TxnID = @TxnID"
                    ' The count is only used as a yes or no. Two or more rows with this TxnID
                    ' still take the update path, and the WHERE clause there then changes every
                    ' one of them.
                    commandMySQL = New MySqlCommand(sqlfld, oConnMySQL)
                    ' The TxnID goes in as a parameter, not as part of the text. Quotes or other
                    ' characters in it are sent as data and cannot change the SQL that runs.
                    commandMySQL.Parameters.AddWithValue("@TxnID", recInvoice.TxnID)
                    ' MySQL returns COUNT(*) as a 64-bit integer inside an Object. The > 0 test
                    ' below compares it through late binding.
                    RecCount = commandMySQL.ExecuteScalar()
                    ' COUNT(*) always yields exactly one row, so the value read above is a number,
                    ' and it is 0 when no row has this TxnID. The lookup command is disposed
                    ' before the update or insert command for the same invoice is made.
                    commandMySQL.Dispose()
                End If

                ' Only the count chooses the path. When the lookup was skipped, the invoice is
                ' inserted without any check for an existing row.
                If RecCount > 0 Then    ' Update
                    ' For an invoice with only TimeCreated and RefNumber set, the finished text
                    ' is: UPDATE invoice Set TimeCreated
                    ' =@TimeCreated,RefNumber=@RefNumber,LSData=@LSData WHERE TxnID=@TxnID
                    sql = "UPDATE invoice Set "

                    ' A fresh command is made for each invoice. Its connection and text are set
                    ' after all the parameters, because the text is not known until every field
                    ' has been checked.
                    commandMySQL = New MySqlCommand()
                    ' Inside this With block every .Parameters call and property assignment acts
                    ' on the command just created. The parameters are added as each field is
                    ' checked, in the same order the SET entries are appended.
                    With commandMySQL
                        .Parameters.Clear()

                        '  These fields can be updated (we cannot update the primary key or parent key.
                        If recInvoice.TimeCreated <> "" Then
                            ' This entry is the only one with no leading comma, and every later
                            ' entry starts with one. When TimeCreated is empty, the leading comma
                            ' is removed once the SET list is built.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(recInvoice.TimeCreated))
                            ' The text appended here is TimeCreated =@TimeCreated, with a space
                            ' before the equals sign. SQL ignores the space. The Replace further
                            ' down looks only for the comma case, so this entry never needs it.
                            sql = sql & "TimeCreated =@TimeCreated"
                        End If
                        ' Convert.ToDateTime parses with the current thread culture. Text that
                        ' carries a UTC offset is turned into the local time of the machine
                        ' running this code, so the same source value can be stored as different
                        ' times on machines in different time zones. AddWithValue then sends the
                        ' result as a DateTime parameter.
                        If recInvoice.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(recInvoice.TimeModified))
                            sql = sql & ",TimeModified=@TimeModified"
                        End If
                        ' EditSequence is replaced only when the invoice object carries one. An
                        ' invoice without it keeps whatever sequence the row already holds.
                        If recInvoice.EditSequence <> "" Then
                            ' EditSequence is stored as text, exactly as received.
                            .Parameters.AddWithValue("@EditSequence", recInvoice.EditSequence)
                            sql = sql & ",EditSequence=@EditSequence"
                        End If
                        If recInvoice.TxnNumber <> "" Then
                            ' Int32.Parse throws on non-numeric text, and throws OverflowException
                            ' for anything above 2147483647. Either way the invoice is logged and
                            ' skipped.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(recInvoice.TxnNumber))
                            ' Int32.Parse with default styles accepts surrounding spaces and a
                            ' leading sign, so " 42 " gives 42. It allows no thousands separator,
                            ' so "1,000" throws and this invoice goes to the Catch.
                            sql = sql & ",TxnNumber=@TxnNumber"
                        End If
                        ' Each reference is stored as two separate columns, a ListID and a
                        ' FullName, and each is written only when non-empty. An invoice whose
                        ' CustomerRef_FullName is set but whose ListID is empty updates the name
                        ' and leaves the stored ListID as it was.
                        If recInvoice.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", recInvoice.CustomerRef_ListID)
                            sql = sql & ",CustomerRef_ListID=@CustomerRef_ListID"
                        End If
                        If recInvoice.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", recInvoice.CustomerRef_FullName)
                            sql = sql & ",CustomerRef_FullName=@CustomerRef_FullName"
                        End If
                        ' Class, AR account and template references follow the same rule: each
                        ' half is written on its own. A row can therefore end up with a ListID
                        ' from one update and a FullName from a later one.
                        If recInvoice.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", recInvoice.ClassRef_ListID)
                            sql = sql & ",ClassRef_ListID=@ClassRef_ListID"
                        End If
                        If recInvoice.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", recInvoice.ClassRef_FullName)
                            sql = sql & ",ClassRef_FullName=@ClassRef_FullName"
                        End If
                        If recInvoice.ARAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_ListID", recInvoice.ARAccountRef_ListID)
                            sql = sql & ",ARAccountRef_ListID=@ARAccountRef_ListID"
                        End If
                        If recInvoice.ARAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_FullName", recInvoice.ARAccountRef_FullName)
                            sql = sql & ",ARAccountRef_FullName=@ARAccountRef_FullName"
                        End If
                        If recInvoice.TemplateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", recInvoice.TemplateRef_ListID)
                            sql = sql & ",TemplateRef_ListID=@TemplateRef_ListID"
                        End If
                        If recInvoice.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", recInvoice.TemplateRef_FullName)
                            sql = sql & ",TemplateRef_FullName=@TemplateRef_FullName"
                        End If
                        ' TxnDate uses the same culture-bound date parse as the time stamps. Text
                        ' with no time part becomes midnight of that day in the DateTime that is
                        ' sent.
                        If recInvoice.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(recInvoice.TxnDate))
                            sql = sql & ",TxnDate=@TxnDate"
                        End If
                        ' RefNumber is passed as text and is never parsed. A value such as 00123
                        ' keeps its leading zeros, and one such as A-7 is accepted as it stands.
                        If recInvoice.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", recInvoice.RefNumber)
                            sql = sql & ",RefNumber=@RefNumber"
                        End If
                        ' Address lines follow the non-empty rule too, so an update cannot blank a
                        ' line. If the source Addr2 is now empty, the column is left out of the
                        ' SET list and the old Addr2 stays in the row. The same holds for every
                        ' optional field on this path.
                        If recInvoice.BillAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr1", recInvoice.BillAddress_Addr1)
                            sql = sql & ",BillAddress_Addr1=@BillAddress_Addr1"
                        End If
                        If recInvoice.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", recInvoice.BillAddress_Addr2)
                            sql = sql & ",BillAddress_Addr2=@BillAddress_Addr2"
                        End If
                        If recInvoice.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", recInvoice.BillAddress_Addr3)
                            sql = sql & ",BillAddress_Addr3=@BillAddress_Addr3"
                        End If
                        If recInvoice.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", recInvoice.BillAddress_Addr4)
                            sql = sql & ",BillAddress_Addr4=@BillAddress_Addr4"
                        End If
                        If recInvoice.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", recInvoice.BillAddress_Addr5)
                            sql = sql & ",BillAddress_Addr5=@BillAddress_Addr5"
                        End If
                        If recInvoice.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", recInvoice.BillAddress_City)
                            sql = sql & ",BillAddress_City=@BillAddress_City"
                        End If
                        If recInvoice.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", recInvoice.BillAddress_State)
                            sql = sql & ",BillAddress_State=@BillAddress_State"
                        End If
                        ' Postal codes are text, so a code such as 01234 is stored with its
                        ' leading zero, and letters and spaces pass through unchanged.
                        If recInvoice.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", recInvoice.BillAddress_PostalCode)
                            sql = sql & ",BillAddress_PostalCode=@BillAddress_PostalCode"
                        End If
                        If recInvoice.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", recInvoice.BillAddress_Country)
                            sql = sql & ",BillAddress_Country=@BillAddress_Country"
                        End If
                        If recInvoice.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", recInvoice.BillAddress_Note)
                            sql = sql & ",BillAddress_Note=@BillAddress_Note"
                        End If
                        ' The ship-to block repeats the bill-to block field for field under
                        ' ShipAddress_ column names, with the same rule: an empty source line
                        ' keeps the stored value.
                        If recInvoice.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", recInvoice.ShipAddress_Addr1)
                            sql = sql & ",ShipAddress_Addr1=@ShipAddress_Addr1"
                        End If
                        If recInvoice.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", recInvoice.ShipAddress_Addr2)
                            sql = sql & ",ShipAddress_Addr2=@ShipAddress_Addr2"
                        End If
                        If recInvoice.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", recInvoice.ShipAddress_Addr3)
                            sql = sql & ",ShipAddress_Addr3=@ShipAddress_Addr3"
                        End If
                        If recInvoice.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", recInvoice.ShipAddress_Addr4)
                            sql = sql & ",ShipAddress_Addr4=@ShipAddress_Addr4"
                        End If
                        If recInvoice.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", recInvoice.ShipAddress_Addr5)
                            sql = sql & ",ShipAddress_Addr5=@ShipAddress_Addr5"
                        End If
                        If recInvoice.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", recInvoice.ShipAddress_City)
                            sql = sql & ",ShipAddress_City=@ShipAddress_City"
                        End If
                        If recInvoice.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", recInvoice.ShipAddress_State)
                            sql = sql & ",ShipAddress_State=@ShipAddress_State"
                        End If
                        If recInvoice.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", recInvoice.ShipAddress_PostalCode)
                            sql = sql & ",ShipAddress_PostalCode=@ShipAddress_PostalCode"
                        End If
                        If recInvoice.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", recInvoice.ShipAddress_Country)
                            sql = sql & ",ShipAddress_Country=@ShipAddress_Country"
                        End If
                        If recInvoice.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", recInvoice.ShipAddress_Note)
                            sql = sql & ",ShipAddress_Note=@ShipAddress_Note"
                        End If
                        If recInvoice.IsPending <> "" Then
                            ' Convert.ToBoolean accepts only the words True or False, in any
                            ' letter case. Text such as "1", "0" or "yes" throws, and the invoice
                            ' is skipped.
                            .Parameters.AddWithValue("@IsPending", Convert.ToBoolean(recInvoice.IsPending))
                            ' The boolean parse ignores leading and trailing spaces, so " true "
                            ' is accepted as True. A value of only spaces is not empty to the test
                            ' above, so it reaches the parse, throws, and skips the invoice.
                            sql = sql & ",IsPending=@IsPending"
                        End If
                        ' IsFinanceCharge is parsed by the same rule as IsPending and sent as a
                        ' Boolean parameter.
                        If recInvoice.IsFinanceCharge <> "" Then
                            .Parameters.AddWithValue("@IsFinanceCharge", Convert.ToBoolean(recInvoice.IsFinanceCharge))
                            sql = sql & ",IsFinanceCharge=@IsFinanceCharge"
                        End If
                        ' PONumber is stored as text, exactly as held on the invoice, with no
                        ' trimming or length check here.
                        If recInvoice.PONumber <> "" Then
                            .Parameters.AddWithValue("@PONumber", recInvoice.PONumber)
                            sql = sql & ",PONumber=@PONumber"
                        End If
                        If recInvoice.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", recInvoice.TermsRef_ListID)
                            sql = sql & ",TermsRef_ListID=@TermsRef_ListID"
                        End If
                        If recInvoice.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", recInvoice.TermsRef_FullName)
                            sql = sql & ",TermsRef_FullName=@TermsRef_FullName"
                        End If
                        ' A DueDate of only spaces passes the non-empty test and then fails
                        ' Convert.ToDateTime. The whole invoice is then skipped, including the
                        ' fields already added to the command.
                        If recInvoice.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(recInvoice.DueDate))
                            sql = sql & ",DueDate=@DueDate"
                        End If
                        If recInvoice.SalesRepRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", recInvoice.SalesRepRef_ListID)
                            sql = sql & ",SalesRepRef_ListID=@SalesRepRef_ListID"
                        End If
                        If recInvoice.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", recInvoice.SalesRepRef_FullName)
                            sql = sql & ",SalesRepRef_FullName=@SalesRepRef_FullName"
                        End If
                        ' FOB is free text and is written as held, like the other text fields on
                        ' this path.
                        If recInvoice.FOB <> "" Then
                            .Parameters.AddWithValue("@FOB", recInvoice.FOB)
                            sql = sql & ",FOB=@FOB"
                        End If
                        If recInvoice.ShipDate <> "" Then
                            .Parameters.AddWithValue("@ShipDate", Convert.ToDateTime(recInvoice.ShipDate))
                            sql = sql & ",ShipDate=@ShipDate"
                        End If
                        If recInvoice.ShipMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", recInvoice.ShipMethodRef_ListID)
                            sql = sql & ",ShipMethodRef_ListID=@ShipMethodRef_ListID"
                        End If
                        If recInvoice.ShipMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", recInvoice.ShipMethodRef_FullName)
                            sql = sql & ",ShipMethodRef_FullName=@ShipMethodRef_FullName"
                        End If
                        ' With the invariant culture the comma is a thousands separator, not a
                        ' decimal mark. 1,234.50 gives 1234.50, and 12,5 gives 125. Text that is
                        ' not a number throws, and the invoice is skipped.
                        If recInvoice.Subtotal <> "" Then
                            ' Convert.ToDecimal uses the invariant culture, so a dot is always the
                            ' decimal separator.
                            .Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(recInvoice.Subtotal, Globalization.CultureInfo.InvariantCulture))
                            sql = sql & ",Subtotal=@Subtotal"
                        End If
                        If recInvoice.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", recInvoice.ItemSalesTaxRef_ListID)
                            sql = sql & ",ItemSalesTaxRef_ListID=@ItemSalesTaxRef_ListID"
                        End If
                        If recInvoice.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", recInvoice.ItemSalesTaxRef_FullName)
                            sql = sql & ",ItemSalesTaxRef_FullName=@ItemSalesTaxRef_FullName"
                        End If
                        If recInvoice.SalesTaxPercentage <> "" Then
                            ' The percentage is stored exactly as given; nothing here scales it.
                            .Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(recInvoice.SalesTaxPercentage, Globalization.CultureInfo.InvariantCulture))
                            ' SalesTaxPercentage keeps the value exactly as parsed. For example,
                            ' 7.25 is sent as the decimal 7.25, not 0.0725.
                            sql = sql & ",SalesTaxPercentage=@SalesTaxPercentage"
                        End If
                        If recInvoice.SalesTaxTotal <> "" Then
                            .Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(recInvoice.SalesTaxTotal, Globalization.CultureInfo.InvariantCulture))
                            sql = sql & ",SalesTaxTotal=@SalesTaxTotal"
                        End If
                        ' A negative amount such as -25.00 parses normally and is stored with its
                        ' sign. A trailing sign, as in 25.00-, is also accepted by this parse and
                        ' gives -25.00.
                        If recInvoice.AppliedAmount <> "" Then
                            .Parameters.AddWithValue("@AppliedAmount", Convert.ToDecimal(recInvoice.AppliedAmount, Globalization.CultureInfo.InvariantCulture))
                            sql = sql & ",AppliedAmount=@AppliedAmount"
                        End If
                        If recInvoice.BalanceRemaining <> "" Then
                            .Parameters.AddWithValue("@BalanceRemaining", Convert.ToDecimal(recInvoice.BalanceRemaining, Globalization.CultureInfo.InvariantCulture))
                            sql = sql & ",BalanceRemaining=@BalanceRemaining"
                        End If
                        If recInvoice.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", recInvoice.CurrencyRef_ListID)
                            sql = sql & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If
                        If recInvoice.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", recInvoice.CurrencyRef_FullName)
                            sql = sql & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If
                        ' The rate is stored as parsed. Nothing here checks it against the
                        ' currency fields or recomputes any home-currency amount from it.
                        If recInvoice.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(recInvoice.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            sql = sql & ",ExchangeRate=@ExchangeRate"
                        End If
                        If recInvoice.BalRemainingInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@BalRemainingInHomeCurrency", Convert.ToDecimal(recInvoice.BalRemainingInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            sql = sql & ",BalRemainingInHomeCurrency=@BalRemainingInHomeCurrency"
                        End If
                        ' Memo is written as held, so line breaks or quotes in it reach the column
                        ' unchanged through the parameter.
                        If recInvoice.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", recInvoice.Memo)
                            sql = sql & ",Memo=@Memo"
                        End If
                        ' IsPaid, IsToBePrinted, IsToBeEmailed and IsTaxIncluded each follow the
                        ' boolean rule above. Each is sent only when non-empty, so an update never
                        ' resets a stored flag to False just because the source left it blank.
                        If recInvoice.IsPaid <> "" Then
                            .Parameters.AddWithValue("@IsPaid", Convert.ToBoolean(recInvoice.IsPaid))
                            sql = sql & ",IsPaid=@IsPaid"
                        End If
                        If recInvoice.CustomerMsgRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", recInvoice.CustomerMsgRef_ListID)
                            sql = sql & ",CustomerMsgRef_ListID=@CustomerMsgRef_ListID"
                        End If
                        If recInvoice.CustomerMsgRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", recInvoice.CustomerMsgRef_FullName)
                            sql = sql & ",CustomerMsgRef_FullName=@CustomerMsgRef_FullName"
                        End If
                        If recInvoice.IsToBePrinted <> "" Then
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(recInvoice.IsToBePrinted))
                            sql = sql & ",IsToBePrinted=@IsToBePrinted"
                        End If
                        If recInvoice.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(recInvoice.IsToBeEmailed))
                            sql = sql & ",IsToBeEmailed=@IsToBeEmailed"
                        End If
                        If recInvoice.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(recInvoice.IsTaxIncluded))
                            sql = sql & ",IsTaxIncluded=@IsTaxIncluded"
                        End If
                        If recInvoice.CustSalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", recInvoice.CustSalesTaxCodeRef_ListID)
                            sql = sql & ",CustSalesTaxCodeRef_ListID=@CustSalesTaxCodeRef_ListID"
                        End If
                        If recInvoice.CustSalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", recInvoice.CustSalesTaxCodeRef_FullName)
                            sql = sql & ",CustSalesTaxCodeRef_FullName=@CustSalesTaxCodeRef_FullName"
                        End If
                        ' SuggestedDiscountAmount uses the invariant decimal parse, and
                        ' SuggestedDiscountDate below uses the current-culture date parse. Either
                        ' can fail on its own and skip the invoice.
                        If recInvoice.SuggestedDiscountAmount <> "" Then
                            .Parameters.AddWithValue("@SuggestedDiscountAmount", Convert.ToDecimal(recInvoice.SuggestedDiscountAmount, Globalization.CultureInfo.InvariantCulture))
                            sql = sql & ",SuggestedDiscountAmount=@SuggestedDiscountAmount"
                        End If
                        If recInvoice.SuggestedDiscountDate <> "" Then
                            .Parameters.AddWithValue("@SuggestedDiscountDate", Convert.ToDateTime(recInvoice.SuggestedDiscountDate))
                            sql = sql & ",SuggestedDiscountDate=@SuggestedDiscountDate"
                        End If
                        ' Other is passed as text with no parse.
                        If recInvoice.Other <> "" Then
                            .Parameters.AddWithValue("@Other", recInvoice.Other)
                            sql = sql & ",Other=@Other"
                        End If
                        ' ExternalGUID is passed as text and is not checked for form here.
                        If recInvoice.ExternalGUID <> "" Then
                            ' A value of only spaces counts as non-empty and is written as it
                            ' stands.
                            .Parameters.AddWithValue("@ExternalGUID", recInvoice.ExternalGUID)
                            sql = sql & ",ExternalGUID=@ExternalGUID"
                        End If
                        ' The fifteen invoice custom fields map name for name to the columns
                        ' CustomField1 through CustomField15 and are stored as text. As with other
                        ' fields, an empty one leaves the stored value in place.
                        If recInvoice.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", recInvoice.CustomField1)
                            sql = sql & ",CustomField1=@CustomField1"
                        End If
                        If recInvoice.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", recInvoice.CustomField2)
                            sql = sql & ",CustomField2=@CustomField2"
                        End If
                        If recInvoice.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", recInvoice.CustomField3)
                            sql = sql & ",CustomField3=@CustomField3"
                        End If
                        If recInvoice.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", recInvoice.CustomField4)
                            sql = sql & ",CustomField4=@CustomField4"
                        End If
                        If recInvoice.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", recInvoice.CustomField5)
                            sql = sql & ",CustomField5=@CustomField5"
                        End If
                        If recInvoice.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", recInvoice.CustomField6)
                            sql = sql & ",CustomField6=@CustomField6"
                        End If
                        If recInvoice.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", recInvoice.CustomField7)
                            sql = sql & ",CustomField7=@CustomField7"
                        End If
                        If recInvoice.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", recInvoice.CustomField8)
                            sql = sql & ",CustomField8=@CustomField8"
                        End If
                        If recInvoice.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", recInvoice.CustomField9)
                            sql = sql & ",CustomField9=@CustomField9"
                        End If
                        If recInvoice.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", recInvoice.CustomField10)
                            sql = sql & ",CustomField10=@CustomField10"
                        End If
                        If recInvoice.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", recInvoice.CustomField11)
                            sql = sql & ",CustomField11=@CustomField11"
                        End If
                        If recInvoice.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", recInvoice.CustomField12)
                            sql = sql & ",CustomField12=@CustomField12"
                        End If
                        If recInvoice.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", recInvoice.CustomField13)
                            sql = sql & ",CustomField13=@CustomField13"
                        End If
                        If recInvoice.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", recInvoice.CustomField14)
                            sql = sql & ",CustomField14=@CustomField14"
                        End If
                        If recInvoice.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", recInvoice.CustomField15)
                            sql = sql & ",CustomField15=@CustomField15"
                        End If
                        ' LSData is set to an empty string on every update, whatever it held
                        ' before. The insert path leaves this column out, so new rows get the
                        ' column's default.
                        .Parameters.AddWithValue("@LSData", "")
                        ' LSData is appended after the last optional field and before the Replace.
                        ' The SET list therefore always has at least this one entry, even for an
                        ' invoice with every other field empty.
                        sql = sql & ",LSData=@LSData"
                        ' Take an invoice with TimeCreated empty and only TimeModified set. The
                        ' text so far is UPDATE invoice Set
                        ' ,TimeModified=@TimeModified,LSData=@LSData, and this Replace turns it
                        ' into UPDATE invoice Set TimeModified=@TimeModified,LSData=@LSData. With
                        ' every optional field empty, the result is UPDATE invoice Set
                        ' LSData=@LSData.
                        sql = sql.Replace("UPDATE invoice Set ,", "UPDATE invoice Set ")
                        ' UserData is written only when non-empty, like the other fields, so an
                        ' update never clears a stored value.
                        If recInvoice.UserData <> "" Then
                            ' UserData is appended after the Replace has run. The Replace matches
                            ' only the opening comma, so this entry and the WHERE clause are not
                            ' touched by it.
                            .Parameters.AddWithValue("@UserData", recInvoice.UserData)
                            sql = sql & ",UserData=@UserData"
                        End If

                        ' TxnID is used only to pick the row. The key column is never part of the
                        ' SET list.
                        .Parameters.AddWithValue("@TxnID", If(recInvoice.TxnID, ""))
                        ' If(recInvoice.TxnID, "") gives an empty string when TxnID is Nothing, so
                        ' @TxnID always holds a string. In Visual Basic, a string that is Nothing
                        ' also compares equal to "" in the tests above, so a Nothing field is
                        ' treated like an empty one throughout this method.
                        sql = sql & " WHERE TxnID=@TxnID"
                        ' Connection, type and text are set last. By now every parameter named in
                        ' the text has been added under the same name.
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        ' The MySQL client binds parameters by name, so each @name in the text
                        ' must match a parameter added above. The order in which they were added
                        ' does not matter.
                        .CommandText = sql
                    End With
                    ' The update counter below moves only if this statement succeeds. A failure
                    ' here goes straight to the Catch.
                    commandMySQL.ExecuteNonQuery()
                    ' The command is disposed right after it runs. commandMySQL, which is declared
                    ' outside this method, still refers to it until the next New MySqlCommand.
                    commandMySQL.Dispose()

                    ' The return value of ExecuteNonQuery, the number of rows changed, is not
                    ' read. The counter rises by one per statement, whether the WHERE clause
                    ' matched one row, two rows, or none because the row was removed after the
                    ' lookup.
                    GlobalVariable.gRowsUpdated += 1

                Else        'Insert

                    ' The column list and the value list are built in step. Each field appends its
                    ' column name to sqlins and its parameter name to sqlval in the same order, so
                    ' the nth column receives the nth value.
                    sqlins = ""
                    ' A fresh pair of empty lists is started for this invoice. Both grow only
                    ' through the If blocks below.
                    sqlval = ""
                    ' With only TxnID and TxnDate set, the finished text is: INSERT INTO invoice (
                    ' TxnID,TxnDate ) VALUES ( @TxnID,@TxnDate )
                    sql = "INSERT INTO invoice ( "

                    ' A new command is made for the insert, as on the update path, so no parameter
                    ' from the lookup or from an earlier invoice is on it.
                    commandMySQL = New MySqlCommand()
                    With commandMySQL
                        .Parameters.Clear()

                        ' TxnID is the only entry appended without a leading comma. Both lists are
                        ' well formed only when TxnID is present.
                        If recInvoice.TxnID <> "" Then
                            ' On this path TxnID is written as an ordinary column. On the update
                            ' path it appears only in the WHERE clause.
                            .Parameters.AddWithValue("@TxnID", recInvoice.TxnID)
                            ' If TxnID is empty, both lists start with a comma, for example INSERT
                            ' INTO invoice ( ,TxnDate ) VALUES ( ,@TxnDate ). MySQL rejects that
                            ' text, ExecuteNonQuery throws, the Catch logs this invoice, and
                            ' gRowsAdded does not move.
                            sqlins = sqlins & "TxnID"
                            sqlval = sqlval & "@TxnID"
                        End If
                        ' Empty fields are left out of the statement altogether, so their columns
                        ' take whatever default the table gives them.
                        If recInvoice.TimeCreated <> "" Then
                            ' The time stamps use the current-culture parse. Text with a UTC
                            ' offset is turned into local time, as on the update path.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(recInvoice.TimeCreated))
                            sqlins = sqlins & ",TimeCreated"
                            sqlval = sqlval & ",@TimeCreated"
                        End If
                        If recInvoice.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(recInvoice.TimeModified))
                            sqlins = sqlins & ",TimeModified"
                            sqlval = sqlval & ",@TimeModified"
                        End If
                        If recInvoice.EditSequence <> "" Then
                            ' EditSequence is stored as text, so its digits are kept exactly as
                            ' received.
                            .Parameters.AddWithValue("@EditSequence", recInvoice.EditSequence)
                            sqlins = sqlins & ",EditSequence"
                            sqlval = sqlval & ",@EditSequence"
                        End If
                        If recInvoice.TxnNumber <> "" Then
                            ' Same parse as on the update path: non-numeric text, or a value
                            ' beyond Int32, skips this invoice.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(recInvoice.TxnNumber))
                            sqlins = sqlins & ",TxnNumber"
                            sqlval = sqlval & ",@TxnNumber"
                        End If
                        ' As on the update path, each reference half is a separate optional
                        ' column. An insert with only a FullName leaves the ListID column to its
                        ' default.
                        If recInvoice.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", recInvoice.CustomerRef_ListID)
                            sqlins = sqlins & ",CustomerRef_ListID"
                            sqlval = sqlval & ",@CustomerRef_ListID"
                        End If
                        If recInvoice.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", recInvoice.CustomerRef_FullName)
                            sqlins = sqlins & ",CustomerRef_FullName"
                            sqlval = sqlval & ",@CustomerRef_FullName"
                        End If
                        If recInvoice.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", recInvoice.ClassRef_ListID)
                            sqlins = sqlins & ",ClassRef_ListID"
                            sqlval = sqlval & ",@ClassRef_ListID"
                        End If
                        If recInvoice.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", recInvoice.ClassRef_FullName)
                            sqlins = sqlins & ",ClassRef_FullName"
                            sqlval = sqlval & ",@ClassRef_FullName"
                        End If
                        If recInvoice.ARAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_ListID", recInvoice.ARAccountRef_ListID)
                            sqlins = sqlins & ",ARAccountRef_ListID"
                            sqlval = sqlval & ",@ARAccountRef_ListID"
                        End If
                        If recInvoice.ARAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_FullName", recInvoice.ARAccountRef_FullName)
                            sqlins = sqlins & ",ARAccountRef_FullName"
                            sqlval = sqlval & ",@ARAccountRef_FullName"
                        End If
                        If recInvoice.TemplateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", recInvoice.TemplateRef_ListID)
                            sqlins = sqlins & ",TemplateRef_ListID"
                            sqlval = sqlval & ",@TemplateRef_ListID"
                        End If
                        If recInvoice.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", recInvoice.TemplateRef_FullName)
                            sqlins = sqlins & ",TemplateRef_FullName"
                            sqlval = sqlval & ",@TemplateRef_FullName"
                        End If
                        If recInvoice.TxnDate <> "" Then
                            ' TxnDate is parsed the same way as on the update path. Text the
                            ' current culture cannot read throws and skips the insert.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(recInvoice.TxnDate))
                            sqlins = sqlins & ",TxnDate"
                            sqlval = sqlval & ",@TxnDate"
                        End If
                        ' RefNumber goes in as text, so leading zeros and punctuation are kept.
                        If recInvoice.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", recInvoice.RefNumber)
                            sqlins = sqlins & ",RefNumber"
                            sqlval = sqlval & ",@RefNumber"
                        End If
                        ' Address columns are inserted only when the line has text. A blank line
                        ' takes the column default rather than having an empty string written.
                        If recInvoice.BillAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr1", recInvoice.BillAddress_Addr1)
                            sqlins = sqlins & ",BillAddress_Addr1"
                            sqlval = sqlval & ",@BillAddress_Addr1"
                        End If
                        If recInvoice.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", recInvoice.BillAddress_Addr2)
                            sqlins = sqlins & ",BillAddress_Addr2"
                            sqlval = sqlval & ",@BillAddress_Addr2"
                        End If
                        If recInvoice.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", recInvoice.BillAddress_Addr3)
                            sqlins = sqlins & ",BillAddress_Addr3"
                            sqlval = sqlval & ",@BillAddress_Addr3"
                        End If
                        If recInvoice.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", recInvoice.BillAddress_Addr4)
                            sqlins = sqlins & ",BillAddress_Addr4"
                            sqlval = sqlval & ",@BillAddress_Addr4"
                        End If
                        If recInvoice.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", recInvoice.BillAddress_Addr5)
                            sqlins = sqlins & ",BillAddress_Addr5"
                            sqlval = sqlval & ",@BillAddress_Addr5"
                        End If
                        If recInvoice.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", recInvoice.BillAddress_City)
                            sqlins = sqlins & ",BillAddress_City"
                            sqlval = sqlval & ",@BillAddress_City"
                        End If
                        If recInvoice.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", recInvoice.BillAddress_State)
                            sqlins = sqlins & ",BillAddress_State"
                            sqlval = sqlval & ",@BillAddress_State"
                        End If
                        If recInvoice.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", recInvoice.BillAddress_PostalCode)
                            sqlins = sqlins & ",BillAddress_PostalCode"
                            sqlval = sqlval & ",@BillAddress_PostalCode"
                        End If
                        If recInvoice.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", recInvoice.BillAddress_Country)
                            sqlins = sqlins & ",BillAddress_Country"
                            sqlval = sqlval & ",@BillAddress_Country"
                        End If
                        If recInvoice.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", recInvoice.BillAddress_Note)
                            sqlins = sqlins & ",BillAddress_Note"
                            sqlval = sqlval & ",@BillAddress_Note"
                        End If
                        ' The ship-to columns mirror the bill-to ones, each optional and each
                        ' stored as text.
                        If recInvoice.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", recInvoice.ShipAddress_Addr1)
                            sqlins = sqlins & ",ShipAddress_Addr1"
                            sqlval = sqlval & ",@ShipAddress_Addr1"
                        End If
                        If recInvoice.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", recInvoice.ShipAddress_Addr2)
                            sqlins = sqlins & ",ShipAddress_Addr2"
                            sqlval = sqlval & ",@ShipAddress_Addr2"
                        End If
                        If recInvoice.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", recInvoice.ShipAddress_Addr3)
                            sqlins = sqlins & ",ShipAddress_Addr3"
                            sqlval = sqlval & ",@ShipAddress_Addr3"
                        End If
                        If recInvoice.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", recInvoice.ShipAddress_Addr4)
                            sqlins = sqlins & ",ShipAddress_Addr4"
                            sqlval = sqlval & ",@ShipAddress_Addr4"
                        End If
                        If recInvoice.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", recInvoice.ShipAddress_Addr5)
                            sqlins = sqlins & ",ShipAddress_Addr5"
                            sqlval = sqlval & ",@ShipAddress_Addr5"
                        End If
                        If recInvoice.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", recInvoice.ShipAddress_City)
                            sqlins = sqlins & ",ShipAddress_City"
                            sqlval = sqlval & ",@ShipAddress_City"
                        End If
                        If recInvoice.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", recInvoice.ShipAddress_State)
                            sqlins = sqlins & ",ShipAddress_State"
                            sqlval = sqlval & ",@ShipAddress_State"
                        End If
                        If recInvoice.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", recInvoice.ShipAddress_PostalCode)
                            sqlins = sqlins & ",ShipAddress_PostalCode"
                            sqlval = sqlval & ",@ShipAddress_PostalCode"
                        End If
                        If recInvoice.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", recInvoice.ShipAddress_Country)
                            sqlins = sqlins & ",ShipAddress_Country"
                            sqlval = sqlval & ",@ShipAddress_Country"
                        End If
                        If recInvoice.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", recInvoice.ShipAddress_Note)
                            sqlins = sqlins & ",ShipAddress_Note"
                            sqlval = sqlval & ",@ShipAddress_Note"
                        End If
                        If recInvoice.IsPending <> "" Then
                            ' Booleans follow the same rule as on the update path: only True or
                            ' False text is accepted.
                            .Parameters.AddWithValue("@IsPending", Convert.ToBoolean(recInvoice.IsPending))
                            sqlins = sqlins & ",IsPending"
                            sqlval = sqlval & ",@IsPending"
                        End If
                        ' IsFinanceCharge, like every flag on this path, is sent as a Boolean
                        ' parameter only when the source holds text for it.
                        If recInvoice.IsFinanceCharge <> "" Then
                            .Parameters.AddWithValue("@IsFinanceCharge", Convert.ToBoolean(recInvoice.IsFinanceCharge))
                            sqlins = sqlins & ",IsFinanceCharge"
                            sqlval = sqlval & ",@IsFinanceCharge"
                        End If
                        If recInvoice.PONumber <> "" Then
                            .Parameters.AddWithValue("@PONumber", recInvoice.PONumber)
                            sqlins = sqlins & ",PONumber"
                            sqlval = sqlval & ",@PONumber"
                        End If
                        If recInvoice.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", recInvoice.TermsRef_ListID)
                            sqlins = sqlins & ",TermsRef_ListID"
                            sqlval = sqlval & ",@TermsRef_ListID"
                        End If
                        If recInvoice.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", recInvoice.TermsRef_FullName)
                            sqlins = sqlins & ",TermsRef_FullName"
                            sqlval = sqlval & ",@TermsRef_FullName"
                        End If
                        ' DueDate and ShipDate use the current-culture parse. A value of only
                        ' spaces is not empty, reaches the parse, and throws.
                        If recInvoice.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(recInvoice.DueDate))
                            sqlins = sqlins & ",DueDate"
                            sqlval = sqlval & ",@DueDate"
                        End If
                        If recInvoice.SalesRepRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", recInvoice.SalesRepRef_ListID)
                            sqlins = sqlins & ",SalesRepRef_ListID"
                            sqlval = sqlval & ",@SalesRepRef_ListID"
                        End If
                        If recInvoice.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", recInvoice.SalesRepRef_FullName)
                            sqlins = sqlins & ",SalesRepRef_FullName"
                            sqlval = sqlval & ",@SalesRepRef_FullName"
                        End If
                        If recInvoice.FOB <> "" Then
                            .Parameters.AddWithValue("@FOB", recInvoice.FOB)
                            sqlins = sqlins & ",FOB"
                            sqlval = sqlval & ",@FOB"
                        End If
                        If recInvoice.ShipDate <> "" Then
                            .Parameters.AddWithValue("@ShipDate", Convert.ToDateTime(recInvoice.ShipDate))
                            sqlins = sqlins & ",ShipDate"
                            sqlval = sqlval & ",@ShipDate"
                        End If
                        If recInvoice.ShipMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", recInvoice.ShipMethodRef_ListID)
                            sqlins = sqlins & ",ShipMethodRef_ListID"
                            sqlval = sqlval & ",@ShipMethodRef_ListID"
                        End If
                        If recInvoice.ShipMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", recInvoice.ShipMethodRef_FullName)
                            sqlins = sqlins & ",ShipMethodRef_FullName"
                            sqlval = sqlval & ",@ShipMethodRef_FullName"
                        End If
                        ' Amounts on this path are sent as Decimal parameters, so MySQL receives
                        ' exact values rather than floating-point ones.
                        If recInvoice.Subtotal <> "" Then
                            ' Decimals are parsed with the invariant culture, as on the update path.
                            .Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(recInvoice.Subtotal, Globalization.CultureInfo.InvariantCulture))
                            sqlins = sqlins & ",Subtotal"
                            sqlval = sqlval & ",@Subtotal"
                        End If
                        If recInvoice.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", recInvoice.ItemSalesTaxRef_ListID)
                            sqlins = sqlins & ",ItemSalesTaxRef_ListID"
                            sqlval = sqlval & ",@ItemSalesTaxRef_ListID"
                        End If
                        If recInvoice.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", recInvoice.ItemSalesTaxRef_FullName)
                            sqlins = sqlins & ",ItemSalesTaxRef_FullName"
                            sqlval = sqlval & ",@ItemSalesTaxRef_FullName"
                        End If
                        If recInvoice.SalesTaxPercentage <> "" Then
                            .Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(recInvoice.SalesTaxPercentage, Globalization.CultureInfo.InvariantCulture))
                            sqlins = sqlins & ",SalesTaxPercentage"
                            sqlval = sqlval & ",@SalesTaxPercentage"
                        End If
                        If recInvoice.SalesTaxTotal <> "" Then
                            .Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(recInvoice.SalesTaxTotal, Globalization.CultureInfo.InvariantCulture))
                            sqlins = sqlins & ",SalesTaxTotal"
                            sqlval = sqlval & ",@SalesTaxTotal"
                        End If
                        If recInvoice.AppliedAmount <> "" Then
                            .Parameters.AddWithValue("@AppliedAmount", Convert.ToDecimal(recInvoice.AppliedAmount, Globalization.CultureInfo.InvariantCulture))
                            sqlins = sqlins & ",AppliedAmount"
                            sqlval = sqlval & ",@AppliedAmount"
                        End If
                        If recInvoice.BalanceRemaining <> "" Then
                            .Parameters.AddWithValue("@BalanceRemaining", Convert.ToDecimal(recInvoice.BalanceRemaining, Globalization.CultureInfo.InvariantCulture))
                            sqlins = sqlins & ",BalanceRemaining"
                            sqlval = sqlval & ",@BalanceRemaining"
                        End If
                        If recInvoice.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", recInvoice.CurrencyRef_ListID)
                            sqlins = sqlins & ",CurrencyRef_ListID"
                            sqlval = sqlval & ",@CurrencyRef_ListID"
                        End If
                        If recInvoice.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", recInvoice.CurrencyRef_FullName)
                            sqlins = sqlins & ",CurrencyRef_FullName"
                            sqlval = sqlval & ",@CurrencyRef_FullName"
                        End If
                        ' ExchangeRate is stored as parsed. For example, 1.25 becomes the decimal
                        ' 1.25, and nothing here derives other amounts from it.
                        If recInvoice.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(recInvoice.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            sqlins = sqlins & ",ExchangeRate"
                            sqlval = sqlval & ",@ExchangeRate"
                        End If
                        If recInvoice.BalRemainingInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@BalRemainingInHomeCurrency", Convert.ToDecimal(recInvoice.BalRemainingInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            sqlins = sqlins & ",BalRemainingInHomeCurrency"
                            sqlval = sqlval & ",@BalRemainingInHomeCurrency"
                        End If
                        If recInvoice.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", recInvoice.Memo)
                            sqlins = sqlins & ",Memo"
                            sqlval = sqlval & ",@Memo"
                        End If
                        ' IsPaid accepts only True or False text in any letter case, with
                        ' surrounding spaces ignored.
                        If recInvoice.IsPaid <> "" Then
                            .Parameters.AddWithValue("@IsPaid", Convert.ToBoolean(recInvoice.IsPaid))
                            sqlins = sqlins & ",IsPaid"
                            sqlval = sqlval & ",@IsPaid"
                        End If
                        If recInvoice.CustomerMsgRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", recInvoice.CustomerMsgRef_ListID)
                            sqlins = sqlins & ",CustomerMsgRef_ListID"
                            sqlval = sqlval & ",@CustomerMsgRef_ListID"
                        End If
                        If recInvoice.CustomerMsgRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", recInvoice.CustomerMsgRef_FullName)
                            sqlins = sqlins & ",CustomerMsgRef_FullName"
                            sqlval = sqlval & ",@CustomerMsgRef_FullName"
                        End If
                        If recInvoice.IsToBePrinted <> "" Then
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(recInvoice.IsToBePrinted))
                            sqlins = sqlins & ",IsToBePrinted"
                            sqlval = sqlval & ",@IsToBePrinted"
                        End If
                        If recInvoice.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(recInvoice.IsToBeEmailed))
                            sqlins = sqlins & ",IsToBeEmailed"
                            sqlval = sqlval & ",@IsToBeEmailed"
                        End If
                        If recInvoice.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(recInvoice.IsTaxIncluded))
                            sqlins = sqlins & ",IsTaxIncluded"
                            sqlval = sqlval & ",@IsTaxIncluded"
                        End If
                        If recInvoice.CustSalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", recInvoice.CustSalesTaxCodeRef_ListID)
                            sqlins = sqlins & ",CustSalesTaxCodeRef_ListID"
                            sqlval = sqlval & ",@CustSalesTaxCodeRef_ListID"
                        End If
                        If recInvoice.CustSalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", recInvoice.CustSalesTaxCodeRef_FullName)
                            sqlins = sqlins & ",CustSalesTaxCodeRef_FullName"
                            sqlval = sqlval & ",@CustSalesTaxCodeRef_FullName"
                        End If
                        ' SuggestedDiscountAmount uses the invariant parse, so 1,000.00 gives
                        ' 1000.00.
                        If recInvoice.SuggestedDiscountAmount <> "" Then
                            .Parameters.AddWithValue("@SuggestedDiscountAmount", Convert.ToDecimal(recInvoice.SuggestedDiscountAmount, Globalization.CultureInfo.InvariantCulture))
                            sqlins = sqlins & ",SuggestedDiscountAmount"
                            sqlval = sqlval & ",@SuggestedDiscountAmount"
                        End If
                        If recInvoice.SuggestedDiscountDate <> "" Then
                            .Parameters.AddWithValue("@SuggestedDiscountDate", Convert.ToDateTime(recInvoice.SuggestedDiscountDate))
                            sqlins = sqlins & ",SuggestedDiscountDate"
                            sqlval = sqlval & ",@SuggestedDiscountDate"
                        End If
                        ' Other and ExternalGUID are passed as text without any parse, so neither
                        ' can make the insert throw before it runs.
                        If recInvoice.Other <> "" Then
                            .Parameters.AddWithValue("@Other", recInvoice.Other)
                            sqlins = sqlins & ",Other"
                            sqlval = sqlval & ",@Other"
                        End If
                        If recInvoice.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", recInvoice.ExternalGUID)
                            sqlins = sqlins & ",ExternalGUID"
                            sqlval = sqlval & ",@ExternalGUID"
                        End If
                        ' The custom fields go in name for name, CustomField1 through
                        ' CustomField15. Each one left empty takes its column default.
                        If recInvoice.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", recInvoice.CustomField1)
                            sqlins = sqlins & ",CustomField1"
                            sqlval = sqlval & ",@CustomField1"
                        End If
                        If recInvoice.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", recInvoice.CustomField2)
                            sqlins = sqlins & ",CustomField2"
                            sqlval = sqlval & ",@CustomField2"
                        End If
                        If recInvoice.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", recInvoice.CustomField3)
                            sqlins = sqlins & ",CustomField3"
                            sqlval = sqlval & ",@CustomField3"
                        End If
                        If recInvoice.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", recInvoice.CustomField4)
                            sqlins = sqlins & ",CustomField4"
                            sqlval = sqlval & ",@CustomField4"
                        End If
                        If recInvoice.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", recInvoice.CustomField5)
                            sqlins = sqlins & ",CustomField5"
                            sqlval = sqlval & ",@CustomField5"
                        End If
                        If recInvoice.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", recInvoice.CustomField6)
                            sqlins = sqlins & ",CustomField6"
                            sqlval = sqlval & ",@CustomField6"
                        End If
                        If recInvoice.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", recInvoice.CustomField7)
                            sqlins = sqlins & ",CustomField7"
                            sqlval = sqlval & ",@CustomField7"
                        End If
                        If recInvoice.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", recInvoice.CustomField8)
                            sqlins = sqlins & ",CustomField8"
                            sqlval = sqlval & ",@CustomField8"
                        End If
                        If recInvoice.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", recInvoice.CustomField9)
                            sqlins = sqlins & ",CustomField9"
                            sqlval = sqlval & ",@CustomField9"
                        End If
                        If recInvoice.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", recInvoice.CustomField10)
                            sqlins = sqlins & ",CustomField10"
                            sqlval = sqlval & ",@CustomField10"
                        End If
                        If recInvoice.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", recInvoice.CustomField11)
                            sqlins = sqlins & ",CustomField11"
                            sqlval = sqlval & ",@CustomField11"
                        End If
                        If recInvoice.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", recInvoice.CustomField12)
                            sqlins = sqlins & ",CustomField12"
                            sqlval = sqlval & ",@CustomField12"
                        End If
                        If recInvoice.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", recInvoice.CustomField13)
                            sqlins = sqlins & ",CustomField13"
                            sqlval = sqlval & ",@CustomField13"
                        End If
                        If recInvoice.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", recInvoice.CustomField14)
                            sqlins = sqlins & ",CustomField14"
                            sqlval = sqlval & ",@CustomField14"
                        End If
                        If recInvoice.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", recInvoice.CustomField15)
                            sqlins = sqlins & ",CustomField15"
                            sqlval = sqlval & ",@CustomField15"
                        End If
                        ' This is the last insert column. Unlike the update path, LSData is not
                        ' written here.
                        If recInvoice.UserData <> "" Then
                            ' UserData comes last in both lists, so it is always the final column
                            ' and the final value when present.
                            .Parameters.AddWithValue("@UserData", recInvoice.UserData)
                            sqlins = sqlins & ",UserData"
                            sqlval = sqlval & ",@UserData"
                        End If

                        ' Both lists start without a comma, so adding the brackets and VALUES
                        ' around them is enough to finish the statement.
                        sql = sql & sqlins & " ) VALUES ( " & sqlval & " )"

                        ' With TxnID, RefNumber and UserData set, the finished text is INSERT INTO
                        ' invoice ( TxnID,RefNumber,UserData ) VALUES (
                        ' @TxnID,@RefNumber,@UserData ). Every name in the VALUES list was added
                        ' as a parameter in the same If block that appended it.
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = sql
                    End With
                    ' The insert counter below moves only after this statement succeeds.
                    commandMySQL.ExecuteNonQuery()
                    ' Disposing right after the run means the next invoice never reuses this
                    ' command or its parameters.
                    commandMySQL.Dispose()

                    ' As with updates, the rows-affected count is not read. One successful
                    ' statement adds one to gRowsAdded.
                    GlobalVariable.gRowsAdded += 1
                End If

            Catch ex As Exception
                ' The log line names the TxnID of the failing invoice. NewError records the same
                ' message under TableNameQB, once for each invoice that fails.
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                ' The Catch covers every step for this invoice: the lookup, any field conversion,
                ' and the statement itself. A FormatException from a date and an SQL syntax error
                ' both end up here, told apart only by ex.Message.
                glog.LogEntry(gError, "Error Populating MySQL Sever db. TxnID:" & recInvoice.TxnID & ". " & ex.Message, gMyName, False)
                ' NewError is passed an empty key and Nothing, while ModRecords passes
                ' gIDKEYUpdating. Nothing is rethrown, so the For Each goes on to the next
                ' invoice.
                NewError(TableNameQB, "Populating MySQL Sever", ex.Message, "", Nothing)
            End Try
        Next

        '------ Populate Sub-Table data
        If gSupportSubTablesPopulate = True Then

            'Loop thru table parents
            For Each parentInvoice As Invoice In _invoiceList
                '---------- Loop thru Sub-table children all records for the table parent of this child then the destination MySQL Server table 
                '                   bc they might already exist there (this might be the 2nd insert of the records, at different times) 
                If parentInvoice.linkedTxnList.Count > 0 Then
                    ' Child rows are written in three separate passes over the whole list: linked
                    ' transactions first, then lines, then line groups. All of them run after
                    ' every invoice row. A pass still runs for an invoice whose own row failed
                    ' above, because nothing records that failure.
                    Try
                        ' Cancellation is checked once for each parent that has children, not for
                        ' each child row. It ends the method, so the later passes do not run.
                        If gCancel = True Then
                            ' This check comes before START TRANSACTION, so cancelling never
                            ' leaves a transaction open. The previous parent's transaction has
                            ' already been committed or rolled back by the time this runs.
                            RaiseEvent CancelEvent()
                            ' Cancelling here leaves every invoice row and the linked transactions
                            ' of earlier parents in place. The invoicelineret and
                            ' invoicelinegroupret passes are skipped for every invoice in the
                            ' list.
                            Exit Sub
                        End If

                        '***NOTE: *** and in foreign key for parent of Line Items.  We delete the table children (Line items) of all matching table parent of this record that exist, 
                        '       and re-create them again they are re-retrieved from Quickbooks
                        ExecMySQLTxnText("START TRANSACTION")
                        ' Stored linked transactions for this invoice are removed before the
                        ' current ones are inserted. A linked transaction no longer in
                        ' parentInvoice.linkedTxnList is therefore not written again.
                        DeleteChildRecordFromDB("linkedtxnret", parentInvoice.TxnID)

                        ' The delete above and the inserts run in one transaction. If an insert
                        ' then fails, this parent's remaining linked transactions are not
                        ' written, and the delete and the rows inserted are rolled back.
                        RaiseEvent StatusEvent("Sending to database: LinkedTxn")

                        ' iSubt and iSubTot start over for each parent. For example, RecordEvent
                        ' reports 3 of 5 for the third of five linked transactions, not a position
                        ' in the whole run.
                        Dim iSubt As Int64 = 0      'Counter for Records Sent = gRecordSent for table parent
                        ' Count is read once before the loop, and the total reported by
                        ' RecordEvent stays fixed for this parent.
                        Dim iSubTot As Int64 = parentInvoice.linkedTxnList.Count        'Number of Records Sent = gtotalRecord for table parent
                        ' oRecSub is declared before the loop and reused as the loop variable. It
                        ' holds the child being written, and the Catch does not refer to it.
                        Dim oRecSub As LinkedTxn
                        For Each oRecSub In parentInvoice.linkedTxnList

                            iSubt += 1
                            RaiseEvent RecordEvent(iSubt, iSubTot)

                            ' Each child row builds its own column and value lists in step, in the
                            ' same way as the invoice insert.
                            sqlins = ""
                            sqlval = ""
                            ' Each child's statement is built from that child's non-empty fields
                            ' only. Two linked transactions of the same invoice can therefore
                            ' produce different column lists.
                            sql = "INSERT INTO linkedtxnret ( "

                            ' A new command is made for each child, so the parameters of one row
                            ' never carry into the next. commandMySQL is declared outside this
                            ' method and is reassigned here.
                            commandMySQL = New MySqlCommand()
                            With commandMySQL
                                .Parameters.Clear()

                                ' This is the only entry without a leading comma, so the statement
                                ' is well formed only when the linked transaction has a TxnID.
                                If oRecSub.TxnID <> "" Then
                                    ' If TxnID is empty the text starts with ( ,TxnType, MySQL
                                    ' rejects it, and the Catch ends this parent's linked
                                    ' transactions and rolls back its delete.
                                    .Parameters.AddWithValue("@TxnID", oRecSub.TxnID)
                                    sqlins = sqlins & "TxnID"
                                    sqlval = sqlval & "@TxnID"
                                End If
                                If oRecSub.TxnType <> "" Then
                                    ' TxnType, RefNumber and LinkType are stored as text exactly
                                    ' as held on the child object.
                                    .Parameters.AddWithValue("@TxnType", oRecSub.TxnType)
                                    sqlins = sqlins & ",TxnType"
                                    sqlval = sqlval & ",@TxnType"
                                End If
                                If oRecSub.TxnDate <> "" Then
                                    ' The same culture-dependent date parse as for the invoice. A
                                    ' bad date ends this parent's linked transactions.
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(oRecSub.TxnDate))
                                    sqlins = sqlins & ",TxnDate"
                                    sqlval = sqlval & ",@TxnDate"
                                End If
                                If oRecSub.RefNumber <> "" Then
                                    .Parameters.AddWithValue("@RefNumber", oRecSub.RefNumber)
                                    sqlins = sqlins & ",RefNumber"
                                    sqlval = sqlval & ",@RefNumber"
                                End If
                                If oRecSub.LinkType <> "" Then
                                    .Parameters.AddWithValue("@LinkType", oRecSub.LinkType)
                                    sqlins = sqlins & ",LinkType"
                                    sqlval = sqlval & ",@LinkType"
                                End If
                                If oRecSub.Amount <> "" Then
                                    ' A bad amount throws, and the Catch then skips the rest of
                                    ' this parent's linked transactions.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(oRecSub.Amount, Globalization.CultureInfo.InvariantCulture))
                                    sqlins = sqlins & ",Amount"
                                    sqlval = sqlval & ",@Amount"
                                End If
                                ' PARENT_IDKEY is written only when non-empty, exactly as held on
                                ' the child object.
                                If oRecSub.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", oRecSub.PARENT_IDKEY)
                                    sqlins = sqlins & ",PARENT_IDKEY"
                                    sqlval = sqlval & ",@PARENT_IDKEY"
                                End If
                                ' -1 means SeqNum was not set, and the column is then left out.
                                ' Any other value, including 0, is written, and is passed as text.
                                If oRecSub.SeqNum <> -1 Then
                                    ' ToString on the integer gives plain digits, for example 3
                                    ' becomes "3". MySQL converts that text to the column's type
                                    ' when it stores the row.
                                    .Parameters.AddWithValue("@SeqNum", oRecSub.SeqNum.ToString)
                                    sqlins = sqlins & ",SeqNum"
                                    sqlval = sqlval & ",@SeqNum"
                                End If

                                ' For example: INSERT INTO linkedtxnret ( TxnID,TxnType,SeqNum )
                                ' VALUES ( @TxnID,@TxnType,@SeqNum )
                                sql = sql & sqlins & " ) VALUES ( " & sqlval & " )"

                                ' The command runs on oConnMySQL as it stands. Nothing in this
                                ' method opens or closes that connection.
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = sql
                            End With
                            ' Each child is its own statement, inside this parent's
                            ' transaction.
                            commandMySQL.ExecuteNonQuery()
                            commandMySQL.Dispose()
                        Next
                        ' COMMIT runs once per parent, so each invoice's linked transactions
                        ' become permanent on their own. A failure with a later parent rolls back
                        ' only that parent's work, and the parents already committed stay written.
                        ExecMySQLTxnText("COMMIT")

                    Catch ex As Exception
                        ' The message names the parent invoice's TxnID, not the child row that
                        ' failed.
                        If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                        ' RollbackMySQLTxn is called for any failure in this block. That includes
                        ' one raised by START TRANSACTION itself or by the delete, before any
                        ' insert has run.
                        RollbackMySQLTxn()
                        glog.LogEntry(gError, "Error Populating MySQL Sever db. TxnID:" & parentInvoice.TxnID & ". " & ex.Message, gMyName, False)
                        ' The Catch does not rethrow, so the loop goes on with the next parent,
                        ' which starts its own transaction.
                        NewError(TableNameQB, "Populating MySQL Sever", ex.Message, "", Nothing)
                    End Try
                Else
                    ' An invoice with no linked transactions has any stored ones deleted, so the
                    ' table matches the empty list. This call is outside the Try and outside any
                    ' transaction, and no cancellation check runs on this branch. If it throws,
                    ' the exception leaves this method; when the caller is SendResponseToDatabase,
                    ' its Catch logs it, and the remaining parents and passes are not written.
                    DeleteChildRecordFromDB("linkedtxnret", parentInvoice.TxnID)
                End If
            Next

            'Loop thru table parents
            For Each parentInvoice As Invoice In _invoiceList
                '---------- Loop thru Sub-table children all records for the table parent of this child then the destination MySQL Server table 
                '                   bc they might already exist there (this might be the 2nd insert of the records, at different times) 
                If parentInvoice.invoiceLineRetList.Count > 0 Then
                    ' One Try covers this invoice's whole line pass. The first failing line ends
                    ' the pass for this invoice only, and the loop then moves on to the next
                    ' parent.
                    Try
                        ' Same once-per-parent cancellation check as in the linked transaction
                        ' pass.
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            ' Exiting here also skips the group pass. The linked transactions of
                            ' every invoice were already handled by the first pass.
                            Exit Sub
                        End If

                        '***NOTE: *** and in foreign key for parent of Line Items.  We delete the table children (Line items) of all matching table parent of this record that exist, 
                        '       and re-create them again they are re-retrieved from Quickbooks
                        ExecMySQLTxnText("START TRANSACTION")
                        ' The delete is keyed by the invoice's TxnID. Lines stored under a group's
                        ' TxnLineID are deleted and rewritten in the third pass, not here.
                        DeleteChildRecordFromDB("invoicelineret", parentInvoice.TxnID)

                        ' The delete above clears this invoice's stored lines before any are
                        ' inserted, in one transaction with the inserts. If an insert fails, the
                        ' rest of this invoice's lines are not written and the delete and the
                        ' lines inserted are rolled back.
                        RaiseEvent StatusEvent("Sending to database: InvoiceLineRet")

                        ' Counts restart for each invoice, so progress here is within one
                        ' invoice's lines.
                        Dim iSubt As Int64 = 0      'Counter for Records Sent = gRecordSent for table parent
                        Dim iSubTot As Int64 = parentInvoice.invoiceLineRetList.Count       'Number of Records Sent = gtotalRecord for table parent
                        Dim oRecSub As InvoiceLineRet
                        ' Lines are written in list order, one INSERT each, so an invoice with 20
                        ' lines sends 20 INSERT statements inside this one transaction.
                        For Each oRecSub In parentInvoice.invoiceLineRetList

                            iSubt += 1
                            RaiseEvent RecordEvent(iSubt, iSubTot)

                            sqlins = ""
                            sqlval = ""
                            ' The same three variables used for the linked transactions are reset
                            ' here, so this statement starts with no columns from the previous
                            ' pass.
                            sql = "INSERT INTO invoicelineret ( "

                            commandMySQL = New MySqlCommand()
                            With commandMySQL
                                .Parameters.Clear()

                                ' TxnLineID is the only entry without a leading comma, so each
                                ' line needs one for its statement to be well formed.
                                If oRecSub.TxnLineID <> "" Then
                                    ' A line with no TxnLineID makes the text start with (
                                    ' ,ItemRef_ListID. MySQL rejects it, and the rollback also
                                    ' restores this invoice's deleted lines.
                                    .Parameters.AddWithValue("@TxnLineID", oRecSub.TxnLineID)
                                    sqlins = sqlins & "TxnLineID"
                                    sqlval = sqlval & "@TxnLineID"
                                End If
                                If oRecSub.ItemRef_ListID <> "" Then
                                    ' The item reference is stored as two independent text
                                    ' columns, as on the invoice. A line may carry only one of
                                    ' them.
                                    .Parameters.AddWithValue("@ItemRef_ListID", oRecSub.ItemRef_ListID)
                                    sqlins = sqlins & ",ItemRef_ListID"
                                    sqlval = sqlval & ",@ItemRef_ListID"
                                End If
                                If oRecSub.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", oRecSub.ItemRef_FullName)
                                    sqlins = sqlins & ",ItemRef_FullName"
                                    sqlval = sqlval & ",@ItemRef_FullName"
                                End If
                                If oRecSub.Desc <> "" Then
                                    ' The object's Desc value goes to the Description column,
                                    ' under a parameter of the same name as the column.
                                    .Parameters.AddWithValue("@Description", oRecSub.Desc)
                                    sqlins = sqlins & ",Description"
                                    sqlval = sqlval & ",@Description"
                                End If
                                If oRecSub.Quantity <> "" Then
                                    ' Quantity, Rate, RatePercent, Amount and TaxAmount are parsed
                                    ' as decimals with the invariant culture. Any one that fails
                                    ' ends this invoice's remaining lines.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(oRecSub.Quantity, Globalization.CultureInfo.InvariantCulture))
                                    sqlins = sqlins & ",Quantity"
                                    sqlval = sqlval & ",@Quantity"
                                End If
                                ' UnitOfMeasure and the OverrideUOMSetRef pair are plain text and
                                ' are not checked against each other.
                                If oRecSub.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", oRecSub.UnitOfMeasure)
                                    sqlins = sqlins & ",UnitOfMeasure"
                                    sqlval = sqlval & ",@UnitOfMeasure"
                                End If
                                If oRecSub.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", oRecSub.OverrideUOMSetRef_ListID)
                                    sqlins = sqlins & ",OverrideUOMSetRef_ListID"
                                    sqlval = sqlval & ",@OverrideUOMSetRef_ListID"
                                End If
                                If oRecSub.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", oRecSub.OverrideUOMSetRef_FullName)
                                    sqlins = sqlins & ",OverrideUOMSetRef_FullName"
                                    sqlval = sqlval & ",@OverrideUOMSetRef_FullName"
                                End If
                                ' Rate and RatePercent are separate optional columns. A line may
                                ' carry either, both or neither, and each is parsed only when
                                ' present. For example, Rate 19.99 is sent as the decimal 19.99.
                                If oRecSub.Rate <> "" Then
                                    .Parameters.AddWithValue("@Rate", Convert.ToDecimal(oRecSub.Rate, Globalization.CultureInfo.InvariantCulture))
                                    sqlins = sqlins & ",Rate"
                                    sqlval = sqlval & ",@Rate"
                                End If
                                If oRecSub.RatePercent <> "" Then
                                    .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(oRecSub.RatePercent, Globalization.CultureInfo.InvariantCulture))
                                    sqlins = sqlins & ",RatePercent"
                                    sqlval = sqlval & ",@RatePercent"
                                End If
                                ' ClassRef on a line is independent of ClassRef on its invoice.
                                ' Each is written from its own object.
                                If oRecSub.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", oRecSub.ClassRef_ListID)
                                    sqlins = sqlins & ",ClassRef_ListID"
                                    sqlval = sqlval & ",@ClassRef_ListID"
                                End If
                                If oRecSub.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", oRecSub.ClassRef_FullName)
                                    sqlins = sqlins & ",ClassRef_FullName"
                                    sqlval = sqlval & ",@ClassRef_FullName"
                                End If
                                ' Amount is stored as parsed, and nothing here checks it against
                                ' Quantity times Rate. Quantity 2, Rate 10 and Amount 25 are
                                ' stored as 2, 10 and 25.
                                If oRecSub.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(oRecSub.Amount, Globalization.CultureInfo.InvariantCulture))
                                    sqlins = sqlins & ",Amount"
                                    sqlval = sqlval & ",@Amount"
                                End If
                                If oRecSub.TaxAmount <> "" Then
                                    .Parameters.AddWithValue("@TaxAmount", Convert.ToDecimal(oRecSub.TaxAmount, Globalization.CultureInfo.InvariantCulture))
                                    sqlins = sqlins & ",TaxAmount"
                                    sqlval = sqlval & ",@TaxAmount"
                                End If
                                ' The site and site-location references are four separate text
                                ' columns, each written only when non-empty.
                                If oRecSub.InvSiteRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", oRecSub.InvSiteRef_ListID)
                                    sqlins = sqlins & ",InvSiteRef_ListID"
                                    sqlval = sqlval & ",@InvSiteRef_ListID"
                                End If
                                If oRecSub.InvSiteRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", oRecSub.InvSiteRef_FullName)
                                    sqlins = sqlins & ",InvSiteRef_FullName"
                                    sqlval = sqlval & ",@InvSiteRef_FullName"
                                End If
                                If oRecSub.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", oRecSub.InvSiteLocRef_ListID)
                                    sqlins = sqlins & ",InvSiteLocRef_ListID"
                                    sqlval = sqlval & ",@InvSiteLocRef_ListID"
                                End If
                                If oRecSub.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", oRecSub.InvSiteLocRef_FullName)
                                    sqlins = sqlins & ",InvSiteLocRef_FullName"
                                    sqlval = sqlval & ",@InvSiteLocRef_FullName"
                                End If
                                ' SerialNumber and LotNumber are stored as text, so values with
                                ' leading zeros or letters keep them.
                                If oRecSub.SerialNumber <> "" Then
                                    .Parameters.AddWithValue("@SerialNumber", oRecSub.SerialNumber)
                                    sqlins = sqlins & ",SerialNumber"
                                    sqlval = sqlval & ",@SerialNumber"
                                End If
                                If oRecSub.LotNumber <> "" Then
                                    .Parameters.AddWithValue("@LotNumber", oRecSub.LotNumber)
                                    sqlins = sqlins & ",LotNumber"
                                    sqlval = sqlval & ",@LotNumber"
                                End If
                                If oRecSub.ServiceDate <> "" Then
                                    ' A ServiceDate that will not parse ends this invoice's
                                    ' remaining lines in the same way.
                                    .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(oRecSub.ServiceDate))
                                    sqlins = sqlins & ",ServiceDate"
                                    sqlval = sqlval & ",@ServiceDate"
                                End If
                                ' The sales tax code reference is two text columns. The IsTaxable
                                ' flag below is parsed separately from them.
                                If oRecSub.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", oRecSub.SalesTaxCodeRef_ListID)
                                    sqlins = sqlins & ",SalesTaxCodeRef_ListID"
                                    sqlval = sqlval & ",@SalesTaxCodeRef_ListID"
                                End If
                                If oRecSub.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", oRecSub.SalesTaxCodeRef_FullName)
                                    sqlins = sqlins & ",SalesTaxCodeRef_FullName"
                                    sqlval = sqlval & ",@SalesTaxCodeRef_FullName"
                                End If
                                If oRecSub.IsTaxable <> "" Then
                                    ' IsTaxable must be the text True or False, in any letter
                                    ' case, or the line fails.
                                    .Parameters.AddWithValue("@IsTaxable", Convert.ToBoolean(oRecSub.IsTaxable))
                                    sqlins = sqlins & ",IsTaxable"
                                    sqlval = sqlval & ",@IsTaxable"
                                End If
                                ' Other1 and Other2 are free text with no parse.
                                If oRecSub.Other1 <> "" Then
                                    .Parameters.AddWithValue("@Other1", oRecSub.Other1)
                                    sqlins = sqlins & ",Other1"
                                    sqlval = sqlval & ",@Other1"
                                End If
                                If oRecSub.Other2 <> "" Then
                                    .Parameters.AddWithValue("@Other2", oRecSub.Other2)
                                    sqlins = sqlins & ",Other2"
                                    sqlval = sqlval & ",@Other2"
                                End If
                                ' LinkToTxn_TxnID and LinkToTxn_TxnLineID are two independent text
                                ' columns, and a line can carry one without the other.
                                If oRecSub.LinkToTxn_TxnID <> "" Then
                                    .Parameters.AddWithValue("@LinkToTxn_TxnID", oRecSub.LinkToTxn_TxnID)
                                    sqlins = sqlins & ",LinkToTxn_TxnID"
                                    sqlval = sqlval & ",@LinkToTxn_TxnID"
                                End If
                                If oRecSub.LinkToTxn_TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@LinkToTxn_TxnLineID", oRecSub.LinkToTxn_TxnLineID)
                                    sqlins = sqlins & ",LinkToTxn_TxnLineID"
                                    sqlval = sqlval & ",@LinkToTxn_TxnLineID"
                                End If
                                ' Line custom fields use the same column names as the invoice's,
                                ' CustomField1 to CustomField15, but are written to
                                ' invoicelineret.
                                If oRecSub.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", oRecSub.CustomField1)
                                    sqlins = sqlins & ",CustomField1"
                                    sqlval = sqlval & ",@CustomField1"
                                End If
                                If oRecSub.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", oRecSub.CustomField2)
                                    sqlins = sqlins & ",CustomField2"
                                    sqlval = sqlval & ",@CustomField2"
                                End If
                                If oRecSub.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", oRecSub.CustomField3)
                                    sqlins = sqlins & ",CustomField3"
                                    sqlval = sqlval & ",@CustomField3"
                                End If
                                If oRecSub.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", oRecSub.CustomField4)
                                    sqlins = sqlins & ",CustomField4"
                                    sqlval = sqlval & ",@CustomField4"
                                End If
                                If oRecSub.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", oRecSub.CustomField5)
                                    sqlins = sqlins & ",CustomField5"
                                    sqlval = sqlval & ",@CustomField5"
                                End If
                                If oRecSub.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", oRecSub.CustomField6)
                                    sqlins = sqlins & ",CustomField6"
                                    sqlval = sqlval & ",@CustomField6"
                                End If
                                If oRecSub.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", oRecSub.CustomField7)
                                    sqlins = sqlins & ",CustomField7"
                                    sqlval = sqlval & ",@CustomField7"
                                End If
                                If oRecSub.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", oRecSub.CustomField8)
                                    sqlins = sqlins & ",CustomField8"
                                    sqlval = sqlval & ",@CustomField8"
                                End If
                                If oRecSub.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", oRecSub.CustomField9)
                                    sqlins = sqlins & ",CustomField9"
                                    sqlval = sqlval & ",@CustomField9"
                                End If
                                If oRecSub.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", oRecSub.CustomField10)
                                    sqlins = sqlins & ",CustomField10"
                                    sqlval = sqlval & ",@CustomField10"
                                End If
                                If oRecSub.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", oRecSub.CustomField11)
                                    sqlins = sqlins & ",CustomField11"
                                    sqlval = sqlval & ",@CustomField11"
                                End If
                                If oRecSub.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", oRecSub.CustomField12)
                                    sqlins = sqlins & ",CustomField12"
                                    sqlval = sqlval & ",@CustomField12"
                                End If
                                If oRecSub.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", oRecSub.CustomField13)
                                    sqlins = sqlins & ",CustomField13"
                                    sqlval = sqlval & ",@CustomField13"
                                End If
                                If oRecSub.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", oRecSub.CustomField14)
                                    sqlins = sqlins & ",CustomField14"
                                    sqlval = sqlval & ",@CustomField14"
                                End If
                                If oRecSub.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", oRecSub.CustomField15)
                                    sqlins = sqlins & ",CustomField15"
                                    sqlval = sqlval & ",@CustomField15"
                                End If
                                ' PARENT_IDKEY is written exactly as held on the line object. This
                                ' method does not fill it from parentInvoice.TxnID.
                                If oRecSub.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", oRecSub.PARENT_IDKEY)
                                    sqlins = sqlins & ",PARENT_IDKEY"
                                    sqlval = sqlval & ",@PARENT_IDKEY"
                                End If
                                ' GroupPARENT_IDKEY is written only when non-empty, so lines
                                ' without it leave the column to the table default.
                                If oRecSub.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", oRecSub.GroupPARENT_IDKEY)
                                    sqlins = sqlins & ",GroupPARENT_IDKEY"
                                    sqlval = sqlval & ",@GroupPARENT_IDKEY"
                                End If
                                ' -1 marks an unset SeqNum, which is then left out. 0 and above
                                ' are written, as text.
                                If oRecSub.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", oRecSub.SeqNum.ToString)
                                    sqlins = sqlins & ",SeqNum"
                                    sqlval = sqlval & ",@SeqNum"
                                End If

                                ' For example: INSERT INTO invoicelineret (
                                ' TxnLineID,ItemRef_ListID,Amount ) VALUES (
                                ' @TxnLineID,@ItemRef_ListID,@Amount )
                                sql = sql & sqlins & " ) VALUES ( " & sqlval & " )"

                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = sql
                            End With
                            commandMySQL.ExecuteNonQuery()
                            commandMySQL.Dispose()
                        Next
                        ' COMMIT runs only after every line of this invoice has been inserted, so
                        ' the table never holds a half-written set of lines for it once this pass
                        ' ends.
                        ExecMySQLTxnText("COMMIT")

                    Catch ex As Exception
                        ' As in the other passes, the message carries only the invoice's TxnID.
                        If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                        ' The rollback undoes only this invoice's line pass. Its linked
                        ' transactions were committed in the first pass and stay.
                        RollbackMySQLTxn()
                        glog.LogEntry(gError, "Error Populating MySQL Sever db. TxnID:" & parentInvoice.TxnID & ". " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating MySQL Sever", ex.Message, "", Nothing)
                    End Try
                Else
                    ' As in the first pass, the stored lines of an invoice with no lines are
                    ' deleted outside any Try. A failure here leaves the method and stops the
                    ' remaining passes.
                    DeleteChildRecordFromDB("invoicelineret", parentInvoice.TxnID)
                End If
            Next

            'Loop thru table parents
            For Each parentInvoice As Invoice In _invoiceList
                '---------- Loop thru Sub-table children all records for the table parent of this child then the destination MySQL Server table 
                '                   bc they might already exist there (this might be the 2nd insert of the records, at different times) 
                If parentInvoice.invoiceLineGroupRetList.Count > 0 Then
                    ' One Try covers all groups of this invoice and every line inside them, so a
                    ' single failure anywhere stops the rest of this invoice's group work.
                    Try
                        ' Same once-per-parent cancellation check. The lines inside each group do
                        ' not check it again.
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            ' Exiting here leaves the earlier passes' work for all invoices as it
                            ' is. Only the groups of this invoice and of later invoices are
                            ' skipped.
                            Exit Sub
                        End If

                        '***NOTE: *** and in foreign key for parent of Line Items.  We delete the table children (Line items) of all matching table parent of this record that exist, 
                        '       and re-create them again they are re-retrieved from Quickbooks
                        ExecMySQLTxnText("START TRANSACTION")
                        ' Groups are found by the invoice's TxnID. Their lines are deleted
                        ' separately below, one group at a time, by each group's TxnLineID.
                        DeleteChildRecordFromDB("invoicelinegroupret", parentInvoice.TxnID)

                        ' The delete above clears this invoice's stored groups. If a failure comes
                        ' later, the deletes and inserts of this invoice's groups are rolled back.
                        RaiseEvent StatusEvent("Sending to database: InvoiceLineGroupRet")

                        ' Progress here counts groups only. The lines inside each group raise no
                        ' RecordEvent.
                        Dim iSubt As Int64 = 0      'Counter for Records Sent = gRecordSent for table parent
                        Dim iSubTot As Int64 = parentInvoice.invoiceLineGroupRetList.Count      'Number of Records Sent = gtotalRecord for table parent
                        Dim oRecSub As InvoiceLineGroupRet
                        ' Groups are handled in list order. Each group's insert is followed at
                        ' once by its own lines, before the next group starts.
                        For Each oRecSub In parentInvoice.invoiceLineGroupRetList

                            iSubt += 1
                            RaiseEvent RecordEvent(iSubt, iSubTot)

                            sqlins = ""
                            sqlval = ""
                            sql = "INSERT INTO invoicelinegroupret ( "

                            commandMySQL = New MySqlCommand()
                            With commandMySQL
                                .Parameters.Clear()

                                ' A group's TxnLineID is the only entry without a leading comma.
                                ' It is also the key used below to replace that group's own lines.
                                If oRecSub.TxnLineID <> "" Then
                                    ' If a group's TxnLineID is empty, the group INSERT begins
                                    ' with a comma and fails. The line delete keyed by that
                                    ' group's TxnLineID is never reached for it.
                                    .Parameters.AddWithValue("@TxnLineID", oRecSub.TxnLineID)
                                    sqlins = sqlins & "TxnLineID"
                                    sqlval = sqlval & "@TxnLineID"
                                End If
                                ' The item group reference is two independent text columns, as for
                                ' line items.
                                If oRecSub.ItemGroupRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", oRecSub.ItemGroupRef_ListID)
                                    sqlins = sqlins & ",ItemGroupRef_ListID"
                                    sqlval = sqlval & ",@ItemGroupRef_ListID"
                                End If
                                If oRecSub.ItemGroupRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", oRecSub.ItemGroupRef_FullName)
                                    sqlins = sqlins & ",ItemGroupRef_FullName"
                                    sqlval = sqlval & ",@ItemGroupRef_FullName"
                                End If
                                If oRecSub.Desc <> "" Then
                                    ' As for lines, Desc is stored under Description.
                                    .Parameters.AddWithValue("@Description", oRecSub.Desc)
                                    sqlins = sqlins & ",Description"
                                    sqlval = sqlval & ",@Description"
                                End If
                                ' A group's Quantity is its own value from the group object. It is
                                ' not derived from its lines here.
                                If oRecSub.Quantity <> "" Then
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(oRecSub.Quantity, Globalization.CultureInfo.InvariantCulture))
                                    sqlins = sqlins & ",Quantity"
                                    sqlval = sqlval & ",@Quantity"
                                End If
                                If oRecSub.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", oRecSub.UnitOfMeasure)
                                    sqlins = sqlins & ",UnitOfMeasure"
                                    sqlval = sqlval & ",@UnitOfMeasure"
                                End If
                                If oRecSub.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", oRecSub.OverrideUOMSetRef_ListID)
                                    sqlins = sqlins & ",OverrideUOMSetRef_ListID"
                                    sqlval = sqlval & ",@OverrideUOMSetRef_ListID"
                                End If
                                If oRecSub.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", oRecSub.OverrideUOMSetRef_FullName)
                                    sqlins = sqlins & ",OverrideUOMSetRef_FullName"
                                    sqlval = sqlval & ",@OverrideUOMSetRef_FullName"
                                End If
                                If oRecSub.IsPrintItemsInGroup <> "" Then
                                    ' IsPrintItemsInGroup must be the text True or False, or this
                                    ' invoice's remaining groups are skipped.
                                    .Parameters.AddWithValue("@IsPrintItemsInGroup", Convert.ToBoolean(oRecSub.IsPrintItemsInGroup))
                                    sqlins = sqlins & ",IsPrintItemsInGroup"
                                    sqlval = sqlval & ",@IsPrintItemsInGroup"
                                End If
                                If oRecSub.TotalAmount <> "" Then
                                    ' TotalAmount is an invariant-culture decimal parse, like the
                                    ' line amounts.
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(oRecSub.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                                    sqlins = sqlins & ",TotalAmount"
                                    sqlval = sqlval & ",@TotalAmount"
                                End If
                                ' Group custom fields go to invoicelinegroupret under the same
                                ' fifteen column names used by lines and invoices.
                                If oRecSub.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", oRecSub.CustomField1)
                                    sqlins = sqlins & ",CustomField1"
                                    sqlval = sqlval & ",@CustomField1"
                                End If
                                If oRecSub.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", oRecSub.CustomField2)
                                    sqlins = sqlins & ",CustomField2"
                                    sqlval = sqlval & ",@CustomField2"
                                End If
                                If oRecSub.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", oRecSub.CustomField3)
                                    sqlins = sqlins & ",CustomField3"
                                    sqlval = sqlval & ",@CustomField3"
                                End If
                                If oRecSub.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", oRecSub.CustomField4)
                                    sqlins = sqlins & ",CustomField4"
                                    sqlval = sqlval & ",@CustomField4"
                                End If
                                If oRecSub.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", oRecSub.CustomField5)
                                    sqlins = sqlins & ",CustomField5"
                                    sqlval = sqlval & ",@CustomField5"
                                End If
                                If oRecSub.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", oRecSub.CustomField6)
                                    sqlins = sqlins & ",CustomField6"
                                    sqlval = sqlval & ",@CustomField6"
                                End If
                                If oRecSub.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", oRecSub.CustomField7)
                                    sqlins = sqlins & ",CustomField7"
                                    sqlval = sqlval & ",@CustomField7"
                                End If
                                If oRecSub.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", oRecSub.CustomField8)
                                    sqlins = sqlins & ",CustomField8"
                                    sqlval = sqlval & ",@CustomField8"
                                End If
                                If oRecSub.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", oRecSub.CustomField9)
                                    sqlins = sqlins & ",CustomField9"
                                    sqlval = sqlval & ",@CustomField9"
                                End If
                                If oRecSub.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", oRecSub.CustomField10)
                                    sqlins = sqlins & ",CustomField10"
                                    sqlval = sqlval & ",@CustomField10"
                                End If
                                If oRecSub.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", oRecSub.CustomField11)
                                    sqlins = sqlins & ",CustomField11"
                                    sqlval = sqlval & ",@CustomField11"
                                End If
                                If oRecSub.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", oRecSub.CustomField12)
                                    sqlins = sqlins & ",CustomField12"
                                    sqlval = sqlval & ",@CustomField12"
                                End If
                                If oRecSub.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", oRecSub.CustomField13)
                                    sqlins = sqlins & ",CustomField13"
                                    sqlval = sqlval & ",@CustomField13"
                                End If
                                If oRecSub.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", oRecSub.CustomField14)
                                    sqlins = sqlins & ",CustomField14"
                                    sqlval = sqlval & ",@CustomField14"
                                End If
                                If oRecSub.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", oRecSub.CustomField15)
                                    sqlins = sqlins & ",CustomField15"
                                    sqlval = sqlval & ",@CustomField15"
                                End If
                                ' PARENT_IDKEY for the group is written as held on the group
                                ' object, only when non-empty.
                                If oRecSub.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", oRecSub.PARENT_IDKEY)
                                    sqlins = sqlins & ",PARENT_IDKEY"
                                    sqlval = sqlval & ",@PARENT_IDKEY"
                                End If
                                ' -1 marks an unset SeqNum, which is left out. Other values are
                                ' written as text.
                                If oRecSub.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", oRecSub.SeqNum.ToString)
                                    sqlins = sqlins & ",SeqNum"
                                    sqlval = sqlval & ",@SeqNum"
                                End If

                                ' For example: INSERT INTO invoicelinegroupret (
                                ' TxnLineID,ItemGroupRef_ListID,TotalAmount ) VALUES (
                                ' @TxnLineID,@ItemGroupRef_ListID,@TotalAmount )
                                sql = sql & sqlins & " ) VALUES ( " & sqlval & " )"

                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = sql

                            End With
                            ' The group row is inserted before its lines are deleted and written
                            ' again. Its lines therefore always follow their group in insert
                            ' order.
                            commandMySQL.ExecuteNonQuery()
                            ' The group command is disposed before any line command is created,
                            ' because each line replaces commandMySQL with its own.
                            commandMySQL.Dispose()

                            '-------------------------->
                            ' Need to get level 3 records because InvoiceLineGroupRet goes down 3 levels
                            DeleteChildRecordFromDB("invoicelineret", oRecSub.TxnLineID)

                            ' The delete above is keyed by the group's TxnLineID, not by the
                            ' invoice's TxnID. It runs for every group, even one with no lines
                            ' now, so stored lines of a group that no longer has any are removed.
                            For Each oRecSub3 As InvoiceLineRet In oRecSub.invoiceLineRetList
                                ' The lists are cleared for each line, because the same sql,
                                ' sqlins and sqlval are still in use from the group statement.
                                sqlins = ""
                                sqlval = ""
                                sql = "INSERT INTO invoicelineret ( "

                                commandMySQL = New MySqlCommand()
                                With commandMySQL
                                    .Parameters.Clear()

                                    ' As in the second pass, a line is well formed only when it
                                    ' has a TxnLineID, the one entry without a leading comma.
                                    If oRecSub3.TxnLineID <> "" Then
                                        ' Group lines go to the same invoicelineret table, with
                                        ' the same column set as the lines in the second pass.
                                        .Parameters.AddWithValue("@TxnLineID", oRecSub3.TxnLineID)
                                        sqlins = sqlins & "TxnLineID"
                                        sqlval = sqlval & "@TxnLineID"
                                    End If
                                    If oRecSub3.ItemRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_ListID", oRecSub3.ItemRef_ListID)
                                        sqlins = sqlins & ",ItemRef_ListID"
                                        sqlval = sqlval & ",@ItemRef_ListID"
                                    End If
                                    If oRecSub3.ItemRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", oRecSub3.ItemRef_FullName)
                                        sqlins = sqlins & ",ItemRef_FullName"
                                        sqlval = sqlval & ",@ItemRef_FullName"
                                    End If
                                    ' Desc is again written under the Description column and
                                    ' parameter.
                                    If oRecSub3.Desc <> "" Then
                                        .Parameters.AddWithValue("@Description", oRecSub3.Desc)
                                        sqlins = sqlins & ",Description"
                                        sqlval = sqlval & ",@Description"
                                    End If
                                    If oRecSub3.Quantity <> "" Then
                                        ' Decimal, date and boolean fields parse exactly as in the
                                        ' second pass. A failure on any line ends this group and
                                        ' every later group of the invoice.
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(oRecSub3.Quantity, Globalization.CultureInfo.InvariantCulture))
                                        sqlins = sqlins & ",Quantity"
                                        sqlval = sqlval & ",@Quantity"
                                    End If
                                    If oRecSub3.UnitOfMeasure <> "" Then
                                        .Parameters.AddWithValue("@UnitOfMeasure", oRecSub3.UnitOfMeasure)
                                        sqlins = sqlins & ",UnitOfMeasure"
                                        sqlval = sqlval & ",@UnitOfMeasure"
                                    End If
                                    If oRecSub3.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", oRecSub3.OverrideUOMSetRef_ListID)
                                        sqlins = sqlins & ",OverrideUOMSetRef_ListID"
                                        sqlval = sqlval & ",@OverrideUOMSetRef_ListID"
                                    End If
                                    If oRecSub3.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", oRecSub3.OverrideUOMSetRef_FullName)
                                        sqlins = sqlins & ",OverrideUOMSetRef_FullName"
                                        sqlval = sqlval & ",@OverrideUOMSetRef_FullName"
                                    End If
                                    ' Rate and RatePercent each use the invariant decimal parse,
                                    ' so 19.99 is read with a dot as the decimal mark.
                                    If oRecSub3.Rate <> "" Then
                                        .Parameters.AddWithValue("@Rate", Convert.ToDecimal(oRecSub3.Rate, Globalization.CultureInfo.InvariantCulture))
                                        sqlins = sqlins & ",Rate"
                                        sqlval = sqlval & ",@Rate"
                                    End If
                                    If oRecSub3.RatePercent <> "" Then
                                        .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(oRecSub3.RatePercent, Globalization.CultureInfo.InvariantCulture))
                                        sqlins = sqlins & ",RatePercent"
                                        sqlval = sqlval & ",@RatePercent"
                                    End If
                                    If oRecSub3.ClassRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", oRecSub3.ClassRef_ListID)
                                        sqlins = sqlins & ",ClassRef_ListID"
                                        sqlval = sqlval & ",@ClassRef_ListID"
                                    End If
                                    If oRecSub3.ClassRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", oRecSub3.ClassRef_FullName)
                                        sqlins = sqlins & ",ClassRef_FullName"
                                        sqlval = sqlval & ",@ClassRef_FullName"
                                    End If
                                    ' Amount and TaxAmount are stored as parsed, with no check
                                    ' against the group's TotalAmount.
                                    If oRecSub3.Amount <> "" Then
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(oRecSub3.Amount, Globalization.CultureInfo.InvariantCulture))
                                        sqlins = sqlins & ",Amount"
                                        sqlval = sqlval & ",@Amount"
                                    End If
                                    If oRecSub3.TaxAmount <> "" Then
                                        .Parameters.AddWithValue("@TaxAmount", Convert.ToDecimal(oRecSub3.TaxAmount, Globalization.CultureInfo.InvariantCulture))
                                        sqlins = sqlins & ",TaxAmount"
                                        sqlval = sqlval & ",@TaxAmount"
                                    End If
                                    If oRecSub3.InvSiteRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_ListID", oRecSub3.InvSiteRef_ListID)
                                        sqlins = sqlins & ",InvSiteRef_ListID"
                                        sqlval = sqlval & ",@InvSiteRef_ListID"
                                    End If
                                    If oRecSub3.InvSiteRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_FullName", oRecSub3.InvSiteRef_FullName)
                                        sqlins = sqlins & ",InvSiteRef_FullName"
                                        sqlval = sqlval & ",@InvSiteRef_FullName"
                                    End If
                                    If oRecSub3.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", oRecSub3.InvSiteLocRef_ListID)
                                        sqlins = sqlins & ",InvSiteLocRef_ListID"
                                        sqlval = sqlval & ",@InvSiteLocRef_ListID"
                                    End If
                                    If oRecSub3.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", oRecSub3.InvSiteLocRef_FullName)
                                        sqlins = sqlins & ",InvSiteLocRef_FullName"
                                        sqlval = sqlval & ",@InvSiteLocRef_FullName"
                                    End If
                                    If oRecSub3.SerialNumber <> "" Then
                                        .Parameters.AddWithValue("@SerialNumber", oRecSub3.SerialNumber)
                                        sqlins = sqlins & ",SerialNumber"
                                        sqlval = sqlval & ",@SerialNumber"
                                    End If
                                    If oRecSub3.LotNumber <> "" Then
                                        .Parameters.AddWithValue("@LotNumber", oRecSub3.LotNumber)
                                        sqlins = sqlins & ",LotNumber"
                                        sqlval = sqlval & ",@LotNumber"
                                    End If
                                    ' ServiceDate uses the current-culture date parse. A value the
                                    ' culture cannot read fails this line and rolls back this
                                    ' invoice's whole group pass.
                                    If oRecSub3.ServiceDate <> "" Then
                                        .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(oRecSub3.ServiceDate))
                                        sqlins = sqlins & ",ServiceDate"
                                        sqlval = sqlval & ",@ServiceDate"
                                    End If
                                    If oRecSub3.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", oRecSub3.SalesTaxCodeRef_ListID)
                                        sqlins = sqlins & ",SalesTaxCodeRef_ListID"
                                        sqlval = sqlval & ",@SalesTaxCodeRef_ListID"
                                    End If
                                    If oRecSub3.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", oRecSub3.SalesTaxCodeRef_FullName)
                                        sqlins = sqlins & ",SalesTaxCodeRef_FullName"
                                        sqlval = sqlval & ",@SalesTaxCodeRef_FullName"
                                    End If
                                    ' IsTaxable takes only True or False text, with surrounding
                                    ' spaces ignored.
                                    If oRecSub3.IsTaxable <> "" Then
                                        .Parameters.AddWithValue("@IsTaxable", Convert.ToBoolean(oRecSub3.IsTaxable))
                                        sqlins = sqlins & ",IsTaxable"
                                        sqlval = sqlval & ",@IsTaxable"
                                    End If
                                    If oRecSub3.Other1 <> "" Then
                                        .Parameters.AddWithValue("@Other1", oRecSub3.Other1)
                                        sqlins = sqlins & ",Other1"
                                        sqlval = sqlval & ",@Other1"
                                    End If
                                    If oRecSub3.Other2 <> "" Then
                                        .Parameters.AddWithValue("@Other2", oRecSub3.Other2)
                                        sqlins = sqlins & ",Other2"
                                        sqlval = sqlval & ",@Other2"
                                    End If
                                    If oRecSub3.LinkToTxn_TxnID <> "" Then
                                        .Parameters.AddWithValue("@LinkToTxn_TxnID", oRecSub3.LinkToTxn_TxnID)
                                        sqlins = sqlins & ",LinkToTxn_TxnID"
                                        sqlval = sqlval & ",@LinkToTxn_TxnID"
                                    End If
                                    If oRecSub3.LinkToTxn_TxnLineID <> "" Then
                                        .Parameters.AddWithValue("@LinkToTxn_TxnLineID", oRecSub3.LinkToTxn_TxnLineID)
                                        sqlins = sqlins & ",LinkToTxn_TxnLineID"
                                        sqlval = sqlval & ",@LinkToTxn_TxnLineID"
                                    End If
                                    ' Custom fields on group lines map to the same CustomField1 to
                                    ' CustomField15 columns as direct lines.
                                    If oRecSub3.CustomField1 <> "" Then
                                        .Parameters.AddWithValue("@CustomField1", oRecSub3.CustomField1)
                                        sqlins = sqlins & ",CustomField1"
                                        sqlval = sqlval & ",@CustomField1"
                                    End If
                                    If oRecSub3.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@CustomField2", oRecSub3.CustomField2)
                                        sqlins = sqlins & ",CustomField2"
                                        sqlval = sqlval & ",@CustomField2"
                                    End If
                                    If oRecSub3.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@CustomField3", oRecSub3.CustomField3)
                                        sqlins = sqlins & ",CustomField3"
                                        sqlval = sqlval & ",@CustomField3"
                                    End If
                                    If oRecSub3.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@CustomField4", oRecSub3.CustomField4)
                                        sqlins = sqlins & ",CustomField4"
                                        sqlval = sqlval & ",@CustomField4"
                                    End If
                                    If oRecSub3.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@CustomField5", oRecSub3.CustomField5)
                                        sqlins = sqlins & ",CustomField5"
                                        sqlval = sqlval & ",@CustomField5"
                                    End If
                                    If oRecSub3.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@CustomField6", oRecSub3.CustomField6)
                                        sqlins = sqlins & ",CustomField6"
                                        sqlval = sqlval & ",@CustomField6"
                                    End If
                                    If oRecSub3.CustomField7 <> "" Then
                                        .Parameters.AddWithValue("@CustomField7", oRecSub3.CustomField7)
                                        sqlins = sqlins & ",CustomField7"
                                        sqlval = sqlval & ",@CustomField7"
                                    End If
                                    If oRecSub3.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@CustomField8", oRecSub3.CustomField8)
                                        sqlins = sqlins & ",CustomField8"
                                        sqlval = sqlval & ",@CustomField8"
                                    End If
                                    If oRecSub3.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@CustomField9", oRecSub3.CustomField9)
                                        sqlins = sqlins & ",CustomField9"
                                        sqlval = sqlval & ",@CustomField9"
                                    End If
                                    If oRecSub3.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@CustomField10", oRecSub3.CustomField10)
                                        sqlins = sqlins & ",CustomField10"
                                        sqlval = sqlval & ",@CustomField10"
                                    End If
                                    If oRecSub3.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@CustomField11", oRecSub3.CustomField11)
                                        sqlins = sqlins & ",CustomField11"
                                        sqlval = sqlval & ",@CustomField11"
                                    End If
                                    If oRecSub3.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@CustomField12", oRecSub3.CustomField12)
                                        sqlins = sqlins & ",CustomField12"
                                        sqlval = sqlval & ",@CustomField12"
                                    End If
                                    If oRecSub3.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@CustomField13", oRecSub3.CustomField13)
                                        sqlins = sqlins & ",CustomField13"
                                        sqlval = sqlval & ",@CustomField13"
                                    End If
                                    If oRecSub3.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@CustomField14", oRecSub3.CustomField14)
                                        sqlins = sqlins & ",CustomField14"
                                        sqlval = sqlval & ",@CustomField14"
                                    End If
                                    If oRecSub3.CustomField15 <> "" Then
                                        .Parameters.AddWithValue("@CustomField15", oRecSub3.CustomField15)
                                        sqlins = sqlins & ",CustomField15"
                                        sqlval = sqlval & ",@CustomField15"
                                    End If
                                    If oRecSub3.PARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", oRecSub3.PARENT_IDKEY)
                                        sqlins = sqlins & ",PARENT_IDKEY"
                                        sqlval = sqlval & ",@PARENT_IDKEY"
                                    End If
                                    ' GroupPARENT_IDKEY is written only when non-empty, as for
                                    ' lines written directly under the invoice.
                                    If oRecSub3.GroupPARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", oRecSub3.GroupPARENT_IDKEY)
                                        sqlins = sqlins & ",GroupPARENT_IDKEY"
                                        sqlval = sqlval & ",@GroupPARENT_IDKEY"
                                    End If
                                    ' -1 marks an unset SeqNum; other values are passed as text.
                                    If oRecSub3.SeqNum <> -1 Then
                                        .Parameters.AddWithValue("@SeqNum", oRecSub3.SeqNum.ToString)
                                        sqlins = sqlins & ",SeqNum"
                                        sqlval = sqlval & ",@SeqNum"
                                    End If

                                    ' Same form of statement as in the second pass, built from
                                    ' this line's non-empty fields only.
                                    sql = sql & sqlins & " ) VALUES ( " & sqlval & " )"

                                    .Connection = oConnMySQL
                                    .CommandType = CommandType.Text
                                    .CommandText = sql
                                End With
                                ' Each group line is its own INSERT in the same transaction as its
                                ' group, so none of them is kept unless the whole group pass for
                                ' this invoice commits.
                                commandMySQL.ExecuteNonQuery()
                                commandMySQL.Dispose()
                            Next
                        Next
                        ' One COMMIT covers every group of this invoice, every line inside those
                        ' groups, and the deletes that came before them.
                        ExecMySQLTxnText("COMMIT")

                    Catch ex As Exception
                        ' A failure in any group or in any of its lines skips the rest of this
                        ' invoice's groups. Rows deleted before the failure are restored by the
                        ' rollback.
                        If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                        ' The rollback undoes only this invoice's group pass. Its linked
                        ' transactions and direct lines, committed in the earlier passes, stay.
                        RollbackMySQLTxn()
                        glog.LogEntry(gError, "Error Populating MySQL Sever db. TxnID:" & parentInvoice.TxnID & ". " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating MySQL Sever", ex.Message, "", Nothing)
                    End Try
                Else
                    ' An invoice with no groups has its stored groups deleted. As in the other
                    ' passes, this call is outside any Try, so a failure here leaves the method.
                    DeleteChildRecordFromDB("invoicelinegroupret", parentInvoice.TxnID)
                End If
            Next

        End If  ' If gSupportSubTablesPopulate

    End Sub

#End Region

End Class
