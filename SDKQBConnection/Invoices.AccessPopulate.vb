Imports System.Data.OleDb
Imports MySql.Data.MySqlClient
Imports System.Data.SqlClient
Imports Oracle.ManagedDataAccess.Client

Partial Public Class Invoices
    ''' <summary>
    ''' Writes each invoice in _invoiceList to the Access invoice table. Rows whose TxnID
    ''' already exists are updated and the rest are inserted. When gSupportSubTablesPopulate is
    ''' set, the method then rewrites the linked transaction, line and line group tables. Every
    ''' statement runs on oConnAccess on its own, with no transaction grouping them here. An
    ''' empty list writes nothing.
    ''' </summary>
    Private Sub AccessPopulate(ByVal _invoiceList As List(Of Invoice))
        ' Holds only the text of the existence lookup. All four strings live for the whole method
        ' and are reused by every invoice and every child row, so each statement resets the ones
        ' it builds before appending to them.
        Dim Sql As String = ""
        ' Sql1 holds the full statement for the current row. It is either an UPDATE whose SET list
        ' grows fragment by fragment, or the INSERT prefix that later gets Sql2 and Sql3 appended.
        Dim Sql1 As String = ""
        ' Sql2 is the insert's column list. Each field that is present appends its column name, so
        ' its entries match Sql3 and the parameter collection one for one.
        Dim Sql2 As String = ""
        ' Sql3 is the insert's placeholder list, built alongside Sql2. For a row with only TxnID
        ' and RefNumber set, Sql2 is "TxnID,RefNumber" and Sql3 is "@TxnID,@RefNumber".
        Dim Sql3 As String = ""
        ' Declared outside the loop, so its value carries over from one invoice to the next.
        ' As an Object it is compared late-bound with > 0 below.
        Dim iCount As Object = 0

        ' Each invoice has its own Try, so a failure is logged and the loop moves on to the
        ' next invoice.
        For Each invoice In _invoiceList
            ' Everything from the cancel check to the row counter sits inside this Try. A parse
            ' error, a failed lookup or a failed statement therefore ends only this invoice's
            ' header write.
            Try
                ' Cancel is checked before each invoice. Exit Sub also skips all the
                ' child-table passes, and invoices written before the cancel stay in the
                ' database.
                If gCancel = True Then
                    ' Listeners hear of the cancel before the method returns. The cancelled
                    ' invoice is not counted, because gRecordSent is incremented after this check.
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' Incremented before any write, so an invoice that later fails is still
                ' counted as sent.
                gRecordSent = gRecordSent + 1
                ' Both branches below also give Sql1 a fresh prefix, so this invoice's statement
                ' never contains fragments from the previous one.
                Sql1 = ""
                ' Raised once per invoice header, before the lookup, so a listener sees it even
                ' when the write then fails.
                RaiseEvent StatusEvent("Sending to database: Invoice")
                ' gRecordSent already counts this invoice. Example: for the third invoice of a run
                ' whose gtotalRecord is 10, the event carries 3 and 10.
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' When neither condition holds, the lookup does not run and iCount keeps the
                ' value left by the previous invoice, or 0 for the first invoice. That earlier
                ' outcome then decides between update and insert.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    'CHECK IF RECORD EXIST ,UPDATE IF EXIST
                    Sql = "SELECT COUNT(*) FROM invoice WHERE TxnID = @TxnID"
                    ' commandAccess is shared by every statement in this method and replaced for
                    ' each one. This command counts the rows in the invoice table that carry the
                    ' same TxnID.
                    commandAccess = New OleDbCommand(Sql, oConnAccess)
                    ' If() substitutes an empty string when TxnID is Nothing, so the lookup
                    ' always binds a string value.
                    commandAccess.Parameters.AddWithValue("@TxnID", If(invoice.TxnID, ""))
                    ' Any count above 0 takes the update branch. If several rows share this
                    ' TxnID, the single UPDATE below changes all of them.
                    iCount = commandAccess.ExecuteScalar()
                    ' Disposed as soon as the scalar returns, since the count is already held in
                    ' iCount.
                    commandAccess.Dispose()
                End If
                'RECORD EXIST
                If iCount > 0 Then
                    ' OLE DB binds these parameters by position, not by name. Every
                    ' AddWithValue must come in the same order as its placeholder appears in
                    ' Sql1. Each block below adds its parameter and its SET fragment together
                    ' to keep the two in step. Moving, splitting or reordering a block would
                    ' put values into the wrong columns.
                    Sql1 = "UPDATE invoice Set "
                    ' A fresh command for each invoice, so no parameter from a previous
                    ' invoice is carried into this statement.
                    commandAccess = New OleDbCommand()
                    ' Inside this With block each .Parameters.AddWithValue adds to the new
                    ' command's collection, and the matching fragment is appended to Sql1 in the
                    ' same If block.
                    With commandAccess
                        ' The command was created one line earlier, so its collection is already
                        ' empty, and clearing it changes nothing that gets bound.
                        .Parameters.Clear()
                        ' This assignment has no leading comma and every later one starts with
                        ' a comma, so it must remain the first fragment of the SET list. In
                        ' Visual Basic a string that is Nothing compares equal to "", so a
                        ' missing field is skipped the same way as an empty one.
                        If invoice.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture, so day and
                            ' month can be read the other way round, or the text can throw
                            ' FormatException. A throw here abandons the whole invoice before
                            ' any statement runs.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(invoice.TimeCreated))
                            ' When TimeCreated is empty this fragment is skipped, and the first
                            ' present field starts the SET list with a comma. The Replace after
                            ' the LSData fragment removes that comma.
                            Sql1 = Sql1 & "TimeCreated =@TimeCreated"
                        End If
                        ' A field that is empty in the source is left out of the SET list. An
                        ' update therefore never clears a stored value; it only overwrites
                        ' columns that arrived with data.
                        If invoice.TimeModified <> "" Then
                            ' AddWithValue infers the OLE DB type from the .NET value, so a
                            ' DateTime is bound as a timestamp and not as text. The culture rule
                            ' stated for TimeCreated applies here too.
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(invoice.TimeModified))
                            Sql1 = Sql1 & ",TimeModified=@TimeModified"
                        End If
                        If invoice.EditSequence <> "" Then
                            ' Bound as a string exactly as received, with no trimming or
                            ' conversion, so the column gets the same text the source carried.
                            .Parameters.AddWithValue("@EditSequence", invoice.EditSequence)
                            Sql1 = Sql1 & ",EditSequence=@EditSequence"
                        End If
                        If invoice.TxnNumber <> "" Then
                            ' Integer.Parse throws on text that is not a whole number or is
                            ' outside the Int32 range. That sends this invoice to the Catch
                            ' below, and no row is written for it.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(invoice.TxnNumber))
                            ' Example: TxnNumber "42" binds as the integer 42, while "42.0" or
                            ' "1,000" throws. Integer.Parse accepts only an optional sign and
                            ' digits, with surrounding white space.
                            Sql1 = Sql1 & ",TxnNumber=@TxnNumber"
                        End If
                        If invoice.CustomerRef_ListID <> "" Then
                            ' A reference's list ID and full name are separate columns, each
                            ' written only when its own value is present. An update can therefore
                            ' change the full name and leave a stored list ID as it was.
                            .Parameters.AddWithValue("@CustomerRef_ListID", invoice.CustomerRef_ListID)
                            Sql1 = Sql1 & ",CustomerRef_ListID=@CustomerRef_ListID"
                        End If
                        If invoice.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", invoice.CustomerRef_FullName)
                            Sql1 = Sql1 & ",CustomerRef_FullName=@CustomerRef_FullName"
                        End If
                        If invoice.ClassRef_ListID <> "" Then
                            ' The class reference follows the same two-column rule as the customer
                            ' reference, so either half may be updated on its own.
                            .Parameters.AddWithValue("@ClassRef_ListID", invoice.ClassRef_ListID)
                            Sql1 = Sql1 & ",ClassRef_ListID=@ClassRef_ListID"
                        End If
                        If invoice.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", invoice.ClassRef_FullName)
                            Sql1 = Sql1 & ",ClassRef_FullName=@ClassRef_FullName"
                        End If
                        If invoice.ARAccountRef_ListID <> "" Then
                            ' The account reference also goes in as two independent text columns.
                            ' Neither is checked against the other before binding.
                            .Parameters.AddWithValue("@ARAccountRef_ListID", invoice.ARAccountRef_ListID)
                            Sql1 = Sql1 & ",ARAccountRef_ListID=@ARAccountRef_ListID"
                        End If
                        If invoice.ARAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_FullName", invoice.ARAccountRef_FullName)
                            Sql1 = Sql1 & ",ARAccountRef_FullName=@ARAccountRef_FullName"
                        End If
                        If invoice.TemplateRef_ListID <> "" Then
                            ' Template list ID and full name are plain strings and need no
                            ' conversion, so they cannot send the invoice to the Catch.
                            .Parameters.AddWithValue("@TemplateRef_ListID", invoice.TemplateRef_ListID)
                            Sql1 = Sql1 & ",TemplateRef_ListID=@TemplateRef_ListID"
                        End If
                        If invoice.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", invoice.TemplateRef_FullName)
                            Sql1 = Sql1 & ",TemplateRef_FullName=@TemplateRef_FullName"
                        End If
                        If invoice.TxnDate <> "" Then
                            ' Convert.ToDateTime keeps any time of day in the text, and a
                            ' date-only value becomes a DateTime at midnight. That whole value is
                            ' what gets bound.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(invoice.TxnDate))
                            Sql1 = Sql1 & ",TxnDate=@TxnDate"
                        End If
                        If invoice.RefNumber <> "" Then
                            ' RefNumber is stored as text, not as a number, so leading zeros and
                            ' letters survive unchanged.
                            .Parameters.AddWithValue("@RefNumber", invoice.RefNumber)
                            Sql1 = Sql1 & ",RefNumber=@RefNumber"
                        End If
                        If invoice.BillAddress_Addr1 <> "" Then
                            ' Every address part is its own optional column. The bill address can
                            ' add up to ten fragments (Addr1 to Addr5, City, State, PostalCode,
                            ' Country, Note); an address with only Addr1 and City adds two
                            ' fragments and two parameters.
                            .Parameters.AddWithValue("@BillAddress_Addr1", invoice.BillAddress_Addr1)
                            Sql1 = Sql1 & ",BillAddress_Addr1=@BillAddress_Addr1"
                        End If
                        If invoice.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", invoice.BillAddress_Addr2)
                            Sql1 = Sql1 & ",BillAddress_Addr2=@BillAddress_Addr2"
                        End If
                        If invoice.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", invoice.BillAddress_Addr3)
                            Sql1 = Sql1 & ",BillAddress_Addr3=@BillAddress_Addr3"
                        End If
                        If invoice.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", invoice.BillAddress_Addr4)
                            Sql1 = Sql1 & ",BillAddress_Addr4=@BillAddress_Addr4"
                        End If
                        If invoice.BillAddress_Addr5 <> "" Then
                            ' Addr5 is the last street line. Like the others, an empty value
                            ' leaves the stored Addr5 as it was.
                            .Parameters.AddWithValue("@BillAddress_Addr5", invoice.BillAddress_Addr5)
                            Sql1 = Sql1 & ",BillAddress_Addr5=@BillAddress_Addr5"
                        End If
                        If invoice.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", invoice.BillAddress_City)
                            Sql1 = Sql1 & ",BillAddress_City=@BillAddress_City"
                        End If
                        If invoice.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", invoice.BillAddress_State)
                            Sql1 = Sql1 & ",BillAddress_State=@BillAddress_State"
                        End If
                        If invoice.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", invoice.BillAddress_PostalCode)
                            Sql1 = Sql1 & ",BillAddress_PostalCode=@BillAddress_PostalCode"
                        End If
                        If invoice.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", invoice.BillAddress_Country)
                            Sql1 = Sql1 & ",BillAddress_Country=@BillAddress_Country"
                        End If
                        If invoice.BillAddress_Note <> "" Then
                            ' The bill address note is the last bill address column. The ship
                            ' address block that follows fills a separate set of columns in the
                            ' same part order.
                            .Parameters.AddWithValue("@BillAddress_Note", invoice.BillAddress_Note)
                            Sql1 = Sql1 & ",BillAddress_Note=@BillAddress_Note"
                        End If
                        If invoice.ShipAddress_Addr1 <> "" Then
                            ' The ship address parts never fall back to the bill address. An
                            ' invoice with only a bill address leaves every stored ship column
                            ' untouched.
                            .Parameters.AddWithValue("@ShipAddress_Addr1", invoice.ShipAddress_Addr1)
                            Sql1 = Sql1 & ",ShipAddress_Addr1=@ShipAddress_Addr1"
                        End If
                        If invoice.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", invoice.ShipAddress_Addr2)
                            Sql1 = Sql1 & ",ShipAddress_Addr2=@ShipAddress_Addr2"
                        End If
                        If invoice.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", invoice.ShipAddress_Addr3)
                            Sql1 = Sql1 & ",ShipAddress_Addr3=@ShipAddress_Addr3"
                        End If
                        If invoice.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", invoice.ShipAddress_Addr4)
                            Sql1 = Sql1 & ",ShipAddress_Addr4=@ShipAddress_Addr4"
                        End If
                        If invoice.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", invoice.ShipAddress_Addr5)
                            Sql1 = Sql1 & ",ShipAddress_Addr5=@ShipAddress_Addr5"
                        End If
                        If invoice.ShipAddress_City <> "" Then
                            ' City, State and PostalCode are each bound as text, so a postal code
                            ' with leading zeros or letters is stored as given.
                            .Parameters.AddWithValue("@ShipAddress_City", invoice.ShipAddress_City)
                            Sql1 = Sql1 & ",ShipAddress_City=@ShipAddress_City"
                        End If
                        If invoice.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", invoice.ShipAddress_State)
                            Sql1 = Sql1 & ",ShipAddress_State=@ShipAddress_State"
                        End If
                        If invoice.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", invoice.ShipAddress_PostalCode)
                            Sql1 = Sql1 & ",ShipAddress_PostalCode=@ShipAddress_PostalCode"
                        End If
                        If invoice.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", invoice.ShipAddress_Country)
                            Sql1 = Sql1 & ",ShipAddress_Country=@ShipAddress_Country"
                        End If
                        If invoice.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", invoice.ShipAddress_Note)
                            Sql1 = Sql1 & ",ShipAddress_Note=@ShipAddress_Note"
                        End If
                        If invoice.IsPending <> "" Then
                            ' Convert.ToBoolean accepts only "True" or "False", in any case
                            ' and with surrounding white space. Text such as "1" or "yes"
                            ' throws, and the invoice is skipped.
                            .Parameters.AddWithValue("@IsPending", Convert.ToBoolean(invoice.IsPending))
                            ' Appended only after Convert.ToBoolean has succeeded, so a value that
                            ' fails conversion never leaves a fragment without its parameter.
                            Sql1 = Sql1 & ",IsPending=@IsPending"
                        End If
                        If invoice.IsFinanceCharge <> "" Then
                            ' A Boolean is inferred as OleDbType.Boolean, so the column receives a
                            ' true or false value and not the text "True" or "False".
                            .Parameters.AddWithValue("@IsFinanceCharge", Convert.ToBoolean(invoice.IsFinanceCharge))
                            Sql1 = Sql1 & ",IsFinanceCharge=@IsFinanceCharge"
                        End If
                        If invoice.PONumber <> "" Then
                            ' PONumber is free text bound as given.
                            .Parameters.AddWithValue("@PONumber", invoice.PONumber)
                            Sql1 = Sql1 & ",PONumber=@PONumber"
                        End If
                        If invoice.TermsRef_ListID <> "" Then
                            ' Terms reference columns follow the same independent list ID and full
                            ' name rule as the other references.
                            .Parameters.AddWithValue("@TermsRef_ListID", invoice.TermsRef_ListID)
                            Sql1 = Sql1 & ",TermsRef_ListID=@TermsRef_ListID"
                        End If
                        If invoice.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", invoice.TermsRef_FullName)
                            Sql1 = Sql1 & ",TermsRef_FullName=@TermsRef_FullName"
                        End If
                        If invoice.DueDate <> "" Then
                            ' DueDate goes through the same current-culture conversion as TxnDate,
                            ' so both dates of one invoice are read with the same day and month
                            ' order.
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(invoice.DueDate))
                            Sql1 = Sql1 & ",DueDate=@DueDate"
                        End If
                        If invoice.SalesRepRef_ListID <> "" Then
                            ' The sales rep reference is written in two independent columns like
                            ' the other references.
                            .Parameters.AddWithValue("@SalesRepRef_ListID", invoice.SalesRepRef_ListID)
                            Sql1 = Sql1 & ",SalesRepRef_ListID=@SalesRepRef_ListID"
                        End If
                        If invoice.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", invoice.SalesRepRef_FullName)
                            Sql1 = Sql1 & ",SalesRepRef_FullName=@SalesRepRef_FullName"
                        End If
                        If invoice.FOB <> "" Then
                            ' FOB is bound as plain text with no length check. A value longer than
                            ' the column allows makes the database reject the whole UPDATE.
                            .Parameters.AddWithValue("@FOB", invoice.FOB)
                            Sql1 = Sql1 & ",FOB=@FOB"
                        End If
                        If invoice.ShipDate <> "" Then
                            ' ShipDate is converted like the other dates, so text the current
                            ' culture cannot parse sends the whole invoice to the Catch.
                            .Parameters.AddWithValue("@ShipDate", Convert.ToDateTime(invoice.ShipDate))
                            Sql1 = Sql1 & ",ShipDate=@ShipDate"
                        End If
                        If invoice.ShipMethodRef_ListID <> "" Then
                            ' Ship method list ID and full name are written independently, each
                            ' only when present.
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", invoice.ShipMethodRef_ListID)
                            Sql1 = Sql1 & ",ShipMethodRef_ListID=@ShipMethodRef_ListID"
                        End If
                        If invoice.ShipMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", invoice.ShipMethodRef_FullName)
                            Sql1 = Sql1 & ",ShipMethodRef_FullName=@ShipMethodRef_FullName"
                        End If
                        If invoice.Subtotal <> "" Then
                            ' Convert.ToDecimal uses the invariant culture's separators, so "1.5"
                            ' is read as 1.5 whatever the machine's regional settings.
                            .Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(invoice.Subtotal, Globalization.CultureInfo.InvariantCulture))
                            ' A Decimal is inferred as OleDbType.Decimal, so the amount keeps its
                            ' scale and is not rounded through a floating-point type here.
                            Sql1 = Sql1 & ",Subtotal=@Subtotal"
                        End If
                        If invoice.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", invoice.ItemSalesTaxRef_ListID)
                            ' The item sales tax reference is written in two independent columns.
                            Sql1 = Sql1 & ",ItemSalesTaxRef_ListID=@ItemSalesTaxRef_ListID"
                        End If
                        If invoice.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", invoice.ItemSalesTaxRef_FullName)
                            Sql1 = Sql1 & ",ItemSalesTaxRef_FullName=@ItemSalesTaxRef_FullName"
                        End If
                        If invoice.SalesTaxPercentage <> "" Then
                            ' The percentage is stored as given and not divided by 100: text "7.5"
                            ' is written as 7.5.
                            .Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(invoice.SalesTaxPercentage, Globalization.CultureInfo.InvariantCulture))
                            Sql1 = Sql1 & ",SalesTaxPercentage=@SalesTaxPercentage"
                        End If
                        If invoice.SalesTaxTotal <> "" Then
                            ' Invariant parsing accepts a leading minus sign and comma group
                            ' separators, so "-1,234.50" becomes -1234.50. Text with a currency
                            ' symbol or in parentheses throws.
                            .Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(invoice.SalesTaxTotal, Globalization.CultureInfo.InvariantCulture))
                            Sql1 = Sql1 & ",SalesTaxTotal=@SalesTaxTotal"
                        End If
                        If invoice.AppliedAmount <> "" Then
                            ' AppliedAmount goes through the same invariant parsing. A negative
                            ' value is stored with its sign.
                            .Parameters.AddWithValue("@AppliedAmount", Convert.ToDecimal(invoice.AppliedAmount, Globalization.CultureInfo.InvariantCulture))
                            Sql1 = Sql1 & ",AppliedAmount=@AppliedAmount"
                        End If
                        If invoice.BalanceRemaining <> "" Then
                            ' BalanceRemaining is written only when present. A zero balance
                            ' arrives as "0" or similar text, which is not empty, so it is written
                            ' as 0.
                            .Parameters.AddWithValue("@BalanceRemaining", Convert.ToDecimal(invoice.BalanceRemaining, Globalization.CultureInfo.InvariantCulture))
                            Sql1 = Sql1 & ",BalanceRemaining=@BalanceRemaining"
                        End If
                        If invoice.CurrencyRef_ListID <> "" Then
                            ' Currency reference columns are optional like the other references.
                            .Parameters.AddWithValue("@CurrencyRef_ListID", invoice.CurrencyRef_ListID)
                            Sql1 = Sql1 & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If
                        If invoice.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", invoice.CurrencyRef_FullName)
                            Sql1 = Sql1 & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If
                        If invoice.ExchangeRate <> "" Then
                            ' An empty exchange rate leaves the column out of the SET list, so a
                            ' stored rate is kept and not reset.
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(invoice.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            Sql1 = Sql1 & ",ExchangeRate=@ExchangeRate"
                        End If
                        If invoice.BalRemainingInHomeCurrency <> "" Then
                            ' The home-currency balance is parsed with the same invariant rules as
                            ' BalanceRemaining.
                            .Parameters.AddWithValue("@BalRemainingInHomeCurrency", Convert.ToDecimal(invoice.BalRemainingInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            Sql1 = Sql1 & ",BalRemainingInHomeCurrency=@BalRemainingInHomeCurrency"
                        End If
                        If invoice.Memo <> "" Then
                            ' Memo is bracketed in the SQL because it is a reserved word in
                            ' Access SQL. The parameter name differs from the column name, but
                            ' with positional binding the name has no effect on where the
                            ' value lands.
                            .Parameters.AddWithValue("@FooMemo", invoice.Memo)
                            Sql1 = Sql1 & ",[Memo]=@FooMemo"
                        End If
                        If invoice.IsPaid <> "" Then
                            ' IsPaid follows the same Convert.ToBoolean rule as IsPending, so only
                            ' "True" or "False" text gets through.
                            .Parameters.AddWithValue("@IsPaid", Convert.ToBoolean(invoice.IsPaid))
                            Sql1 = Sql1 & ",IsPaid=@IsPaid"
                        End If
                        If invoice.CustomerMsgRef_ListID <> "" Then
                            ' Customer message list ID and full name are bound as text, each only
                            ' when present.
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", invoice.CustomerMsgRef_ListID)
                            Sql1 = Sql1 & ",CustomerMsgRef_ListID=@CustomerMsgRef_ListID"
                        End If
                        If invoice.CustomerMsgRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", invoice.CustomerMsgRef_FullName)
                            Sql1 = Sql1 & ",CustomerMsgRef_FullName=@CustomerMsgRef_FullName"
                        End If
                        If invoice.IsToBePrinted <> "" Then
                            ' IsToBePrinted, IsToBeEmailed and IsTaxIncluded each convert on their
                            ' own. A bad value in any one of them abandons the whole invoice.
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(invoice.IsToBePrinted))
                            Sql1 = Sql1 & ",IsToBePrinted=@IsToBePrinted"
                        End If
                        If invoice.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(invoice.IsToBeEmailed))
                            Sql1 = Sql1 & ",IsToBeEmailed=@IsToBeEmailed"
                        End If
                        If invoice.IsTaxIncluded <> "" Then
                            ' IsTaxIncluded is the last Boolean column of the header.
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(invoice.IsTaxIncluded))
                            Sql1 = Sql1 & ",IsTaxIncluded=@IsTaxIncluded"
                        End If
                        If invoice.CustSalesTaxCodeRef_ListID <> "" Then
                            ' The customer sales tax code reference is written in two independent
                            ' columns.
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", invoice.CustSalesTaxCodeRef_ListID)
                            Sql1 = Sql1 & ",CustSalesTaxCodeRef_ListID=@CustSalesTaxCodeRef_ListID"
                        End If
                        If invoice.CustSalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", invoice.CustSalesTaxCodeRef_FullName)
                            Sql1 = Sql1 & ",CustSalesTaxCodeRef_FullName=@CustSalesTaxCodeRef_FullName"
                        End If
                        If invoice.SuggestedDiscountAmount <> "" Then
                            ' SuggestedDiscountAmount is parsed with the invariant culture like
                            ' the other amounts.
                            .Parameters.AddWithValue("@SuggestedDiscountAmount", Convert.ToDecimal(invoice.SuggestedDiscountAmount, Globalization.CultureInfo.InvariantCulture))
                            Sql1 = Sql1 & ",SuggestedDiscountAmount=@SuggestedDiscountAmount"
                        End If
                        If invoice.SuggestedDiscountDate <> "" Then
                            ' SuggestedDiscountDate is the last date column and is parsed with the
                            ' current culture.
                            .Parameters.AddWithValue("@SuggestedDiscountDate", Convert.ToDateTime(invoice.SuggestedDiscountDate))
                            Sql1 = Sql1 & ",SuggestedDiscountDate=@SuggestedDiscountDate"
                        End If
                        If invoice.Other <> "" Then
                            ' Other is free text bound as given.
                            .Parameters.AddWithValue("@Other", invoice.Other)
                            Sql1 = Sql1 & ",Other=@Other"
                        End If
                        If invoice.ExternalGUID <> "" Then
                            ' Bound as plain text and not parsed as a Guid, so any format the
                            ' source supplies is stored unchanged.
                            .Parameters.AddWithValue("@ExternalGUID", invoice.ExternalGUID)
                            Sql1 = Sql1 & ",ExternalGUID=@ExternalGUID"
                        End If
                        If invoice.CustomField1 <> "" Then
                            ' The fifteen custom fields are bound as text in order 1 to 15, the
                            ' same order in which their fragments are appended.
                            .Parameters.AddWithValue("@CustomField1", invoice.CustomField1)
                            Sql1 = Sql1 & ",CustomField1=@CustomField1"
                        End If
                        If invoice.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", invoice.CustomField2)
                            Sql1 = Sql1 & ",CustomField2=@CustomField2"
                        End If
                        If invoice.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", invoice.CustomField3)
                            Sql1 = Sql1 & ",CustomField3=@CustomField3"
                        End If
                        If invoice.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", invoice.CustomField4)
                            Sql1 = Sql1 & ",CustomField4=@CustomField4"
                        End If
                        If invoice.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", invoice.CustomField5)
                            Sql1 = Sql1 & ",CustomField5=@CustomField5"
                        End If
                        If invoice.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", invoice.CustomField6)
                            Sql1 = Sql1 & ",CustomField6=@CustomField6"
                        End If
                        If invoice.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", invoice.CustomField7)
                            Sql1 = Sql1 & ",CustomField7=@CustomField7"
                        End If
                        If invoice.CustomField8 <> "" Then
                            ' CustomField8 follows the same text-only rule. No custom field is
                            ' converted, so none of them can cause a conversion error.
                            .Parameters.AddWithValue("@CustomField8", invoice.CustomField8)
                            Sql1 = Sql1 & ",CustomField8=@CustomField8"
                        End If
                        If invoice.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", invoice.CustomField9)
                            Sql1 = Sql1 & ",CustomField9=@CustomField9"
                        End If
                        If invoice.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", invoice.CustomField10)
                            Sql1 = Sql1 & ",CustomField10=@CustomField10"
                        End If
                        If invoice.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", invoice.CustomField11)
                            Sql1 = Sql1 & ",CustomField11=@CustomField11"
                        End If
                        If invoice.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", invoice.CustomField12)
                            Sql1 = Sql1 & ",CustomField12=@CustomField12"
                        End If
                        If invoice.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", invoice.CustomField13)
                            Sql1 = Sql1 & ",CustomField13=@CustomField13"
                        End If
                        If invoice.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", invoice.CustomField14)
                            Sql1 = Sql1 & ",CustomField14=@CustomField14"
                        End If
                        If invoice.CustomField15 <> "" Then
                            ' CustomField15 is the last custom field fragment. LSData always
                            ' follows it.
                            .Parameters.AddWithValue("@CustomField15", invoice.CustomField15)
                            Sql1 = Sql1 & ",CustomField15=@CustomField15"
                        End If
                        ' LSData is always written on every update, and always as an empty
                        ' string. The insert below never names it, so new rows take whatever
                        ' the table supplies for that column.
                        .Parameters.AddWithValue("@LSData", "")
                        ' LSData is bound after the custom fields and before UserData and TxnID,
                        ' matching where its placeholder sits in the text.
                        Sql1 = Sql1 & ",LSData=@LSData"
                        ' Because LSData is always appended, the SET list is never empty. Example:
                        ' an invoice whose only non-empty field is TxnID builds "UPDATE invoice
                        ' Set ,LSData=@LSData", which this Replace turns into "UPDATE invoice Set
                        ' LSData=@LSData".
                        Sql1 = Sql1.Replace("UPDATE invoice Set ,", "UPDATE invoice Set ")
                        ' UserData is written only when present, so an empty value keeps what
                        ' the row already holds.
                        If invoice.UserData <> "" Then
                            ' UserData is appended after the Replace. LSData always comes before
                            ' it, so UserData's leading comma never directly follows Set.
                            .Parameters.AddWithValue("@UserData", invoice.UserData)
                            Sql1 = Sql1 & ",UserData=@UserData"
                        End If
                        ' TxnID is added last because its placeholder is the last one in the
                        ' text, in the WHERE clause. Added any earlier, the id would bind to a
                        ' SET column and the WHERE would receive some other value.
                        .Parameters.AddWithValue("@TxnID", If(invoice.TxnID, ""))
                        ' The WHERE clause matches on TxnID alone, the same key the COUNT lookup
                        ' used.
                        Sql1 = Sql1 & " WHERE TxnID=@TxnID"


                        ' Set after the parameters. The order within the With block does not
                        ' matter, but without a connection ExecuteNonQuery throws
                        ' InvalidOperationException.
                        .Connection = oConnAccess
                        ' CommandType.Text is already the default for a new OleDbCommand, so this
                        ' line does not change how the statement runs.
                        .CommandType = CommandType.Text
                        ' Example: with only TimeCreated, RefNumber and TxnID set, the text is
                        ' "UPDATE invoice Set TimeCreated
                        ' =@TimeCreated,RefNumber=@RefNumber,LSData=@LSData WHERE
                        ' TxnID=@TxnID". It carries four parameters in that order.
                        .CommandText = Sql1
                    End With
                    ' Runs only after every conversion above has succeeded, so a bad field
                    ' leaves the stored row untouched.
                    commandAccess.ExecuteNonQuery()
                    ' Disposed after the update. The next invoice creates its own command.
                    commandAccess.Dispose()
                    ' Counted once the statement returns without error, whether or not any row
                    ' actually matched.
                    GlobalVariable.gRowsUpdated = GlobalVariable.gRowsUpdated + 1
                Else
                    'RECORD NOT EXIST ,INSERT
                    Sql2 = ""
                    ' Sql2 and Sql3 are shared across iterations, so both start empty for
                    ' every insert.
                    Sql3 = ""
                    ' The insert prefix ends with an opening parenthesis and a space. Sql2 follows
                    ' it directly.
                    Sql1 = "INSERT INTO invoice ( "
                    ' A new command for the insert, so no parameter from the lookup or from an
                    ' earlier invoice is bound.
                    commandAccess = New OleDbCommand()
                    With commandAccess
                        .Parameters.Clear()
                        ' TxnID is the first column and has no leading comma, while every
                        ' later column begins with one, so this block must stay first. Sql2,
                        ' Sql3 and the parameter list all grow in the same order and have to
                        ' stay that way for positional binding.
                        If invoice.TxnID <> "" Then
                            ' TxnID is written only when non-empty. No Replace is applied to the
                            ' insert text, so an empty TxnID leaves the column list starting with
                            ' a comma; the database rejects that statement and the Catch logs the
                            ' invoice.
                            .Parameters.AddWithValue("@TxnID", invoice.TxnID)
                            Sql2 = Sql2 & "TxnID"
                            Sql3 = Sql3 & "@TxnID"
                        End If
                        If invoice.TimeCreated <> "" Then
                            ' Each name appended to Sql2 must be an existing column of the invoice
                            ' table. One unknown name makes the whole insert fail, and nothing is
                            ' written for the invoice.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(invoice.TimeCreated))
                            Sql2 = Sql2 & ",TimeCreated"
                            Sql3 = Sql3 & ",@TimeCreated"
                        End If
                        If invoice.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(invoice.TimeModified))
                            Sql2 = Sql2 & ",TimeModified"
                            Sql3 = Sql3 & ",@TimeModified"
                        End If
                        If invoice.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", invoice.EditSequence)
                            Sql2 = Sql2 & ",EditSequence"
                            Sql3 = Sql3 & ",@EditSequence"
                        End If
                        If invoice.TxnNumber <> "" Then
                            ' Parsed with Integer.Parse as in the update, so "42" inserts 42 and
                            ' "42.0" sends the invoice to the Catch.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(invoice.TxnNumber))
                            Sql2 = Sql2 & ",TxnNumber"
                            Sql3 = Sql3 & ",@TxnNumber"
                        End If
                        If invoice.CustomerRef_ListID <> "" Then
                            ' Reference columns on insert follow the same rule as on update: each
                            ' half is named only when it has a value.
                            .Parameters.AddWithValue("@CustomerRef_ListID", invoice.CustomerRef_ListID)
                            Sql2 = Sql2 & ",CustomerRef_ListID"
                            Sql3 = Sql3 & ",@CustomerRef_ListID"
                        End If
                        If invoice.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", invoice.CustomerRef_FullName)
                            Sql2 = Sql2 & ",CustomerRef_FullName"
                            Sql3 = Sql3 & ",@CustomerRef_FullName"
                        End If
                        If invoice.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", invoice.ClassRef_ListID)
                            Sql2 = Sql2 & ",ClassRef_ListID"
                            Sql3 = Sql3 & ",@ClassRef_ListID"
                        End If
                        If invoice.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", invoice.ClassRef_FullName)
                            Sql2 = Sql2 & ",ClassRef_FullName"
                            Sql3 = Sql3 & ",@ClassRef_FullName"
                        End If
                        If invoice.ARAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_ListID", invoice.ARAccountRef_ListID)
                            Sql2 = Sql2 & ",ARAccountRef_ListID"
                            Sql3 = Sql3 & ",@ARAccountRef_ListID"
                        End If
                        If invoice.ARAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ARAccountRef_FullName", invoice.ARAccountRef_FullName)
                            Sql2 = Sql2 & ",ARAccountRef_FullName"
                            Sql3 = Sql3 & ",@ARAccountRef_FullName"
                        End If
                        If invoice.TemplateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", invoice.TemplateRef_ListID)
                            Sql2 = Sql2 & ",TemplateRef_ListID"
                            Sql3 = Sql3 & ",@TemplateRef_ListID"
                        End If
                        If invoice.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", invoice.TemplateRef_FullName)
                            Sql2 = Sql2 & ",TemplateRef_FullName"
                            Sql3 = Sql3 & ",@TemplateRef_FullName"
                        End If
                        If invoice.TxnDate <> "" Then
                            ' TxnDate is converted with the current culture as in the update
                            ' branch.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(invoice.TxnDate))
                            Sql2 = Sql2 & ",TxnDate"
                            Sql3 = Sql3 & ",@TxnDate"
                        End If
                        If invoice.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", invoice.RefNumber)
                            Sql2 = Sql2 & ",RefNumber"
                            Sql3 = Sql3 & ",@RefNumber"
                        End If
                        If invoice.BillAddress_Addr1 <> "" Then
                            ' The bill address parts are appended in the same order as in the
                            ' update. A part left empty is not named, so the new row holds the
                            ' table's value for that column.
                            .Parameters.AddWithValue("@BillAddress_Addr1", invoice.BillAddress_Addr1)
                            Sql2 = Sql2 & ",BillAddress_Addr1"
                            Sql3 = Sql3 & ",@BillAddress_Addr1"
                        End If
                        If invoice.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", invoice.BillAddress_Addr2)
                            Sql2 = Sql2 & ",BillAddress_Addr2"
                            Sql3 = Sql3 & ",@BillAddress_Addr2"
                        End If
                        If invoice.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", invoice.BillAddress_Addr3)
                            Sql2 = Sql2 & ",BillAddress_Addr3"
                            Sql3 = Sql3 & ",@BillAddress_Addr3"
                        End If
                        If invoice.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", invoice.BillAddress_Addr4)
                            Sql2 = Sql2 & ",BillAddress_Addr4"
                            Sql3 = Sql3 & ",@BillAddress_Addr4"
                        End If
                        If invoice.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", invoice.BillAddress_Addr5)
                            Sql2 = Sql2 & ",BillAddress_Addr5"
                            Sql3 = Sql3 & ",@BillAddress_Addr5"
                        End If
                        If invoice.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", invoice.BillAddress_City)
                            Sql2 = Sql2 & ",BillAddress_City"
                            Sql3 = Sql3 & ",@BillAddress_City"
                        End If
                        If invoice.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", invoice.BillAddress_State)
                            Sql2 = Sql2 & ",BillAddress_State"
                            Sql3 = Sql3 & ",@BillAddress_State"
                        End If
                        If invoice.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", invoice.BillAddress_PostalCode)
                            Sql2 = Sql2 & ",BillAddress_PostalCode"
                            Sql3 = Sql3 & ",@BillAddress_PostalCode"
                        End If
                        If invoice.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", invoice.BillAddress_Country)
                            Sql2 = Sql2 & ",BillAddress_Country"
                            Sql3 = Sql3 & ",@BillAddress_Country"
                        End If
                        If invoice.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", invoice.BillAddress_Note)
                            Sql2 = Sql2 & ",BillAddress_Note"
                            Sql3 = Sql3 & ",@BillAddress_Note"
                        End If
                        If invoice.ShipAddress_Addr1 <> "" Then
                            ' The ship address columns follow, independent of the bill address.
                            .Parameters.AddWithValue("@ShipAddress_Addr1", invoice.ShipAddress_Addr1)
                            Sql2 = Sql2 & ",ShipAddress_Addr1"
                            Sql3 = Sql3 & ",@ShipAddress_Addr1"
                        End If
                        If invoice.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", invoice.ShipAddress_Addr2)
                            Sql2 = Sql2 & ",ShipAddress_Addr2"
                            Sql3 = Sql3 & ",@ShipAddress_Addr2"
                        End If
                        If invoice.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", invoice.ShipAddress_Addr3)
                            Sql2 = Sql2 & ",ShipAddress_Addr3"
                            Sql3 = Sql3 & ",@ShipAddress_Addr3"
                        End If
                        If invoice.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", invoice.ShipAddress_Addr4)
                            Sql2 = Sql2 & ",ShipAddress_Addr4"
                            Sql3 = Sql3 & ",@ShipAddress_Addr4"
                        End If
                        If invoice.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", invoice.ShipAddress_Addr5)
                            Sql2 = Sql2 & ",ShipAddress_Addr5"
                            Sql3 = Sql3 & ",@ShipAddress_Addr5"
                        End If
                        If invoice.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", invoice.ShipAddress_City)
                            Sql2 = Sql2 & ",ShipAddress_City"
                            Sql3 = Sql3 & ",@ShipAddress_City"
                        End If
                        If invoice.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", invoice.ShipAddress_State)
                            Sql2 = Sql2 & ",ShipAddress_State"
                            Sql3 = Sql3 & ",@ShipAddress_State"
                        End If
                        If invoice.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", invoice.ShipAddress_PostalCode)
                            Sql2 = Sql2 & ",ShipAddress_PostalCode"
                            Sql3 = Sql3 & ",@ShipAddress_PostalCode"
                        End If
                        If invoice.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", invoice.ShipAddress_Country)
                            Sql2 = Sql2 & ",ShipAddress_Country"
                            Sql3 = Sql3 & ",@ShipAddress_Country"
                        End If
                        If invoice.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", invoice.ShipAddress_Note)
                            Sql2 = Sql2 & ",ShipAddress_Note"
                            Sql3 = Sql3 & ",@ShipAddress_Note"
                        End If
                        If invoice.IsPending <> "" Then
                            ' The Boolean columns use Convert.ToBoolean as in the update, so text
                            ' other than "True" or "False" inserts nothing for this invoice.
                            .Parameters.AddWithValue("@IsPending", Convert.ToBoolean(invoice.IsPending))
                            Sql2 = Sql2 & ",IsPending"
                            Sql3 = Sql3 & ",@IsPending"
                        End If
                        If invoice.IsFinanceCharge <> "" Then
                            .Parameters.AddWithValue("@IsFinanceCharge", Convert.ToBoolean(invoice.IsFinanceCharge))
                            Sql2 = Sql2 & ",IsFinanceCharge"
                            Sql3 = Sql3 & ",@IsFinanceCharge"
                        End If
                        If invoice.PONumber <> "" Then
                            .Parameters.AddWithValue("@PONumber", invoice.PONumber)
                            Sql2 = Sql2 & ",PONumber"
                            Sql3 = Sql3 & ",@PONumber"
                        End If
                        If invoice.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", invoice.TermsRef_ListID)
                            Sql2 = Sql2 & ",TermsRef_ListID"
                            Sql3 = Sql3 & ",@TermsRef_ListID"
                        End If
                        If invoice.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", invoice.TermsRef_FullName)
                            Sql2 = Sql2 & ",TermsRef_FullName"
                            Sql3 = Sql3 & ",@TermsRef_FullName"
                        End If
                        If invoice.DueDate <> "" Then
                            ' DueDate uses the same current-culture conversion as the other dates.
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(invoice.DueDate))
                            Sql2 = Sql2 & ",DueDate"
                            Sql3 = Sql3 & ",@DueDate"
                        End If
                        If invoice.SalesRepRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", invoice.SalesRepRef_ListID)
                            Sql2 = Sql2 & ",SalesRepRef_ListID"
                            Sql3 = Sql3 & ",@SalesRepRef_ListID"
                        End If
                        If invoice.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", invoice.SalesRepRef_FullName)
                            Sql2 = Sql2 & ",SalesRepRef_FullName"
                            Sql3 = Sql3 & ",@SalesRepRef_FullName"
                        End If
                        If invoice.FOB <> "" Then
                            .Parameters.AddWithValue("@FOB", invoice.FOB)
                            Sql2 = Sql2 & ",FOB"
                            Sql3 = Sql3 & ",@FOB"
                        End If
                        If invoice.ShipDate <> "" Then
                            .Parameters.AddWithValue("@ShipDate", Convert.ToDateTime(invoice.ShipDate))
                            Sql2 = Sql2 & ",ShipDate"
                            Sql3 = Sql3 & ",@ShipDate"
                        End If
                        If invoice.ShipMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", invoice.ShipMethodRef_ListID)
                            Sql2 = Sql2 & ",ShipMethodRef_ListID"
                            Sql3 = Sql3 & ",@ShipMethodRef_ListID"
                        End If
                        If invoice.ShipMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", invoice.ShipMethodRef_FullName)
                            Sql2 = Sql2 & ",ShipMethodRef_FullName"
                            Sql3 = Sql3 & ",@ShipMethodRef_FullName"
                        End If
                        If invoice.Subtotal <> "" Then
                            ' Amounts are parsed with the invariant culture, so a value such as
                            ' "1,234.50" inserts 1234.50 on every machine.
                            .Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(invoice.Subtotal, Globalization.CultureInfo.InvariantCulture))
                            Sql2 = Sql2 & ",Subtotal"
                            Sql3 = Sql3 & ",@Subtotal"
                        End If
                        If invoice.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", invoice.ItemSalesTaxRef_ListID)
                            Sql2 = Sql2 & ",ItemSalesTaxRef_ListID"
                            Sql3 = Sql3 & ",@ItemSalesTaxRef_ListID"
                        End If
                        If invoice.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", invoice.ItemSalesTaxRef_FullName)
                            Sql2 = Sql2 & ",ItemSalesTaxRef_FullName"
                            Sql3 = Sql3 & ",@ItemSalesTaxRef_FullName"
                        End If
                        If invoice.SalesTaxPercentage <> "" Then
                            .Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(invoice.SalesTaxPercentage, Globalization.CultureInfo.InvariantCulture))
                            Sql2 = Sql2 & ",SalesTaxPercentage"
                            Sql3 = Sql3 & ",@SalesTaxPercentage"
                        End If
                        If invoice.SalesTaxTotal <> "" Then
                            .Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(invoice.SalesTaxTotal, Globalization.CultureInfo.InvariantCulture))
                            Sql2 = Sql2 & ",SalesTaxTotal"
                            Sql3 = Sql3 & ",@SalesTaxTotal"
                        End If
                        If invoice.AppliedAmount <> "" Then
                            .Parameters.AddWithValue("@AppliedAmount", Convert.ToDecimal(invoice.AppliedAmount, Globalization.CultureInfo.InvariantCulture))
                            Sql2 = Sql2 & ",AppliedAmount"
                            Sql3 = Sql3 & ",@AppliedAmount"
                        End If
                        If invoice.BalanceRemaining <> "" Then
                            .Parameters.AddWithValue("@BalanceRemaining", Convert.ToDecimal(invoice.BalanceRemaining, Globalization.CultureInfo.InvariantCulture))
                            Sql2 = Sql2 & ",BalanceRemaining"
                            Sql3 = Sql3 & ",@BalanceRemaining"
                        End If
                        If invoice.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", invoice.CurrencyRef_ListID)
                            Sql2 = Sql2 & ",CurrencyRef_ListID"
                            Sql3 = Sql3 & ",@CurrencyRef_ListID"
                        End If
                        If invoice.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", invoice.CurrencyRef_FullName)
                            Sql2 = Sql2 & ",CurrencyRef_FullName"
                            Sql3 = Sql3 & ",@CurrencyRef_FullName"
                        End If
                        If invoice.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(invoice.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            Sql2 = Sql2 & ",ExchangeRate"
                            Sql3 = Sql3 & ",@ExchangeRate"
                        End If
                        If invoice.BalRemainingInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@BalRemainingInHomeCurrency", Convert.ToDecimal(invoice.BalRemainingInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            Sql2 = Sql2 & ",BalRemainingInHomeCurrency"
                            Sql3 = Sql3 & ",@BalRemainingInHomeCurrency"
                        End If
                        If invoice.Memo <> "" Then
                            ' Memo is bracketed only in the column list. The placeholder @FooMemo
                            ' is not, and the value binds by position.
                            .Parameters.AddWithValue("@FooMemo", invoice.Memo)
                            Sql2 = Sql2 & ",[Memo]"
                            Sql3 = Sql3 & ",@FooMemo"
                        End If
                        If invoice.IsPaid <> "" Then
                            ' IsPaid converts like the other Boolean fields.
                            .Parameters.AddWithValue("@IsPaid", Convert.ToBoolean(invoice.IsPaid))
                            Sql2 = Sql2 & ",IsPaid"
                            Sql3 = Sql3 & ",@IsPaid"
                        End If
                        If invoice.CustomerMsgRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", invoice.CustomerMsgRef_ListID)
                            Sql2 = Sql2 & ",CustomerMsgRef_ListID"
                            Sql3 = Sql3 & ",@CustomerMsgRef_ListID"
                        End If
                        If invoice.CustomerMsgRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", invoice.CustomerMsgRef_FullName)
                            Sql2 = Sql2 & ",CustomerMsgRef_FullName"
                            Sql3 = Sql3 & ",@CustomerMsgRef_FullName"
                        End If
                        If invoice.IsToBePrinted <> "" Then
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(invoice.IsToBePrinted))
                            Sql2 = Sql2 & ",IsToBePrinted"
                            Sql3 = Sql3 & ",@IsToBePrinted"
                        End If
                        If invoice.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(invoice.IsToBeEmailed))
                            Sql2 = Sql2 & ",IsToBeEmailed"
                            Sql3 = Sql3 & ",@IsToBeEmailed"
                        End If
                        If invoice.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(invoice.IsTaxIncluded))
                            Sql2 = Sql2 & ",IsTaxIncluded"
                            Sql3 = Sql3 & ",@IsTaxIncluded"
                        End If
                        If invoice.CustSalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", invoice.CustSalesTaxCodeRef_ListID)
                            Sql2 = Sql2 & ",CustSalesTaxCodeRef_ListID"
                            Sql3 = Sql3 & ",@CustSalesTaxCodeRef_ListID"
                        End If
                        If invoice.CustSalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", invoice.CustSalesTaxCodeRef_FullName)
                            Sql2 = Sql2 & ",CustSalesTaxCodeRef_FullName"
                            Sql3 = Sql3 & ",@CustSalesTaxCodeRef_FullName"
                        End If
                        If invoice.SuggestedDiscountAmount <> "" Then
                            .Parameters.AddWithValue("@SuggestedDiscountAmount", Convert.ToDecimal(invoice.SuggestedDiscountAmount, Globalization.CultureInfo.InvariantCulture))
                            Sql2 = Sql2 & ",SuggestedDiscountAmount"
                            Sql3 = Sql3 & ",@SuggestedDiscountAmount"
                        End If
                        If invoice.SuggestedDiscountDate <> "" Then
                            .Parameters.AddWithValue("@SuggestedDiscountDate", Convert.ToDateTime(invoice.SuggestedDiscountDate))
                            Sql2 = Sql2 & ",SuggestedDiscountDate"
                            Sql3 = Sql3 & ",@SuggestedDiscountDate"
                        End If
                        If invoice.Other <> "" Then
                            .Parameters.AddWithValue("@Other", invoice.Other)
                            Sql2 = Sql2 & ",Other"
                            Sql3 = Sql3 & ",@Other"
                        End If
                        If invoice.ExternalGUID <> "" Then
                            ' ExternalGUID goes in as plain text, unparsed.
                            .Parameters.AddWithValue("@ExternalGUID", invoice.ExternalGUID)
                            Sql2 = Sql2 & ",ExternalGUID"
                            Sql3 = Sql3 & ",@ExternalGUID"
                        End If
                        If invoice.CustomField1 <> "" Then
                            ' Custom fields are appended in order 1 to 15 and bound as text.
                            .Parameters.AddWithValue("@CustomField1", invoice.CustomField1)
                            Sql2 = Sql2 & ",CustomField1"
                            Sql3 = Sql3 & ",@CustomField1"
                        End If
                        If invoice.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", invoice.CustomField2)
                            Sql2 = Sql2 & ",CustomField2"
                            Sql3 = Sql3 & ",@CustomField2"
                        End If
                        If invoice.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", invoice.CustomField3)
                            Sql2 = Sql2 & ",CustomField3"
                            Sql3 = Sql3 & ",@CustomField3"
                        End If
                        If invoice.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", invoice.CustomField4)
                            Sql2 = Sql2 & ",CustomField4"
                            Sql3 = Sql3 & ",@CustomField4"
                        End If
                        If invoice.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", invoice.CustomField5)
                            Sql2 = Sql2 & ",CustomField5"
                            Sql3 = Sql3 & ",@CustomField5"
                        End If
                        If invoice.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", invoice.CustomField6)
                            Sql2 = Sql2 & ",CustomField6"
                            Sql3 = Sql3 & ",@CustomField6"
                        End If
                        If invoice.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", invoice.CustomField7)
                            Sql2 = Sql2 & ",CustomField7"
                            Sql3 = Sql3 & ",@CustomField7"
                        End If
                        If invoice.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", invoice.CustomField8)
                            Sql2 = Sql2 & ",CustomField8"
                            Sql3 = Sql3 & ",@CustomField8"
                        End If
                        If invoice.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", invoice.CustomField9)
                            Sql2 = Sql2 & ",CustomField9"
                            Sql3 = Sql3 & ",@CustomField9"
                        End If
                        If invoice.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", invoice.CustomField10)
                            Sql2 = Sql2 & ",CustomField10"
                            Sql3 = Sql3 & ",@CustomField10"
                        End If
                        If invoice.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", invoice.CustomField11)
                            Sql2 = Sql2 & ",CustomField11"
                            Sql3 = Sql3 & ",@CustomField11"
                        End If
                        If invoice.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", invoice.CustomField12)
                            Sql2 = Sql2 & ",CustomField12"
                            Sql3 = Sql3 & ",@CustomField12"
                        End If
                        If invoice.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", invoice.CustomField13)
                            Sql2 = Sql2 & ",CustomField13"
                            Sql3 = Sql3 & ",@CustomField13"
                        End If
                        If invoice.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", invoice.CustomField14)
                            Sql2 = Sql2 & ",CustomField14"
                            Sql3 = Sql3 & ",@CustomField14"
                        End If
                        If invoice.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", invoice.CustomField15)
                            Sql2 = Sql2 & ",CustomField15"
                            Sql3 = Sql3 & ",@CustomField15"
                        End If
                        ' Unlike the update, the insert writes no LSData column.
                        If invoice.UserData <> "" Then
                            ' UserData is the last column of the insert. With only TxnID and
                            ' UserData set, the statement is "INSERT INTO invoice ( TxnID,UserData
                            ' ) VALUES ( @TxnID,@UserData )".
                            .Parameters.AddWithValue("@UserData", invoice.UserData)
                            Sql2 = Sql2 & ",UserData"
                            Sql3 = Sql3 & ",@UserData"
                        End If

                        ' Example: with only TxnID, TxnDate and Memo set, this gives "INSERT
                        ' INTO invoice ( TxnID,TxnDate,[Memo] ) VALUES (
                        ' @TxnID,@TxnDate,@FooMemo )", with three parameters added in that
                        ' same order.
                        Sql1 = Sql1 & Sql2 & " ) VALUES ( " & Sql3 & " )"


                        ' Connection and command text are set after every parameter has been
                        ' added, and the statement runs only after the With block closes.
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        ' By now Sql1 holds the complete INSERT built from Sql2 and Sql3.
                        .CommandText = Sql1
                    End With
                    ' Runs only after every value has converted, so a conversion failure
                    ' inserts nothing.
                    commandAccess.ExecuteNonQuery()
                    ' Disposed after a successful insert. A failure is disposed in the Catch.
                    commandAccess.Dispose()
                    ' Counted only after the insert returns without error.
                    GlobalVariable.gRowsAdded = GlobalVariable.gRowsAdded + 1
                End If
            Catch ex As Exception
                ' Reached for conversion errors as well as database errors. If TxnID is
                ' Nothing, & treats it as an empty string, so the message still builds.
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                ' The log line names the failing invoice by TxnID. The NewError record below
                ' carries the same message but an empty id.
                glog.LogEntry(gError, "Error Populating Access db. TxnID:" & invoice.TxnID & ". " & ex.Message, gMyName, False)
                ' Recorded under TableNameQB and the label "Populating Access", so header and
                ' child failures of this method share one label.
                NewError(TableNameQB, "Populating Access", ex.Message, "", Nothing)
            End Try
        Next

        ' Child tables are written in three passes over the whole list, after every invoice
        ' header: linked transactions, then lines, then line groups. A cancel during a later
        ' pass leaves the headers and the earlier passes already written.
        If gSupportSubTablesPopulate Then
            ' This pass covers every invoice in the list, including any whose header write failed
            ' above; nothing here checks that the header row exists.
            For Each invoice In _invoiceList
                ' In Visual Basic, locals declared inside a loop body keep their value between
                ' iterations. iLine is therefore reset explicitly before each invoice's rows.
                Dim iLine As Long
                ' Like iLine, TotalCount keeps its value between iterations, but it is always
                ' assigned before RecordEvent reads it.
                Dim TotalCount As Long
                ' Only invoices that carry linked transactions get new rows. An invoice with an
                ' empty list has whatever linkedtxnret rows it already had deleted by the call
                ' in the Else below, and nothing is inserted.
                If invoice.linkedTxnList.Count > 0 Then
                    ' One Try covers the delete and every insert for this invoice's linked
                    ' transactions.
                    Try
                        ' Cancel is checked once per invoice that has rows to write, not once
                        ' per row.
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            ' Returning here leaves linked rows for earlier invoices of this pass
                            ' written. The line and group passes do not run.
                            Exit Sub
                        End If
                        ' Called before any insert for this TxnID, so the rows inserted below
                        ' are the full list from this run. The call and the inserts are
                        ' separate statements. An exception in the loop leaves this call's
                        ' effect, and the rows inserted before the failure, in place.
                        DeleteChildRecordFromDB("linkedtxnret", invoice.TxnID)
                        ' Raised once per invoice that has linked transactions. The row counts
                        ' follow through RecordEvent.
                        RaiseEvent StatusEvent("Sending to database: LinkedTxn")
                        ' Reset here so the first row of each invoice reports 1.
                        iLine = 0
                        ' Captured once before the loop; the list is not changed inside it.
                        TotalCount = invoice.linkedTxnList.Count
                        ' Rows are inserted in list order, one statement each.
                        For Each linkedtxn In invoice.linkedTxnList
                            iLine = iLine + 1
                            ' Progress here is per invoice. An invoice with 3 linked
                            ' transactions reports 1 of 3, 2 of 3, then 3 of 3, and the next
                            ' invoice starts again at 1.
                            RaiseEvent RecordEvent(iLine, TotalCount)
                            ' Sql2 and Sql3 are shared with the header insert and the other
                            ' passes, so both are cleared for every row.
                            Sql2 = ""
                            Sql3 = ""
                            ' Sql1 gets a new prefix for every linked transaction row.
                            Sql1 = "INSERT INTO linkedtxnret ( "
                            ' Each row gets its own command. The Catch below disposes the last one
                            ' created if an insert fails.
                            commandAccess = New OleDbCommand()
                            With commandAccess
                                .Parameters.Clear()
                                ' TxnID must be present for the column list to start without a
                                ' comma. An empty one makes the database reject this row and ends
                                ' the invoice's linked rows in the Catch.
                                If linkedtxn.TxnID <> "" Then
                                    .Parameters.AddWithValue("@TxnID", linkedtxn.TxnID)
                                    Sql2 = Sql2 & "TxnID"
                                    Sql3 = Sql3 & "@TxnID"
                                End If
                                If linkedtxn.TxnType <> "" Then
                                    ' TxnType is stored as text, as given.
                                    .Parameters.AddWithValue("@TxnType", linkedtxn.TxnType)
                                    Sql2 = Sql2 & ",TxnType"
                                    Sql3 = Sql3 & ",@TxnType"
                                End If
                                If linkedtxn.TxnDate <> "" Then
                                    ' The linked date is converted with the current culture, like
                                    ' the header dates.
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(linkedtxn.TxnDate))
                                    Sql2 = Sql2 & ",TxnDate"
                                    Sql3 = Sql3 & ",@TxnDate"
                                End If
                                If linkedtxn.RefNumber <> "" Then
                                    ' RefNumber is text here as well.
                                    .Parameters.AddWithValue("@RefNumber", linkedtxn.RefNumber)
                                    Sql2 = Sql2 & ",RefNumber"
                                    Sql3 = Sql3 & ",@RefNumber"
                                End If
                                If linkedtxn.LinkType <> "" Then
                                    ' LinkType is stored as given.
                                    .Parameters.AddWithValue("@LinkType", linkedtxn.LinkType)
                                    Sql2 = Sql2 & ",LinkType"
                                    Sql3 = Sql3 & ",@LinkType"
                                End If
                                If linkedtxn.Amount <> "" Then
                                    ' The amount is parsed with the invariant culture, so "-25.00"
                                    ' inserts -25.00.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(linkedtxn.Amount, Globalization.CultureInfo.InvariantCulture))
                                    Sql2 = Sql2 & ",Amount"
                                    Sql3 = Sql3 & ",@Amount"
                                End If
                                If linkedtxn.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY comes from the linked transaction object
                                    ' itself; this loop never sets it.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", linkedtxn.PARENT_IDKEY)
                                    Sql2 = Sql2 & ",PARENT_IDKEY"
                                    Sql3 = Sql3 & ",@PARENT_IDKEY"
                                End If
                                ''====SEQUENCE NUMBER
                                If linkedtxn.SeqNum <> -1 Then
                                    ' -1 marks an absent sequence number, and the column is
                                    ' then left out. The value is sent as text, leaving Access
                                    ' to convert it to the column's type.
                                    .Parameters.AddWithValue("@SeqNum", linkedtxn.SeqNum.ToString())
                                    ' Example: SeqNum 0 is written as "0". Only -1 leaves the
                                    ' column out.
                                    Sql2 = Sql2 & ",SeqNum"
                                    Sql3 = Sql3 & ",@SeqNum"
                                End If

                                ' Same composition as the header insert: columns and
                                ' placeholders were built in the same order as the parameters.
                                Sql1 = Sql1 & Sql2 & " ) VALUES ( " & Sql3 & " )"
                                ' Connection, command type and text are set last, after all
                                ' parameters.
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = Sql1
                            End With
                            ' One row per statement, with no transaction, so rows inserted before
                            ' a failure remain.
                            commandAccess.ExecuteNonQuery()
                            ' Disposed after each row before the next command is created.
                            commandAccess.Dispose()
                        Next
                    Catch ex As Exception
                        ' One Catch covers this invoice's whole list. The first failing row
                        ' stops the remaining rows of this invoice only, and the pass
                        ' continues with the next invoice.
                        If commandAccess IsNot Nothing Then commandAccess.Dispose()
                        ' Logged with the invoice's TxnID, not the linked transaction's own id.
                        glog.LogEntry(gError, "Error Populating Access db. TxnID:" & invoice.TxnID & ". " & ex.Message, gMyName, False)
                        ' Recorded with an empty id, like the header errors.
                        NewError(TableNameQB, "Populating Access", ex.Message, "", Nothing)
                    End Try
                Else
                    ' Old linked rows are removed even when this run has none. This call sits
                    ' outside any Try, so an exception from it is not caught in this method and
                    ' ends AccessPopulate.
                    DeleteChildRecordFromDB("linkedtxnret", invoice.TxnID)
                End If
            Next
            ' The second pass starts only after the linked transaction pass has finished for every
            ' invoice.
            For Each invoice In _invoiceList
                Dim iLine As Long
                Dim TotalCount As Long
                ' An invoice whose plain line list is empty gets only the delete here, even if
                ' it has line groups. The lines inside its groups are written in the group pass
                ' below.
                If invoice.invoiceLineRetList.Count > 0 Then
                    ' The delete and all plain line inserts of one invoice share this Try.
                    Try
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            ' A cancel here leaves headers, linked rows and earlier invoices'
                            ' lines written. The group pass does not run.
                            Exit Sub
                        End If
                        ' Same rule as for linked transactions: called before the inserts,
                        ' with no transaction around the call and the inserts.
                        DeleteChildRecordFromDB("invoicelineret", invoice.TxnID)
                        ' Raised once per invoice with plain lines.
                        RaiseEvent StatusEvent("Sending to database: InvoiceLineRet")
                        ' The line counter restarts at 0 for each invoice.
                        iLine = 0
                        ' Example: an invoice with 4 plain lines reports 1 of 4 through 4 of 4.
                        TotalCount = invoice.invoiceLineRetList.Count
                        ' Lines are inserted in the list's order.
                        For Each invoicelineRet In invoice.invoiceLineRetList
                            iLine = iLine + 1
                            RaiseEvent RecordEvent(iLine, TotalCount)
                            ' Column and placeholder lists are cleared for each line.
                            Sql2 = ""
                            Sql3 = ""
                            ' Sql1 is reset to the invoicelineret insert prefix.
                            Sql1 = "INSERT INTO invoicelineret ( "
                            commandAccess = New OleDbCommand()
                            With commandAccess
                                .Parameters.Clear()
                                ' An empty TxnLineID leaves the column list starting with a comma,
                                ' which the database rejects, so this line and every later line of
                                ' the invoice are skipped.
                                If invoicelineRet.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", invoicelineRet.TxnLineID)
                                    Sql2 = Sql2 & "TxnLineID"
                                    Sql3 = Sql3 & "@TxnLineID"
                                End If
                                If invoicelineRet.ItemRef_ListID <> "" Then
                                    ' Item reference halves are written independently, as in the
                                    ' header.
                                    .Parameters.AddWithValue("@ItemRef_ListID", invoicelineRet.ItemRef_ListID)
                                    Sql2 = Sql2 & ",ItemRef_ListID"
                                    Sql3 = Sql3 & ",@ItemRef_ListID"
                                End If
                                If invoicelineRet.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", invoicelineRet.ItemRef_FullName)
                                    Sql2 = Sql2 & ",ItemRef_FullName"
                                    Sql3 = Sql3 & ",@ItemRef_FullName"
                                End If
                                If invoicelineRet.Desc <> "" Then
                                    ' Desc is bracketed because it is an SQL keyword, the
                                    ' descending sort order. As with Memo, the parameter name
                                    ' does not affect binding.
                                    .Parameters.AddWithValue("@FooDesc", invoicelineRet.Desc)
                                    ' Desc is bracketed only in the column list.
                                    Sql2 = Sql2 & ",[Desc]"
                                    Sql3 = Sql3 & ",@FooDesc"
                                End If
                                If invoicelineRet.Quantity <> "" Then
                                    ' The invariant culture is used here, while the request
                                    ' builders in InvoiceLineRet use Decimal.Parse with the
                                    ' current culture; here "2.5" reads as 2.5 on any machine.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(invoicelineRet.Quantity, Globalization.CultureInfo.InvariantCulture))
                                    Sql2 = Sql2 & ",Quantity"
                                    Sql3 = Sql3 & ",@Quantity"
                                End If
                                If invoicelineRet.UnitOfMeasure <> "" Then
                                    ' UnitOfMeasure is stored as text.
                                    .Parameters.AddWithValue("@UnitOfMeasure", invoicelineRet.UnitOfMeasure)
                                    Sql2 = Sql2 & ",UnitOfMeasure"
                                    Sql3 = Sql3 & ",@UnitOfMeasure"
                                End If
                                If invoicelineRet.OverrideUOMSetRef_ListID <> "" Then
                                    ' Override unit-of-measure set reference halves are optional
                                    ' and independent.
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", invoicelineRet.OverrideUOMSetRef_ListID)
                                    Sql2 = Sql2 & ",OverrideUOMSetRef_ListID"
                                    Sql3 = Sql3 & ",@OverrideUOMSetRef_ListID"
                                End If
                                If invoicelineRet.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", invoicelineRet.OverrideUOMSetRef_FullName)
                                    Sql2 = Sql2 & ",OverrideUOMSetRef_FullName"
                                    Sql3 = Sql3 & ",@OverrideUOMSetRef_FullName"
                                End If
                                If invoicelineRet.Rate <> "" Then
                                    ' Rate and RatePercent are both inserted when both are
                                    ' present.
                                    .Parameters.AddWithValue("@Rate", Convert.ToDecimal(invoicelineRet.Rate, Globalization.CultureInfo.InvariantCulture))
                                    Sql2 = Sql2 & ",Rate"
                                    Sql3 = Sql3 & ",@Rate"
                                End If
                                If invoicelineRet.RatePercent <> "" Then
                                    .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(invoicelineRet.RatePercent, Globalization.CultureInfo.InvariantCulture))
                                    Sql2 = Sql2 & ",RatePercent"
                                    Sql3 = Sql3 & ",@RatePercent"
                                End If
                                If invoicelineRet.ClassRef_ListID <> "" Then
                                    ' Class reference halves are optional and independent.
                                    .Parameters.AddWithValue("@ClassRef_ListID", invoicelineRet.ClassRef_ListID)
                                    Sql2 = Sql2 & ",ClassRef_ListID"
                                    Sql3 = Sql3 & ",@ClassRef_ListID"
                                End If
                                If invoicelineRet.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", invoicelineRet.ClassRef_FullName)
                                    Sql2 = Sql2 & ",ClassRef_FullName"
                                    Sql3 = Sql3 & ",@ClassRef_FullName"
                                End If
                                If invoicelineRet.Amount <> "" Then
                                    ' Amount and TaxAmount are parsed with invariant rules.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(invoicelineRet.Amount, Globalization.CultureInfo.InvariantCulture))
                                    Sql2 = Sql2 & ",Amount"
                                    Sql3 = Sql3 & ",@Amount"
                                End If
                                If invoicelineRet.TaxAmount <> "" Then
                                    .Parameters.AddWithValue("@TaxAmount", Convert.ToDecimal(invoicelineRet.TaxAmount, Globalization.CultureInfo.InvariantCulture))
                                    Sql2 = Sql2 & ",TaxAmount"
                                    Sql3 = Sql3 & ",@TaxAmount"
                                End If
                                If invoicelineRet.InvSiteRef_ListID <> "" Then
                                    ' Site and location columns are written whenever present,
                                    ' without the version and multi-location checks the request
                                    ' builders apply.
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", invoicelineRet.InvSiteRef_ListID)
                                    Sql2 = Sql2 & ",InvSiteRef_ListID"
                                    Sql3 = Sql3 & ",@InvSiteRef_ListID"
                                End If
                                If invoicelineRet.InvSiteRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", invoicelineRet.InvSiteRef_FullName)
                                    Sql2 = Sql2 & ",InvSiteRef_FullName"
                                    Sql3 = Sql3 & ",@InvSiteRef_FullName"
                                End If
                                If invoicelineRet.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", invoicelineRet.InvSiteLocRef_ListID)
                                    Sql2 = Sql2 & ",InvSiteLocRef_ListID"
                                    Sql3 = Sql3 & ",@InvSiteLocRef_ListID"
                                End If
                                If invoicelineRet.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", invoicelineRet.InvSiteLocRef_FullName)
                                    Sql2 = Sql2 & ",InvSiteLocRef_FullName"
                                    Sql3 = Sql3 & ",@InvSiteLocRef_FullName"
                                End If
                                If invoicelineRet.SerialNumber <> "" Then
                                    ' SerialNumber and LotNumber are stored as text.
                                    .Parameters.AddWithValue("@SerialNumber", invoicelineRet.SerialNumber)
                                    Sql2 = Sql2 & ",SerialNumber"
                                    Sql3 = Sql3 & ",@SerialNumber"
                                End If
                                If invoicelineRet.LotNumber <> "" Then
                                    .Parameters.AddWithValue("@LotNumber", invoicelineRet.LotNumber)
                                    Sql2 = Sql2 & ",LotNumber"
                                    Sql3 = Sql3 & ",@LotNumber"
                                End If
                                If invoicelineRet.ServiceDate <> "" Then
                                    ' Converted with Convert.ToDateTime and the current culture,
                                    ' while the request builders format this value with
                                    ' QBFormatDate.
                                    .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(invoicelineRet.ServiceDate))
                                    Sql2 = Sql2 & ",ServiceDate"
                                    Sql3 = Sql3 & ",@ServiceDate"
                                End If
                                If invoicelineRet.SalesTaxCodeRef_ListID <> "" Then
                                    ' Sales tax code reference halves are independent.
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", invoicelineRet.SalesTaxCodeRef_ListID)
                                    Sql2 = Sql2 & ",SalesTaxCodeRef_ListID"
                                    Sql3 = Sql3 & ",@SalesTaxCodeRef_ListID"
                                End If
                                If invoicelineRet.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", invoicelineRet.SalesTaxCodeRef_FullName)
                                    Sql2 = Sql2 & ",SalesTaxCodeRef_FullName"
                                    Sql3 = Sql3 & ",@SalesTaxCodeRef_FullName"
                                End If
                                If invoicelineRet.IsTaxable <> "" Then
                                    ' IsTaxable is stored here, though neither request builder in
                                    ' InvoiceLineRet sends it.
                                    .Parameters.AddWithValue("@IsTaxable", Convert.ToBoolean(invoicelineRet.IsTaxable))
                                    Sql2 = Sql2 & ",IsTaxable"
                                    Sql3 = Sql3 & ",@IsTaxable"
                                End If
                                If invoicelineRet.Other1 <> "" Then
                                    ' Other1 and Other2 are free text.
                                    .Parameters.AddWithValue("@Other1", invoicelineRet.Other1)
                                    Sql2 = Sql2 & ",Other1"
                                    Sql3 = Sql3 & ",@Other1"
                                End If
                                If invoicelineRet.Other2 <> "" Then
                                    .Parameters.AddWithValue("@Other2", invoicelineRet.Other2)
                                    Sql2 = Sql2 & ",Other2"
                                    Sql3 = Sql3 & ",@Other2"
                                End If
                                If invoicelineRet.LinkToTxn_TxnID <> "" Then
                                    ' The LinkToTxn pair is stored as two text columns.
                                    .Parameters.AddWithValue("@LinkToTxn_TxnID", invoicelineRet.LinkToTxn_TxnID)
                                    Sql2 = Sql2 & ",LinkToTxn_TxnID"
                                    Sql3 = Sql3 & ",@LinkToTxn_TxnID"
                                End If
                                If invoicelineRet.LinkToTxn_TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@LinkToTxn_TxnLineID", invoicelineRet.LinkToTxn_TxnLineID)
                                    Sql2 = Sql2 & ",LinkToTxn_TxnLineID"
                                    Sql3 = Sql3 & ",@LinkToTxn_TxnLineID"
                                End If
                                If invoicelineRet.CustomField1 <> "" Then
                                    ' Custom fields 1 to 15 are appended in order as text.
                                    .Parameters.AddWithValue("@CustomField1", invoicelineRet.CustomField1)
                                    Sql2 = Sql2 & ",CustomField1"
                                    Sql3 = Sql3 & ",@CustomField1"
                                End If
                                If invoicelineRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", invoicelineRet.CustomField2)
                                    Sql2 = Sql2 & ",CustomField2"
                                    Sql3 = Sql3 & ",@CustomField2"
                                End If
                                If invoicelineRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", invoicelineRet.CustomField3)
                                    Sql2 = Sql2 & ",CustomField3"
                                    Sql3 = Sql3 & ",@CustomField3"
                                End If
                                If invoicelineRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", invoicelineRet.CustomField4)
                                    Sql2 = Sql2 & ",CustomField4"
                                    Sql3 = Sql3 & ",@CustomField4"
                                End If
                                If invoicelineRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", invoicelineRet.CustomField5)
                                    Sql2 = Sql2 & ",CustomField5"
                                    Sql3 = Sql3 & ",@CustomField5"
                                End If
                                If invoicelineRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", invoicelineRet.CustomField6)
                                    Sql2 = Sql2 & ",CustomField6"
                                    Sql3 = Sql3 & ",@CustomField6"
                                End If
                                If invoicelineRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", invoicelineRet.CustomField7)
                                    Sql2 = Sql2 & ",CustomField7"
                                    Sql3 = Sql3 & ",@CustomField7"
                                End If
                                If invoicelineRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", invoicelineRet.CustomField8)
                                    Sql2 = Sql2 & ",CustomField8"
                                    Sql3 = Sql3 & ",@CustomField8"
                                End If
                                If invoicelineRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", invoicelineRet.CustomField9)
                                    Sql2 = Sql2 & ",CustomField9"
                                    Sql3 = Sql3 & ",@CustomField9"
                                End If
                                If invoicelineRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", invoicelineRet.CustomField10)
                                    Sql2 = Sql2 & ",CustomField10"
                                    Sql3 = Sql3 & ",@CustomField10"
                                End If
                                If invoicelineRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", invoicelineRet.CustomField11)
                                    Sql2 = Sql2 & ",CustomField11"
                                    Sql3 = Sql3 & ",@CustomField11"
                                End If
                                If invoicelineRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", invoicelineRet.CustomField12)
                                    Sql2 = Sql2 & ",CustomField12"
                                    Sql3 = Sql3 & ",@CustomField12"
                                End If
                                If invoicelineRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", invoicelineRet.CustomField13)
                                    Sql2 = Sql2 & ",CustomField13"
                                    Sql3 = Sql3 & ",@CustomField13"
                                End If
                                If invoicelineRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", invoicelineRet.CustomField14)
                                    Sql2 = Sql2 & ",CustomField14"
                                    Sql3 = Sql3 & ",@CustomField14"
                                End If
                                If invoicelineRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", invoicelineRet.CustomField15)
                                    Sql2 = Sql2 & ",CustomField15"
                                    Sql3 = Sql3 & ",@CustomField15"
                                End If
                                If invoicelineRet.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY is taken from the line object as stored.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", invoicelineRet.PARENT_IDKEY)
                                    Sql2 = Sql2 & ",PARENT_IDKEY"
                                    Sql3 = Sql3 & ",@PARENT_IDKEY"
                                End If
                                If invoicelineRet.GroupPARENT_IDKEY <> "" Then
                                    ' When GroupPARENT_IDKEY is empty, the insert does not name
                                    ' that column at all.
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", invoicelineRet.GroupPARENT_IDKEY)
                                    Sql2 = Sql2 & ",GroupPARENT_IDKEY"
                                    Sql3 = Sql3 & ",@GroupPARENT_IDKEY"
                                End If
                                ''====SEQUENCE NUMBER
                                If invoicelineRet.SeqNum <> -1 Then
                                    ' Sent as text; -1 leaves the column out.
                                    .Parameters.AddWithValue("@SeqNum", invoicelineRet.SeqNum.ToString())
                                    Sql2 = Sql2 & ",SeqNum"
                                    Sql3 = Sql3 & ",@SeqNum"
                                End If

                                ' Columns and placeholders are joined into the final INSERT text.
                                Sql1 = Sql1 & Sql2 & " ) VALUES ( " & Sql3 & " )"

                                ' Connection, command type and text are assigned after all
                                ' parameters.
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = Sql1
                            End With
                            ' Runs once per line, with no transaction grouping the lines.
                            commandAccess.ExecuteNonQuery()
                            ' Disposed before the next line's command is created.
                            commandAccess.Dispose()
                        Next
                    Catch ex As Exception
                        ' A failure stops this invoice's remaining lines only. The pass
                        ' continues with the next invoice.
                        If commandAccess IsNot Nothing Then commandAccess.Dispose()
                        ' Logged with the invoice's TxnID.
                        glog.LogEntry(gError, "Error Populating Access db. TxnID:" & invoice.TxnID & ". " & ex.Message, gMyName, False)
                        ' Recorded with an empty id.
                        NewError(TableNameQB, "Populating Access", ex.Message, "", Nothing)
                    End Try
                Else
                    ' Plain lines are removed when the invoice has none in this run. As in the
                    ' linked pass, an exception from this call is not caught in this method.
                    DeleteChildRecordFromDB("invoicelineret", invoice.TxnID)
                End If
            Next
            ' The third pass writes the line groups, and each group's own lines inside it.
            For Each invoice In _invoiceList
                Dim iLine As Long
                Dim TotalCount As Long
                ' Only invoices with line groups get new group rows in this pass. An invoice
                ' without groups has whatever invoicelinegroupret rows it already had deleted.
                If invoice.invoiceLineGroupRetList.Count > 0 Then
                    ' One Try covers the invoice's group delete, every group row and every line
                    ' inside those groups.
                    Try
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            ' A cancel here leaves all earlier passes and earlier invoices' groups
                            ' in place.
                            Exit Sub
                        End If
                        ' Called once per invoice, before its group rows are inserted.
                        DeleteChildRecordFromDB("invoicelinegroupret", invoice.TxnID)
                        ' Raised once per invoice with groups. Progress counts groups, not their
                        ' lines.
                        RaiseEvent StatusEvent("Sending to database: InvoiceLineGroupRet")
                        ' The group counter restarts for each invoice.
                        iLine = 0
                        TotalCount = invoice.invoiceLineGroupRetList.Count
                        ' Groups are inserted in list order, and each group's lines follow its
                        ' row.
                        For Each invoicelinegroupRet In invoice.invoiceLineGroupRetList
                            iLine = iLine + 1
                            RaiseEvent RecordEvent(iLine, TotalCount)
                            ' The lists are cleared before each group row.
                            Sql2 = ""
                            Sql3 = ""
                            ' Sql1 is reset to the invoicelinegroupret insert prefix.
                            Sql1 = "INSERT INTO invoicelinegroupret ( "
                            commandAccess = New OleDbCommand()
                            With commandAccess
                                .Parameters.Clear()
                                ' The group's TxnLineID is also the key passed to the line delete
                                ' below. An empty value makes the column list start with a comma.
                                If invoicelinegroupRet.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", invoicelinegroupRet.TxnLineID)
                                    Sql2 = Sql2 & "TxnLineID"
                                    Sql3 = Sql3 & "@TxnLineID"
                                End If
                                If invoicelinegroupRet.ItemGroupRef_ListID <> "" Then
                                    ' Item group reference halves are optional and independent.
                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", invoicelinegroupRet.ItemGroupRef_ListID)
                                    Sql2 = Sql2 & ",ItemGroupRef_ListID"
                                    Sql3 = Sql3 & ",@ItemGroupRef_ListID"
                                End If
                                If invoicelinegroupRet.ItemGroupRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", invoicelinegroupRet.ItemGroupRef_FullName)
                                    Sql2 = Sql2 & ",ItemGroupRef_FullName"
                                    Sql3 = Sql3 & ",@ItemGroupRef_FullName"
                                End If
                                If invoicelinegroupRet.Desc <> "" Then
                                    ' Desc is bracketed as in the line tables.
                                    .Parameters.AddWithValue("@FooDesc", invoicelinegroupRet.Desc)
                                    Sql2 = Sql2 & ",[Desc]"
                                    Sql3 = Sql3 & ",@FooDesc"
                                End If
                                If invoicelinegroupRet.Quantity <> "" Then
                                    ' The group quantity is parsed with the invariant culture.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(invoicelinegroupRet.Quantity, Globalization.CultureInfo.InvariantCulture))
                                    Sql2 = Sql2 & ",Quantity"
                                    Sql3 = Sql3 & ",@Quantity"
                                End If
                                If invoicelinegroupRet.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", invoicelinegroupRet.UnitOfMeasure)
                                    Sql2 = Sql2 & ",UnitOfMeasure"
                                    Sql3 = Sql3 & ",@UnitOfMeasure"
                                End If
                                If invoicelinegroupRet.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", invoicelinegroupRet.OverrideUOMSetRef_ListID)
                                    Sql2 = Sql2 & ",OverrideUOMSetRef_ListID"
                                    Sql3 = Sql3 & ",@OverrideUOMSetRef_ListID"
                                End If
                                If invoicelinegroupRet.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", invoicelinegroupRet.OverrideUOMSetRef_FullName)
                                    Sql2 = Sql2 & ",OverrideUOMSetRef_FullName"
                                    Sql3 = Sql3 & ",@OverrideUOMSetRef_FullName"
                                End If
                                If invoicelinegroupRet.IsPrintItemsInGroup <> "" Then
                                    ' Converted with Convert.ToBoolean, so only "True" or "False"
                                    ' text passes.
                                    .Parameters.AddWithValue("@IsPrintItemsInGroup", Convert.ToBoolean(invoicelinegroupRet.IsPrintItemsInGroup))
                                    Sql2 = Sql2 & ",IsPrintItemsInGroup"
                                    Sql3 = Sql3 & ",@IsPrintItemsInGroup"
                                End If
                                If invoicelinegroupRet.TotalAmount <> "" Then
                                    ' TotalAmount is parsed with invariant rules.
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(invoicelinegroupRet.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                                    Sql2 = Sql2 & ",TotalAmount"
                                    Sql3 = Sql3 & ",@TotalAmount"
                                End If
                                If invoicelinegroupRet.CustomField1 <> "" Then
                                    ' Group custom fields are stored as text in order 1 to 15.
                                    .Parameters.AddWithValue("@CustomField1", invoicelinegroupRet.CustomField1)
                                    Sql2 = Sql2 & ",CustomField1"
                                    Sql3 = Sql3 & ",@CustomField1"
                                End If
                                If invoicelinegroupRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", invoicelinegroupRet.CustomField2)
                                    Sql2 = Sql2 & ",CustomField2"
                                    Sql3 = Sql3 & ",@CustomField2"
                                End If
                                If invoicelinegroupRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", invoicelinegroupRet.CustomField3)
                                    Sql2 = Sql2 & ",CustomField3"
                                    Sql3 = Sql3 & ",@CustomField3"
                                End If
                                If invoicelinegroupRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", invoicelinegroupRet.CustomField4)
                                    Sql2 = Sql2 & ",CustomField4"
                                    Sql3 = Sql3 & ",@CustomField4"
                                End If
                                If invoicelinegroupRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", invoicelinegroupRet.CustomField5)
                                    Sql2 = Sql2 & ",CustomField5"
                                    Sql3 = Sql3 & ",@CustomField5"
                                End If
                                If invoicelinegroupRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", invoicelinegroupRet.CustomField6)
                                    Sql2 = Sql2 & ",CustomField6"
                                    Sql3 = Sql3 & ",@CustomField6"
                                End If
                                If invoicelinegroupRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", invoicelinegroupRet.CustomField7)
                                    Sql2 = Sql2 & ",CustomField7"
                                    Sql3 = Sql3 & ",@CustomField7"
                                End If
                                If invoicelinegroupRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", invoicelinegroupRet.CustomField8)
                                    Sql2 = Sql2 & ",CustomField8"
                                    Sql3 = Sql3 & ",@CustomField8"
                                End If
                                If invoicelinegroupRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", invoicelinegroupRet.CustomField9)
                                    Sql2 = Sql2 & ",CustomField9"
                                    Sql3 = Sql3 & ",@CustomField9"
                                End If
                                If invoicelinegroupRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", invoicelinegroupRet.CustomField10)
                                    Sql2 = Sql2 & ",CustomField10"
                                    Sql3 = Sql3 & ",@CustomField10"
                                End If
                                If invoicelinegroupRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", invoicelinegroupRet.CustomField11)
                                    Sql2 = Sql2 & ",CustomField11"
                                    Sql3 = Sql3 & ",@CustomField11"
                                End If
                                If invoicelinegroupRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", invoicelinegroupRet.CustomField12)
                                    Sql2 = Sql2 & ",CustomField12"
                                    Sql3 = Sql3 & ",@CustomField12"
                                End If
                                If invoicelinegroupRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", invoicelinegroupRet.CustomField13)
                                    Sql2 = Sql2 & ",CustomField13"
                                    Sql3 = Sql3 & ",@CustomField13"
                                End If
                                If invoicelinegroupRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", invoicelinegroupRet.CustomField14)
                                    Sql2 = Sql2 & ",CustomField14"
                                    Sql3 = Sql3 & ",@CustomField14"
                                End If
                                If invoicelinegroupRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", invoicelinegroupRet.CustomField15)
                                    Sql2 = Sql2 & ",CustomField15"
                                    Sql3 = Sql3 & ",@CustomField15"
                                End If
                                If invoicelinegroupRet.PARENT_IDKEY <> "" Then
                                    ' Group rows carry PARENT_IDKEY only; no GroupPARENT_IDKEY
                                    ' column is named for them.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", invoicelinegroupRet.PARENT_IDKEY)
                                    Sql2 = Sql2 & ",PARENT_IDKEY"
                                    Sql3 = Sql3 & ",@PARENT_IDKEY"
                                End If
                                ''====SEQUENCE NUMBER
                                If invoicelinegroupRet.SeqNum <> -1 Then
                                    ' The group SeqNum is sent as text when it is not -1.
                                    .Parameters.AddWithValue("@SeqNum", invoicelinegroupRet.SeqNum.ToString())
                                    Sql2 = Sql2 & ",SeqNum"
                                    Sql3 = Sql3 & ",@SeqNum"
                                End If

                                ' Builds the group row's INSERT text.
                                Sql1 = Sql1 & Sql2 & " ) VALUES ( " & Sql3 & " )"

                                ' Connection and text are set last, as in the other passes.
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = Sql1
                            End With
                            ' The group row is written before any of its lines.
                            commandAccess.ExecuteNonQuery()
                            ' Disposed before the line commands are created.
                            commandAccess.Dispose()
                            ' Called with the group's TxnLineID rather than the invoice's
                            ' TxnID, before the group's own lines are inserted. It runs after
                            ' the group row insert, so if it throws, the group row is already
                            ' in place.
                            DeleteChildRecordFromDB("invoicelineret", invoicelinegroupRet.TxnLineID)
                            ' These lines go to the same invoicelineret table as the plain
                            ' lines of the earlier pass. No progress events are raised for
                            ' them.
                            For Each invoicelineRet In invoicelinegroupRet.invoiceLineRetList
                                ' Sql1, Sql2 and Sql3 are reused for each line, overwriting the
                                ' group row's statement, which has already run.
                                Sql2 = ""
                                Sql3 = ""
                                Sql1 = "INSERT INTO invoicelineret ( "
                                ' Each line inside a group gets its own command.
                                commandAccess = New OleDbCommand()
                                With commandAccess
                                    .Parameters.Clear()
                                    ' An empty TxnLineID on a group line makes this insert fail,
                                    ' and the Catch ends the rest of the invoice's groups.
                                    If invoicelineRet.TxnLineID <> "" Then
                                        .Parameters.AddWithValue("@TxnLineID", invoicelineRet.TxnLineID)
                                        Sql2 = Sql2 & "TxnLineID"
                                        Sql3 = Sql3 & "@TxnLineID"
                                    End If
                                    If invoicelineRet.ItemRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_ListID", invoicelineRet.ItemRef_ListID)
                                        Sql2 = Sql2 & ",ItemRef_ListID"
                                        Sql3 = Sql3 & ",@ItemRef_ListID"
                                    End If
                                    If invoicelineRet.ItemRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", invoicelineRet.ItemRef_FullName)
                                        Sql2 = Sql2 & ",ItemRef_FullName"
                                        Sql3 = Sql3 & ",@ItemRef_FullName"
                                    End If
                                    If invoicelineRet.Desc <> "" Then
                                        ' Desc is bracketed as in the plain line pass.
                                        .Parameters.AddWithValue("@FooDesc", invoicelineRet.Desc)
                                        Sql2 = Sql2 & ",[Desc]"
                                        Sql3 = Sql3 & ",@FooDesc"
                                    End If
                                    If invoicelineRet.Quantity <> "" Then
                                        ' The quantity of a grouped line is parsed with the
                                        ' invariant culture.
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(invoicelineRet.Quantity, Globalization.CultureInfo.InvariantCulture))
                                        Sql2 = Sql2 & ",Quantity"
                                        Sql3 = Sql3 & ",@Quantity"
                                    End If
                                    If invoicelineRet.UnitOfMeasure <> "" Then
                                        .Parameters.AddWithValue("@UnitOfMeasure", invoicelineRet.UnitOfMeasure)
                                        Sql2 = Sql2 & ",UnitOfMeasure"
                                        Sql3 = Sql3 & ",@UnitOfMeasure"
                                    End If
                                    If invoicelineRet.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", invoicelineRet.OverrideUOMSetRef_ListID)
                                        Sql2 = Sql2 & ",OverrideUOMSetRef_ListID"
                                        Sql3 = Sql3 & ",@OverrideUOMSetRef_ListID"
                                    End If
                                    If invoicelineRet.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", invoicelineRet.OverrideUOMSetRef_FullName)
                                        Sql2 = Sql2 & ",OverrideUOMSetRef_FullName"
                                        Sql3 = Sql3 & ",@OverrideUOMSetRef_FullName"
                                    End If
                                    If invoicelineRet.Rate <> "" Then
                                        .Parameters.AddWithValue("@Rate", Convert.ToDecimal(invoicelineRet.Rate, Globalization.CultureInfo.InvariantCulture))
                                        Sql2 = Sql2 & ",Rate"
                                        Sql3 = Sql3 & ",@Rate"
                                    End If
                                    If invoicelineRet.RatePercent <> "" Then
                                        .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(invoicelineRet.RatePercent, Globalization.CultureInfo.InvariantCulture))
                                        Sql2 = Sql2 & ",RatePercent"
                                        Sql3 = Sql3 & ",@RatePercent"
                                    End If
                                    If invoicelineRet.ClassRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", invoicelineRet.ClassRef_ListID)
                                        Sql2 = Sql2 & ",ClassRef_ListID"
                                        Sql3 = Sql3 & ",@ClassRef_ListID"
                                    End If
                                    If invoicelineRet.ClassRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", invoicelineRet.ClassRef_FullName)
                                        Sql2 = Sql2 & ",ClassRef_FullName"
                                        Sql3 = Sql3 & ",@ClassRef_FullName"
                                    End If
                                    If invoicelineRet.Amount <> "" Then
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(invoicelineRet.Amount, Globalization.CultureInfo.InvariantCulture))
                                        Sql2 = Sql2 & ",Amount"
                                        Sql3 = Sql3 & ",@Amount"
                                    End If
                                    If invoicelineRet.TaxAmount <> "" Then
                                        .Parameters.AddWithValue("@TaxAmount", Convert.ToDecimal(invoicelineRet.TaxAmount, Globalization.CultureInfo.InvariantCulture))
                                        Sql2 = Sql2 & ",TaxAmount"
                                        Sql3 = Sql3 & ",@TaxAmount"
                                    End If
                                    If invoicelineRet.InvSiteRef_ListID <> "" Then
                                        ' Site columns are written without any version or
                                        ' preference check.
                                        .Parameters.AddWithValue("@InvSiteRef_ListID", invoicelineRet.InvSiteRef_ListID)
                                        Sql2 = Sql2 & ",InvSiteRef_ListID"
                                        Sql3 = Sql3 & ",@InvSiteRef_ListID"
                                    End If
                                    If invoicelineRet.InvSiteRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_FullName", invoicelineRet.InvSiteRef_FullName)
                                        Sql2 = Sql2 & ",InvSiteRef_FullName"
                                        Sql3 = Sql3 & ",@InvSiteRef_FullName"
                                    End If
                                    If invoicelineRet.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", invoicelineRet.InvSiteLocRef_ListID)
                                        Sql2 = Sql2 & ",InvSiteLocRef_ListID"
                                        Sql3 = Sql3 & ",@InvSiteLocRef_ListID"
                                    End If
                                    If invoicelineRet.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", invoicelineRet.InvSiteLocRef_FullName)
                                        Sql2 = Sql2 & ",InvSiteLocRef_FullName"
                                        Sql3 = Sql3 & ",@InvSiteLocRef_FullName"
                                    End If
                                    If invoicelineRet.SerialNumber <> "" Then
                                        .Parameters.AddWithValue("@SerialNumber", invoicelineRet.SerialNumber)
                                        Sql2 = Sql2 & ",SerialNumber"
                                        Sql3 = Sql3 & ",@SerialNumber"
                                    End If
                                    If invoicelineRet.LotNumber <> "" Then
                                        .Parameters.AddWithValue("@LotNumber", invoicelineRet.LotNumber)
                                        Sql2 = Sql2 & ",LotNumber"
                                        Sql3 = Sql3 & ",@LotNumber"
                                    End If
                                    If invoicelineRet.ServiceDate <> "" Then
                                        ' ServiceDate is converted with the current culture.
                                        .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(invoicelineRet.ServiceDate))
                                        Sql2 = Sql2 & ",ServiceDate"
                                        Sql3 = Sql3 & ",@ServiceDate"
                                    End If
                                    If invoicelineRet.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", invoicelineRet.SalesTaxCodeRef_ListID)
                                        Sql2 = Sql2 & ",SalesTaxCodeRef_ListID"
                                        Sql3 = Sql3 & ",@SalesTaxCodeRef_ListID"
                                    End If
                                    If invoicelineRet.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", invoicelineRet.SalesTaxCodeRef_FullName)
                                        Sql2 = Sql2 & ",SalesTaxCodeRef_FullName"
                                        Sql3 = Sql3 & ",@SalesTaxCodeRef_FullName"
                                    End If
                                    If invoicelineRet.IsTaxable <> "" Then
                                        ' IsTaxable converts with Convert.ToBoolean.
                                        .Parameters.AddWithValue("@IsTaxable", Convert.ToBoolean(invoicelineRet.IsTaxable))
                                        Sql2 = Sql2 & ",IsTaxable"
                                        Sql3 = Sql3 & ",@IsTaxable"
                                    End If
                                    If invoicelineRet.Other1 <> "" Then
                                        .Parameters.AddWithValue("@Other1", invoicelineRet.Other1)
                                        Sql2 = Sql2 & ",Other1"
                                        Sql3 = Sql3 & ",@Other1"
                                    End If
                                    If invoicelineRet.Other2 <> "" Then
                                        .Parameters.AddWithValue("@Other2", invoicelineRet.Other2)
                                        Sql2 = Sql2 & ",Other2"
                                        Sql3 = Sql3 & ",@Other2"
                                    End If
                                    If invoicelineRet.LinkToTxn_TxnID <> "" Then
                                        .Parameters.AddWithValue("@LinkToTxn_TxnID", invoicelineRet.LinkToTxn_TxnID)
                                        Sql2 = Sql2 & ",LinkToTxn_TxnID"
                                        Sql3 = Sql3 & ",@LinkToTxn_TxnID"
                                    End If
                                    If invoicelineRet.LinkToTxn_TxnLineID <> "" Then
                                        .Parameters.AddWithValue("@LinkToTxn_TxnLineID", invoicelineRet.LinkToTxn_TxnLineID)
                                        Sql2 = Sql2 & ",LinkToTxn_TxnLineID"
                                        Sql3 = Sql3 & ",@LinkToTxn_TxnLineID"
                                    End If
                                    If invoicelineRet.CustomField1 <> "" Then
                                        .Parameters.AddWithValue("@CustomField1", invoicelineRet.CustomField1)
                                        Sql2 = Sql2 & ",CustomField1"
                                        Sql3 = Sql3 & ",@CustomField1"
                                    End If
                                    If invoicelineRet.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@CustomField2", invoicelineRet.CustomField2)
                                        Sql2 = Sql2 & ",CustomField2"
                                        Sql3 = Sql3 & ",@CustomField2"
                                    End If
                                    If invoicelineRet.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@CustomField3", invoicelineRet.CustomField3)
                                        Sql2 = Sql2 & ",CustomField3"
                                        Sql3 = Sql3 & ",@CustomField3"
                                    End If
                                    If invoicelineRet.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@CustomField4", invoicelineRet.CustomField4)
                                        Sql2 = Sql2 & ",CustomField4"
                                        Sql3 = Sql3 & ",@CustomField4"
                                    End If
                                    If invoicelineRet.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@CustomField5", invoicelineRet.CustomField5)
                                        Sql2 = Sql2 & ",CustomField5"
                                        Sql3 = Sql3 & ",@CustomField5"
                                    End If
                                    If invoicelineRet.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@CustomField6", invoicelineRet.CustomField6)
                                        Sql2 = Sql2 & ",CustomField6"
                                        Sql3 = Sql3 & ",@CustomField6"
                                    End If
                                    If invoicelineRet.CustomField7 <> "" Then
                                        .Parameters.AddWithValue("@CustomField7", invoicelineRet.CustomField7)
                                        Sql2 = Sql2 & ",CustomField7"
                                        Sql3 = Sql3 & ",@CustomField7"
                                    End If
                                    If invoicelineRet.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@CustomField8", invoicelineRet.CustomField8)
                                        Sql2 = Sql2 & ",CustomField8"
                                        Sql3 = Sql3 & ",@CustomField8"
                                    End If
                                    If invoicelineRet.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@CustomField9", invoicelineRet.CustomField9)
                                        Sql2 = Sql2 & ",CustomField9"
                                        Sql3 = Sql3 & ",@CustomField9"
                                    End If
                                    If invoicelineRet.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@CustomField10", invoicelineRet.CustomField10)
                                        Sql2 = Sql2 & ",CustomField10"
                                        Sql3 = Sql3 & ",@CustomField10"
                                    End If
                                    If invoicelineRet.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@CustomField11", invoicelineRet.CustomField11)
                                        Sql2 = Sql2 & ",CustomField11"
                                        Sql3 = Sql3 & ",@CustomField11"
                                    End If
                                    If invoicelineRet.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@CustomField12", invoicelineRet.CustomField12)
                                        Sql2 = Sql2 & ",CustomField12"
                                        Sql3 = Sql3 & ",@CustomField12"
                                    End If
                                    If invoicelineRet.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@CustomField13", invoicelineRet.CustomField13)
                                        Sql2 = Sql2 & ",CustomField13"
                                        Sql3 = Sql3 & ",@CustomField13"
                                    End If
                                    If invoicelineRet.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@CustomField14", invoicelineRet.CustomField14)
                                        Sql2 = Sql2 & ",CustomField14"
                                        Sql3 = Sql3 & ",@CustomField14"
                                    End If
                                    If invoicelineRet.CustomField15 <> "" Then
                                        .Parameters.AddWithValue("@CustomField15", invoicelineRet.CustomField15)
                                        Sql2 = Sql2 & ",CustomField15"
                                        Sql3 = Sql3 & ",@CustomField15"
                                    End If
                                    If invoicelineRet.PARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", invoicelineRet.PARENT_IDKEY)
                                        Sql2 = Sql2 & ",PARENT_IDKEY"
                                        Sql3 = Sql3 & ",@PARENT_IDKEY"
                                    End If
                                    If invoicelineRet.GroupPARENT_IDKEY <> "" Then
                                        ' GroupPARENT_IDKEY is written from the line object as
                                        ' stored; this loop does not copy the group's TxnLineID
                                        ' into it.
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", invoicelineRet.GroupPARENT_IDKEY)
                                        Sql2 = Sql2 & ",GroupPARENT_IDKEY"
                                        Sql3 = Sql3 & ",@GroupPARENT_IDKEY"
                                    End If
                                    ''====SEQUENCE NUMBER
                                    If invoicelineRet.SeqNum <> -1 Then
                                        ' The SeqNum of a grouped line is sent as text when it is
                                        ' not -1.
                                        .Parameters.AddWithValue("@SeqNum", invoicelineRet.SeqNum.ToString())
                                        Sql2 = Sql2 & ",SeqNum"
                                        Sql3 = Sql3 & ",@SeqNum"
                                    End If

                                    ' Builds the grouped line's INSERT text.
                                    Sql1 = Sql1 & Sql2 & " ) VALUES ( " & Sql3 & " )"

                                    ' Connection and text are assigned after the parameters.
                                    .Connection = oConnAccess
                                    .CommandType = CommandType.Text
                                    .CommandText = Sql1
                                End With
                                ' Grouped lines are inserted one statement at a time, with no
                                ' transaction.
                                commandAccess.ExecuteNonQuery()
                                ' Disposed before the next line or group.
                                commandAccess.Dispose()
                            Next
                        Next
                    Catch ex As Exception
                        ' A failure inside a group stops the rest of this invoice's groups and
                        ' their lines. Groups and lines written before it stay in place.
                        If commandAccess IsNot Nothing Then commandAccess.Dispose()
                        ' Logged with the invoice's TxnID, not the failing group's or line's id.
                        glog.LogEntry(gError, "Error Populating Access db. TxnID:" & invoice.TxnID & ". " & ex.Message, gMyName, False)
                        ' Recorded with an empty id.
                        NewError(TableNameQB, "Populating Access", ex.Message, "", Nothing)
                    End Try
                Else
                    ' Groups are removed when the invoice has none in this run. This call is
                    ' outside any Try, so an exception from it ends AccessPopulate.
                    DeleteChildRecordFromDB("invoicelinegroupret", invoice.TxnID)
                End If
            Next
        End If
    End Sub
End Class
