Imports System.Data.SqlClient

Partial Public Class Invoices

#Region "Parse Methods"


    ''' <summary>
    ''' Writes each invoice in _invoiceList to the invoice table: it updates when a row with the
    ''' same TxnID exists and inserts otherwise. When sub-tables are enabled, it then replaces each
    ''' invoice's linked transactions, lines and line groups. All statements run on oConnSQL, which
    ''' must already be open, and commandSQL is a shared field reassigned for every statement.
    ''' Values always travel as parameters; only column names fixed in this code are placed in the
    ''' SQL text. An empty list writes nothing and raises no events.
    ''' </summary>
    Private Sub SQLServerPopulate(ByVal _invoiceList As List(Of Invoice))
        ' mySQL holds the statement being built and is reused by every pass below: the existence
        ' check, the invoice UPDATE or INSERT, and each child INSERT. Each use assigns its own
        ' prefix before appending, so no text from one statement carries into the next.
        Dim mySQL As String = ""
        Dim insertSQL As String = ""
        ' columnnamesSQL and valuesSQL are built in step for every INSERT in this method. Each
        ' included field appends its column name to the first and its matching @name to the
        ' second, so both lists keep the same count and order. For a row with TxnID and Memo they
        ' read "TxnID,Memo" and "@TxnID,@Memo".
        Dim columnnamesSQL As String = ""
        ' valuesSQL holds parameter placeholders, not values. The values themselves exist only in
        ' the command's Parameters collection, so the SQL text never contains record data.
        Dim valuesSQL As String = ""


        ' count is declared As Object and starts at 0, and it keeps its value from one record to
        ' the next. When the existence check below is skipped, count holds whatever the last check
        ' returned. That is 0 if no check has run in this call, so such a record always goes to
        ' the INSERT branch.
        Dim count As Object = 0
        Dim record As Integer

        ' Entries are processed in list order. When the existence check runs, two entries sharing
        ' a TxnID end as one row: the first inserts or updates it, and the second updates it with
        ' its own non-empty fields laid over the first.
        For Each _rec As Invoice In _invoiceList
            Try
                ' Cancel is checked once per invoice, before its row is written, so a record
                ' already started is finished. Exit Sub here also skips every sub-table pass, so
                ' invoices already written keep their previous child rows.
                If gCancel = True Then
                    RaiseEvent CancelEvent() : Exit Sub
                End If
                ' gRecordSent advances before any database work, so the progress shown also counts
                ' records that later fail in the Catch.
                gRecordSent += 1
                ' mySQL is cleared at the start of each record; both branches below start it again
                ' with their own statement prefix.
                mySQL = ""
                ' String.Format with no placeholders returns its text unchanged, so every invoice
                ' reports the same status message. Per-record progress travels only in
                ' RecordEvent.
                RaiseEvent StatusEvent(String.Format("Sending to database: Invoice"))
                ' gRecordSent is only increased in this method and never reset here, so the
                ' position reported continues from whatever value it held when the call began.
                ' gtotalRecord is passed through unchanged as the total.
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The existence check runs only when user-data support is on, gAppendData is
                ' empty or a refresh is writing. Otherwise the UPDATE/INSERT choice below rests on the carried-over count
                ' described at its declaration. VB's Or evaluates both operands every time.
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    ' The interpolated string has no holes, so the query text is fixed, and the
                    ' TxnID reaches the server only as @TxnID. COUNT(*) with no GROUP BY always
                    ' returns one row, so ExecuteScalar yields 0 rather than Nothing when no row
                    ' matches.
                    mySQL = $"SELECT COUNT(*) FROM invoice WHERE TxnID = @TxnID"
                    ' Text and connection are given in the constructor here. The UPDATE and INSERT
                    ' commands below get theirs only after their text is built.
                    commandSQL = New SqlCommand(mySQL, oConnSQL)
                    ' A Nothing TxnID is sent as an empty string, because ADO.NET treats a
                    ' parameter whose value is Nothing as not supplied and the query fails. An
                    ' empty TxnID matches only rows stored with an empty TxnID.
                    commandSQL.Parameters.AddWithValue("@TxnID", If(_rec.TxnID, ""))
                    ' ExecuteScalar returns the COUNT(*) value boxed as an Integer, and count
                    ' keeps it until the next record's check.
                    count = commandSQL.ExecuteScalar()
                    ' The command is disposed as soon as the count is read. If ExecuteScalar
                    ' throws, this line is skipped, and the Catch disposes the same command
                    ' through commandSQL.
                    commandSQL.Dispose()
                End If
                ' count holds the boxed Integer from ExecuteScalar and is compared late-bound
                ' against 0. Any existing row with this TxnID selects UPDATE, including
                ' duplicates. Two rows sharing a TxnID give a COUNT of 2, and the one UPDATE then
                ' rewrites both rows.
                If count > 0 Then
                    ' The prefix ends in "Set " with a trailing space. The Replace after the SET
                    ' list searches for exactly "UPDATE invoice Set ,", so this prefix and that
                    ' search text must change together.
                    mySQL = $"UPDATE invoice Set "
                    ' The command starts with no text. Connection and CommandText are attached
                    ' only after every field has been checked and its parameter added.
                    commandSQL = New SqlCommand
                    With commandSQL

                        .Parameters.Clear()
                        ' Each field is written only when its source string is non-empty, and in
                        ' VB a Nothing string compares equal to "", so both are skipped. An empty
                        ' field therefore leaves the stored column as it was; this path cannot
                        ' clear a column back to NULL.
                        If Not _rec.TimeCreated = "" Then
                            ' Convert.ToDateTime parses with the current culture. A value it
                            ' cannot read throws FormatException, and the Catch logs it and skips
                            ' the invoice. Nothing for this invoice reaches the database, because
                            ' the command runs only after the whole SET list is built.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_rec.TimeCreated))
                            ' TimeCreated is the only assignment written without a leading comma,
                            ' and every later assignment begins with ",". With it empty, the
                            ' leading comma is removed once the SET list is built.
                            mySQL = $"{mySQL}TimeCreated=@TimeCreated"
                        End If
                        ' TimeModified is parsed by Convert.ToDateTime with the current culture,
                        ' the same as TimeCreated. Whether a day-first or month-first text is read
                        ' as intended depends on the machine's regional settings, and a text that
                        ' does not parse skips the whole invoice.
                        If Not _rec.TimeModified = "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_rec.TimeModified))
                            ' From here on every assignment begins with a comma. With TimeCreated
                            ' empty and TimeModified set, the text so far is "UPDATE invoice Set
                            ' ,TimeModified=@TimeModified", and the Replace further down removes
                            ' that leading comma.
                            mySQL = $"{mySQL},TimeModified=@TimeModified"
                        End If
                        ' EditSequence is stored exactly as the text it arrives as. It is not
                        ' converted, so AddWithValue sends it as nvarchar.
                        If Not _rec.EditSequence = "" Then
                            .Parameters.AddWithValue("@EditSequence", _rec.EditSequence)
                            mySQL = $"{mySQL},EditSequence=@EditSequence"
                        End If
                        If Not _rec.TxnNumber = "" Then
                            ' Integer.Parse accepts only a whole number inside the Int32 range.
                            ' "12.0" throws FormatException and anything above 2147483647 throws
                            ' OverflowException, and either one skips this invoice.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(_rec.TxnNumber))
                            ' The parsed Integer is sent, not the text. " 42" with surrounding
                            ' spaces becomes 42, because Integer.Parse allows leading and trailing
                            ' whitespace and a leading sign.
                            mySQL = $"{mySQL},TxnNumber=@TxnNumber"
                        End If
                        ' The ListID and FullName of each reference are checked separately. An
                        ' invoice with only CustomerRef_ListID set updates that column and leaves
                        ' the stored CustomerRef_FullName as it was.
                        If Not _rec.CustomerRef_ListID = "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", _rec.CustomerRef_ListID)
                            mySQL = $"{mySQL},CustomerRef_ListID=@CustomerRef_ListID"
                        End If
                        If Not _rec.CustomerRef_FullName = "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", _rec.CustomerRef_FullName)
                            mySQL = $"{mySQL},CustomerRef_FullName=@CustomerRef_FullName"
                        End If
                        ' With both class fields set, this pair appends
                        ' ",ClassRef_ListID=@ClassRef_ListID,ClassRef_FullName=@ClassRef_FullName"
                        ' to the SET list. It also adds two parameters whose names match those
                        ' placeholders exactly; a name that differs from its placeholder makes the
                        ' statement fail at execution.
                        If Not _rec.ClassRef_ListID = "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", _rec.ClassRef_ListID)
                            mySQL = $"{mySQL},ClassRef_ListID=@ClassRef_ListID"
                        End If
                        If Not _rec.ClassRef_FullName = "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", _rec.ClassRef_FullName)
                            mySQL = $"{mySQL},ClassRef_FullName=@ClassRef_FullName"
                        End If
                        ' The AR account reference follows the same per-field rule. An empty
                        ' ListID with a non-empty FullName updates only the FullName column.
                        If Not _rec.ARAccountRef_ListID = "" Then
                            .Parameters.AddWithValue("@ARAccountRef_ListID", _rec.ARAccountRef_ListID)
                            mySQL = $"{mySQL},ARAccountRef_ListID=@ARAccountRef_ListID"
                        End If
                        If Not _rec.ARAccountRef_FullName = "" Then
                            .Parameters.AddWithValue("@ARAccountRef_FullName", _rec.ARAccountRef_FullName)
                            mySQL = $"{mySQL},ARAccountRef_FullName=@ARAccountRef_FullName"
                        End If
                        ' The template reference pair behaves like the other references: each half
                        ' is written only when it has text.
                        If Not _rec.TemplateRef_ListID = "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", _rec.TemplateRef_ListID)
                            mySQL = $"{mySQL},TemplateRef_ListID=@TemplateRef_ListID"
                        End If
                        If Not _rec.TemplateRef_FullName = "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", _rec.TemplateRef_FullName)
                            mySQL = $"{mySQL},TemplateRef_FullName=@TemplateRef_FullName"
                        End If
                        If Not _rec.TxnDate = "" Then
                            ' A date-only string converts to midnight of that day. Parsing follows
                            ' the current culture, as it does for TimeCreated.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_rec.TxnDate))
                            mySQL = $"{mySQL},TxnDate=@TxnDate"
                        End If
                        ' RefNumber is kept as text, so a value such as "00123" keeps its leading
                        ' zeros. Among the invoice numbering fields, only TxnNumber is parsed to
                        ' an Integer.
                        If Not _rec.RefNumber = "" Then
                            .Parameters.AddWithValue("@RefNumber", _rec.RefNumber)
                            mySQL = $"{mySQL},RefNumber=@RefNumber"
                        End If
                        ' The bill address parts are each written independently. If Addr2 becomes
                        ' empty at the source, the old Addr2 stays in the row, because an empty
                        ' field is skipped rather than cleared.
                        If Not _rec.BillAddress_Addr1 = "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr1", _rec.BillAddress_Addr1)
                            mySQL = $"{mySQL},BillAddress_Addr1=@BillAddress_Addr1"
                        End If
                        If Not _rec.BillAddress_Addr2 = "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", _rec.BillAddress_Addr2)
                            mySQL = $"{mySQL},BillAddress_Addr2=@BillAddress_Addr2"
                        End If
                        If Not _rec.BillAddress_Addr3 = "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", _rec.BillAddress_Addr3)
                            mySQL = $"{mySQL},BillAddress_Addr3=@BillAddress_Addr3"
                        End If
                        If Not _rec.BillAddress_Addr4 = "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", _rec.BillAddress_Addr4)
                            mySQL = $"{mySQL},BillAddress_Addr4=@BillAddress_Addr4"
                        End If
                        If Not _rec.BillAddress_Addr5 = "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", _rec.BillAddress_Addr5)
                            mySQL = $"{mySQL},BillAddress_Addr5=@BillAddress_Addr5"
                        End If
                        If Not _rec.BillAddress_City = "" Then
                            .Parameters.AddWithValue("@BillAddress_City", _rec.BillAddress_City)
                            mySQL = $"{mySQL},BillAddress_City=@BillAddress_City"
                        End If
                        If Not _rec.BillAddress_State = "" Then
                            .Parameters.AddWithValue("@BillAddress_State", _rec.BillAddress_State)
                            mySQL = $"{mySQL},BillAddress_State=@BillAddress_State"
                        End If
                        ' PostalCode is passed as a string, not a number, so leading zeros and
                        ' letters reach the column unchanged.
                        If Not _rec.BillAddress_PostalCode = "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", _rec.BillAddress_PostalCode)
                            mySQL = $"{mySQL},BillAddress_PostalCode=@BillAddress_PostalCode"
                        End If
                        If Not _rec.BillAddress_Country = "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", _rec.BillAddress_Country)
                            mySQL = $"{mySQL},BillAddress_Country=@BillAddress_Country"
                        End If
                        If Not _rec.BillAddress_Note = "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", _rec.BillAddress_Note)
                            mySQL = $"{mySQL},BillAddress_Note=@BillAddress_Note"
                        End If
                        ' The ship address fields follow the same per-field rule as the bill
                        ' address. Only non-empty parts are overwritten, so a row can end up
                        ' holding a mix of old and new address lines.
                        If Not _rec.ShipAddress_Addr1 = "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", _rec.ShipAddress_Addr1)
                            mySQL = $"{mySQL},ShipAddress_Addr1=@ShipAddress_Addr1"
                        End If
                        If Not _rec.ShipAddress_Addr2 = "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", _rec.ShipAddress_Addr2)
                            mySQL = $"{mySQL},ShipAddress_Addr2=@ShipAddress_Addr2"
                        End If
                        If Not _rec.ShipAddress_Addr3 = "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", _rec.ShipAddress_Addr3)
                            mySQL = $"{mySQL},ShipAddress_Addr3=@ShipAddress_Addr3"
                        End If
                        If Not _rec.ShipAddress_Addr4 = "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", _rec.ShipAddress_Addr4)
                            mySQL = $"{mySQL},ShipAddress_Addr4=@ShipAddress_Addr4"
                        End If
                        If Not _rec.ShipAddress_Addr5 = "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", _rec.ShipAddress_Addr5)
                            mySQL = $"{mySQL},ShipAddress_Addr5=@ShipAddress_Addr5"
                        End If
                        If Not _rec.ShipAddress_City = "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", _rec.ShipAddress_City)
                            mySQL = $"{mySQL},ShipAddress_City=@ShipAddress_City"
                        End If
                        If Not _rec.ShipAddress_State = "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", _rec.ShipAddress_State)
                            mySQL = $"{mySQL},ShipAddress_State=@ShipAddress_State"
                        End If
                        If Not _rec.ShipAddress_PostalCode = "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", _rec.ShipAddress_PostalCode)
                            mySQL = $"{mySQL},ShipAddress_PostalCode=@ShipAddress_PostalCode"
                        End If
                        If Not _rec.ShipAddress_Country = "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", _rec.ShipAddress_Country)
                            mySQL = $"{mySQL},ShipAddress_Country=@ShipAddress_Country"
                        End If
                        If Not _rec.ShipAddress_Note = "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", _rec.ShipAddress_Note)
                            mySQL = $"{mySQL},ShipAddress_Note=@ShipAddress_Note"
                        End If
                        If Not _rec.IsPending = "" Then
                            ' Convert.ToBoolean on a string accepts only "true" or "false", in any
                            ' case and with surrounding whitespace. "1", "Y" or "yes" throws
                            ' FormatException and skips the invoice.
                            .Parameters.AddWithValue("@IsPending", Convert.ToBoolean(_rec.IsPending))
                            mySQL = $"{mySQL},IsPending=@IsPending"
                        End If
                        ' IsFinanceCharge goes through the same Convert.ToBoolean rule: " True "
                        ' becomes True and is sent as a bit parameter.
                        If Not _rec.IsFinanceCharge = "" Then
                            .Parameters.AddWithValue("@IsFinanceCharge", Convert.ToBoolean(_rec.IsFinanceCharge))
                            mySQL = $"{mySQL},IsFinanceCharge=@IsFinanceCharge"
                        End If
                        ' PONumber is free text and is sent unchanged as nvarchar.
                        If Not _rec.PONumber = "" Then
                            .Parameters.AddWithValue("@PONumber", _rec.PONumber)
                            mySQL = $"{mySQL},PONumber=@PONumber"
                        End If
                        ' The terms reference pair is written part by part, like the other
                        ' ListID/FullName pairs.
                        If Not _rec.TermsRef_ListID = "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", _rec.TermsRef_ListID)
                            mySQL = $"{mySQL},TermsRef_ListID=@TermsRef_ListID"
                        End If
                        If Not _rec.TermsRef_FullName = "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", _rec.TermsRef_FullName)
                            mySQL = $"{mySQL},TermsRef_FullName=@TermsRef_FullName"
                        End If
                        ' DueDate uses the same current-culture Convert.ToDateTime as TxnDate, so
                        ' a date-only text becomes midnight of that day.
                        If Not _rec.DueDate = "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(_rec.DueDate))
                            mySQL = $"{mySQL},DueDate=@DueDate"
                        End If
                        ' The sales rep reference pair is written part by part, like the other
                        ' reference pairs.
                        If Not _rec.SalesRepRef_ListID = "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", _rec.SalesRepRef_ListID)
                            mySQL = $"{mySQL},SalesRepRef_ListID=@SalesRepRef_ListID"
                        End If
                        If Not _rec.SalesRepRef_FullName = "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", _rec.SalesRepRef_FullName)
                            mySQL = $"{mySQL},SalesRepRef_FullName=@SalesRepRef_FullName"
                        End If
                        ' FOB is free text and is sent unchanged.
                        If Not _rec.FOB = "" Then
                            .Parameters.AddWithValue("@FOB", _rec.FOB)
                            mySQL = $"{mySQL},FOB=@FOB"
                        End If
                        ' ShipDate is parsed like DueDate. A failure here skips the invoice before
                        ' any statement runs for it.
                        If Not _rec.ShipDate = "" Then
                            .Parameters.AddWithValue("@ShipDate", Convert.ToDateTime(_rec.ShipDate))
                            mySQL = $"{mySQL},ShipDate=@ShipDate"
                        End If
                        ' The ship method reference pair follows the same per-field rule as the
                        ' other references.
                        If Not _rec.ShipMethodRef_ListID = "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", _rec.ShipMethodRef_ListID)
                            mySQL = $"{mySQL},ShipMethodRef_ListID=@ShipMethodRef_ListID"
                        End If
                        If Not _rec.ShipMethodRef_FullName = "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", _rec.ShipMethodRef_FullName)
                            mySQL = $"{mySQL},ShipMethodRef_FullName=@ShipMethodRef_FullName"
                        End If
                        If Not _rec.Subtotal = "" Then
                            ' Convert.ToDecimal reads with the invariant culture's number format,
                            ' so "12.50" yields 12.50 on any machine. AddWithValue infers
                            ' the SQL type from the .NET value: Decimal to decimal, DateTime to
                            ' datetime, Boolean to bit, String to nvarchar.
                            .Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(_rec.Subtotal, Globalization.CultureInfo.InvariantCulture))
                            mySQL = $"{mySQL},Subtotal=@Subtotal"
                        End If
                        ' The sales tax item reference pair is written part by part, like the
                        ' other reference pairs.
                        If Not _rec.ItemSalesTaxRef_ListID = "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", _rec.ItemSalesTaxRef_ListID)
                            mySQL = $"{mySQL},ItemSalesTaxRef_ListID=@ItemSalesTaxRef_ListID"
                        End If
                        If Not _rec.ItemSalesTaxRef_FullName = "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", _rec.ItemSalesTaxRef_FullName)
                            mySQL = $"{mySQL},ItemSalesTaxRef_FullName=@ItemSalesTaxRef_FullName"
                        End If
                        ' The percentage is kept as the number given and is not divided by 100:
                        ' "7.5" is sent as the Decimal 7.5.
                        If Not _rec.SalesTaxPercentage = "" Then
                            .Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(_rec.SalesTaxPercentage, Globalization.CultureInfo.InvariantCulture))
                            mySQL = $"{mySQL},SalesTaxPercentage=@SalesTaxPercentage"
                        End If
                        ' SalesTaxTotal is parsed with the same invariant-culture
                        ' Convert.ToDecimal as Subtotal.
                        If Not _rec.SalesTaxTotal = "" Then
                            .Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(_rec.SalesTaxTotal, Globalization.CultureInfo.InvariantCulture))
                            mySQL = $"{mySQL},SalesTaxTotal=@SalesTaxTotal"
                        End If
                        ' Convert.ToDecimal with a format provider accepts a leading minus and
                        ' thousands separators, so "-1,250.00" becomes -1250.00. An exponent such
                        ' as "1E3" throws and skips the invoice.
                        If Not _rec.AppliedAmount = "" Then
                            .Parameters.AddWithValue("@AppliedAmount", Convert.ToDecimal(_rec.AppliedAmount, Globalization.CultureInfo.InvariantCulture))
                            mySQL = $"{mySQL},AppliedAmount=@AppliedAmount"
                        End If
                        ' BalanceRemaining is parsed like the other amounts. "0" is non-empty
                        ' text, so it is written as 0 rather than skipped.
                        If Not _rec.BalanceRemaining = "" Then
                            .Parameters.AddWithValue("@BalanceRemaining", Convert.ToDecimal(_rec.BalanceRemaining, Globalization.CultureInfo.InvariantCulture))
                            mySQL = $"{mySQL},BalanceRemaining=@BalanceRemaining"
                        End If
                        ' The currency reference pair is written part by part, like the other
                        ' reference pairs.
                        If Not _rec.CurrencyRef_ListID = "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", _rec.CurrencyRef_ListID)
                            mySQL = $"{mySQL},CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If
                        If Not _rec.CurrencyRef_FullName = "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", _rec.CurrencyRef_FullName)
                            mySQL = $"{mySQL},CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If
                        ' ExchangeRate is parsed with the invariant culture, so "1.25" is 1.25 on
                        ' any machine. "1,25" reads as 125, because the comma is taken as a
                        ' thousands separator.
                        If Not _rec.ExchangeRate = "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(_rec.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            mySQL = $"{mySQL},ExchangeRate=@ExchangeRate"
                        End If
                        ' BalRemainingInHomeCurrency is parsed like the other amounts. It is taken
                        ' as given and is not derived from BalanceRemaining and ExchangeRate.
                        If Not _rec.BalRemainingInHomeCurrency = "" Then
                            .Parameters.AddWithValue("@BalRemainingInHomeCurrency", Convert.ToDecimal(_rec.BalRemainingInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            mySQL = $"{mySQL},BalRemainingInHomeCurrency=@BalRemainingInHomeCurrency"
                        End If
                        ' Memo is free text and is sent unchanged as nvarchar, whatever its
                        ' length.
                        If Not _rec.Memo = "" Then
                            .Parameters.AddWithValue("@Memo", _rec.Memo)
                            mySQL = $"{mySQL},Memo=@Memo"
                        End If
                        ' IsPaid follows the same Convert.ToBoolean rule as IsPending.
                        If Not _rec.IsPaid = "" Then
                            .Parameters.AddWithValue("@IsPaid", Convert.ToBoolean(_rec.IsPaid))
                            mySQL = $"{mySQL},IsPaid=@IsPaid"
                        End If
                        ' The customer message reference pair is written part by part, like the
                        ' other reference pairs.
                        If Not _rec.CustomerMsgRef_ListID = "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", _rec.CustomerMsgRef_ListID)
                            mySQL = $"{mySQL},CustomerMsgRef_ListID=@CustomerMsgRef_ListID"
                        End If
                        If Not _rec.CustomerMsgRef_FullName = "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", _rec.CustomerMsgRef_FullName)
                            mySQL = $"{mySQL},CustomerMsgRef_FullName=@CustomerMsgRef_FullName"
                        End If
                        ' IsToBePrinted, IsToBeEmailed and IsTaxIncluded each go through
                        ' Convert.ToBoolean. The first unreadable one throws, and nothing is
                        ' written for the invoice.
                        If Not _rec.IsToBePrinted = "" Then
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(_rec.IsToBePrinted))
                            mySQL = $"{mySQL},IsToBePrinted=@IsToBePrinted"
                        End If
                        If Not _rec.IsToBeEmailed = "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(_rec.IsToBeEmailed))
                            mySQL = $"{mySQL},IsToBeEmailed=@IsToBeEmailed"
                        End If
                        If Not _rec.IsTaxIncluded = "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(_rec.IsTaxIncluded))
                            mySQL = $"{mySQL},IsTaxIncluded=@IsTaxIncluded"
                        End If
                        ' The customer sales tax code reference pair follows the same per-field
                        ' rule as the other references.
                        If Not _rec.CustSalesTaxCodeRef_ListID = "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", _rec.CustSalesTaxCodeRef_ListID)
                            mySQL = $"{mySQL},CustSalesTaxCodeRef_ListID=@CustSalesTaxCodeRef_ListID"
                        End If
                        If Not _rec.CustSalesTaxCodeRef_FullName = "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", _rec.CustSalesTaxCodeRef_FullName)
                            mySQL = $"{mySQL},CustSalesTaxCodeRef_FullName=@CustSalesTaxCodeRef_FullName"
                        End If
                        ' SuggestedDiscountAmount is parsed like the other amounts, with the
                        ' invariant culture.
                        If Not _rec.SuggestedDiscountAmount = "" Then
                            .Parameters.AddWithValue("@SuggestedDiscountAmount", Convert.ToDecimal(_rec.SuggestedDiscountAmount, Globalization.CultureInfo.InvariantCulture))
                            mySQL = $"{mySQL},SuggestedDiscountAmount=@SuggestedDiscountAmount"
                        End If
                        ' SuggestedDiscountDate is parsed with the current culture, like the other
                        ' dates.
                        If Not _rec.SuggestedDiscountDate = "" Then
                            .Parameters.AddWithValue("@SuggestedDiscountDate", Convert.ToDateTime(_rec.SuggestedDiscountDate))
                            mySQL = $"{mySQL},SuggestedDiscountDate=@SuggestedDiscountDate"
                        End If
                        ' Other is free text and is sent unchanged.
                        If Not _rec.Other = "" Then
                            .Parameters.AddWithValue("@Other", _rec.Other)
                            mySQL = $"{mySQL},Other=@Other"
                        End If
                        ' ExternalGUID is sent as text without being parsed, so any conversion the
                        ' column's type needs happens on the server at execution.
                        If Not _rec.ExternalGUID = "" Then
                            .Parameters.AddWithValue("@ExternalGUID", _rec.ExternalGUID)
                            mySQL = $"{mySQL},ExternalGUID=@ExternalGUID"
                        End If
                        ' The fifteen custom fields are plain text and follow the skip-if-empty
                        ' rule. Each has its own parameter name, because using one name twice in a
                        ' command makes the statement fail at execution.
                        If Not _rec.CustomField1 = "" Then
                            .Parameters.AddWithValue("@CustomField1", _rec.CustomField1)
                            mySQL = $"{mySQL},CustomField1=@CustomField1"
                        End If
                        If Not _rec.CustomField2 = "" Then
                            .Parameters.AddWithValue("@CustomField2", _rec.CustomField2)
                            mySQL = $"{mySQL},CustomField2=@CustomField2"
                        End If
                        If Not _rec.CustomField3 = "" Then
                            .Parameters.AddWithValue("@CustomField3", _rec.CustomField3)
                            mySQL = $"{mySQL},CustomField3=@CustomField3"
                        End If
                        If Not _rec.CustomField4 = "" Then
                            .Parameters.AddWithValue("@CustomField4", _rec.CustomField4)
                            mySQL = $"{mySQL},CustomField4=@CustomField4"
                        End If
                        If Not _rec.CustomField5 = "" Then
                            .Parameters.AddWithValue("@CustomField5", _rec.CustomField5)
                            mySQL = $"{mySQL},CustomField5=@CustomField5"
                        End If
                        If Not _rec.CustomField6 = "" Then
                            .Parameters.AddWithValue("@CustomField6", _rec.CustomField6)
                            mySQL = $"{mySQL},CustomField6=@CustomField6"
                        End If
                        If Not _rec.CustomField7 = "" Then
                            .Parameters.AddWithValue("@CustomField7", _rec.CustomField7)
                            mySQL = $"{mySQL},CustomField7=@CustomField7"
                        End If
                        If Not _rec.CustomField8 = "" Then
                            .Parameters.AddWithValue("@CustomField8", _rec.CustomField8)
                            mySQL = $"{mySQL},CustomField8=@CustomField8"
                        End If
                        If Not _rec.CustomField9 = "" Then
                            .Parameters.AddWithValue("@CustomField9", _rec.CustomField9)
                            mySQL = $"{mySQL},CustomField9=@CustomField9"
                        End If
                        If Not _rec.CustomField10 = "" Then
                            .Parameters.AddWithValue("@CustomField10", _rec.CustomField10)
                            mySQL = $"{mySQL},CustomField10=@CustomField10"
                        End If
                        If Not _rec.CustomField11 = "" Then
                            .Parameters.AddWithValue("@CustomField11", _rec.CustomField11)
                            mySQL = $"{mySQL},CustomField11=@CustomField11"
                        End If
                        If Not _rec.CustomField12 = "" Then
                            .Parameters.AddWithValue("@CustomField12", _rec.CustomField12)
                            mySQL = $"{mySQL},CustomField12=@CustomField12"
                        End If
                        If Not _rec.CustomField13 = "" Then
                            .Parameters.AddWithValue("@CustomField13", _rec.CustomField13)
                            mySQL = $"{mySQL},CustomField13=@CustomField13"
                        End If
                        If Not _rec.CustomField14 = "" Then
                            .Parameters.AddWithValue("@CustomField14", _rec.CustomField14)
                            mySQL = $"{mySQL},CustomField14=@CustomField14"
                        End If
                        If Not _rec.CustomField15 = "" Then
                            .Parameters.AddWithValue("@CustomField15", _rec.CustomField15)
                            mySQL = $"{mySQL},CustomField15=@CustomField15"
                        End If
                        ' LSData is written on every update whatever the record holds, so an
                        ' update always resets the stored LSData to an empty string. The INSERT
                        ' branch never names this column, so a new row gets the column's default
                        ' or NULL.
                        .Parameters.AddWithValue("@LSData", "")
                        mySQL = $"{mySQL},LSData=@LSData"
                        ' This removes the comma left when TimeCreated is empty. LSData is always
                        ' appended first, so the list is never empty: with every optional field
                        ' empty, "UPDATE invoice Set ,LSData=@LSData" becomes "UPDATE invoice Set
                        ' LSData=@LSData". Only the exact prefix is matched, so changing the
                        ' prefix's spelling or case would leave the comma in place.
                        mySQL = mySQL.Replace("UPDATE invoice Set ,", "UPDATE invoice Set ")
                        ' UserData is appended after the Replace. LSData always comes before it,
                        ' so its leading comma never follows "Set " directly. It is written
                        ' whenever it has text; this branch does not test gSupportUserDataField.
                        If Not _rec.UserData = "" Then
                            .Parameters.AddWithValue("@UserData", _rec.UserData)
                            mySQL = $"{mySQL},UserData=@UserData"
                        End If
                        ' The key parameter is added last. SqlClient matches parameters by name,
                        ' so the order of the Add calls does not matter. Sending Nothing as an
                        ' empty string keeps this WHERE in step with the COUNT query, which used
                        ' the same substitution.
                        .Parameters.AddWithValue("@TxnID", If(_rec.TxnID, ""))
                        ' The row is found by TxnID, the same key the COUNT query used. TxnID
                        ' never appears in the SET list, so an update never changes a row's
                        ' key.
                        mySQL = $"{mySQL} WHERE TxnID=@TxnID"

                        ' The connection is attached only now. It is oConnSQL, the same connection
                        ' every other statement in this method uses.
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        ' For an invoice with only Memo set, the final text is "UPDATE invoice Set
                        ' Memo=@Memo,LSData=@LSData WHERE TxnID=@TxnID".
                        .CommandText = mySQL
                    End With
                    ' The statement runs only once the full text and every parameter exist.
                    ' gRowsUpdated rises only if ExecuteNonQuery returns, and by one per invoice
                    ' even when the WHERE matched several rows or none.
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    gRowsUpdated += 1
                Else
                    ' Both lists are built by appending, so they start empty for every record.
                    ' This matters only when TxnID is empty, because a non-empty TxnID restarts
                    ' both lists itself.
                    columnnamesSQL = ""
                    valuesSQL = ""
                    ' For a record with only TxnID and TimeCreated set, the text becomes "INSERT
                    ' INTO invoice ( TxnID,TimeCreated ) VALUES ( @TxnID,@TimeCreated )".
                    mySQL = $"INSERT INTO invoice ( "
                    ' A fresh command is made for each record. The previous one was disposed after
                    ' it ran, so none of its parameters carry over.
                    commandSQL = New SqlCommand
                    With commandSQL
                        .Parameters.Clear()
                        ' Unlike the UPDATE branch, the INSERT writes TxnID as a column, since the
                        ' new row needs its key. A Nothing TxnID compares equal to "" and is left
                        ' out.
                        If Not _rec.TxnID = "" Then
                            .Parameters.AddWithValue("@TxnID", _rec.TxnID)
                            ' TxnID assigns rather than appends, so it both opens the column list
                            ' and discards anything left from the previous record. Every later
                            ' column prepends a comma, so an empty TxnID gives "( ,TimeCreated )
                            ' VALUES ( ,@TimeCreated )", which fails and is logged by the Catch.
                            columnnamesSQL = $"TxnID"
                            valuesSQL = $"@TxnID"
                        End If
                        ' In the INSERT, TimeCreated appends with a leading comma like every other
                        ' column, because here TxnID, not TimeCreated, opens the list.
                        If Not _rec.TimeCreated = "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_rec.TimeCreated))
                            columnnamesSQL = $"{columnnamesSQL},TimeCreated"
                            valuesSQL = $"{valuesSQL},@TimeCreated"
                        End If
                        ' Dates are parsed exactly as in the UPDATE branch, so a text that fails
                        ' there also fails here, and such an invoice can be neither updated nor
                        ' inserted.
                        If Not _rec.TimeModified = "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_rec.TimeModified))
                            columnnamesSQL = $"{columnnamesSQL},TimeModified"
                            valuesSQL = $"{valuesSQL},@TimeModified"
                        End If
                        If Not _rec.EditSequence = "" Then
                            .Parameters.AddWithValue("@EditSequence", _rec.EditSequence)
                            columnnamesSQL = $"{columnnamesSQL},EditSequence"
                            valuesSQL = $"{valuesSQL},@EditSequence"
                        End If
                        ' TxnNumber is parsed before its column is appended. If Integer.Parse
                        ' throws, the partly built lists are abandoned, and the next record
                        ' restarts them.
                        If Not _rec.TxnNumber = "" Then
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(_rec.TxnNumber))
                            columnnamesSQL = $"{columnnamesSQL},TxnNumber"
                            valuesSQL = $"{valuesSQL},@TxnNumber"
                        End If
                        ' Each field adds one column and one placeholder in the same step, so the
                        ' n-th name in columnnamesSQL always pairs with the n-th placeholder in
                        ' valuesSQL. Adding a field needs both appends, or the server rejects the
                        ' INSERT for a count mismatch.
                        If Not _rec.CustomerRef_ListID = "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", _rec.CustomerRef_ListID)
                            columnnamesSQL = $"{columnnamesSQL},CustomerRef_ListID"
                            valuesSQL = $"{valuesSQL},@CustomerRef_ListID"
                        End If
                        If Not _rec.CustomerRef_FullName = "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", _rec.CustomerRef_FullName)
                            columnnamesSQL = $"{columnnamesSQL},CustomerRef_FullName"
                            valuesSQL = $"{valuesSQL},@CustomerRef_FullName"
                        End If
                        If Not _rec.ClassRef_ListID = "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", _rec.ClassRef_ListID)
                            columnnamesSQL = $"{columnnamesSQL},ClassRef_ListID"
                            valuesSQL = $"{valuesSQL},@ClassRef_ListID"
                        End If
                        If Not _rec.ClassRef_FullName = "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", _rec.ClassRef_FullName)
                            columnnamesSQL = $"{columnnamesSQL},ClassRef_FullName"
                            valuesSQL = $"{valuesSQL},@ClassRef_FullName"
                        End If
                        If Not _rec.ARAccountRef_ListID = "" Then
                            .Parameters.AddWithValue("@ARAccountRef_ListID", _rec.ARAccountRef_ListID)
                            columnnamesSQL = $"{columnnamesSQL},ARAccountRef_ListID"
                            valuesSQL = $"{valuesSQL},@ARAccountRef_ListID"
                        End If
                        If Not _rec.ARAccountRef_FullName = "" Then
                            .Parameters.AddWithValue("@ARAccountRef_FullName", _rec.ARAccountRef_FullName)
                            columnnamesSQL = $"{columnnamesSQL},ARAccountRef_FullName"
                            valuesSQL = $"{valuesSQL},@ARAccountRef_FullName"
                        End If
                        If Not _rec.TemplateRef_ListID = "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", _rec.TemplateRef_ListID)
                            columnnamesSQL = $"{columnnamesSQL},TemplateRef_ListID"
                            valuesSQL = $"{valuesSQL},@TemplateRef_ListID"
                        End If
                        If Not _rec.TemplateRef_FullName = "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", _rec.TemplateRef_FullName)
                            columnnamesSQL = $"{columnnamesSQL},TemplateRef_FullName"
                            valuesSQL = $"{valuesSQL},@TemplateRef_FullName"
                        End If
                        If Not _rec.TxnDate = "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_rec.TxnDate))
                            columnnamesSQL = $"{columnnamesSQL},TxnDate"
                            valuesSQL = $"{valuesSQL},@TxnDate"
                        End If
                        ' RefNumber is inserted as text and keeps any leading zeros.
                        If Not _rec.RefNumber = "" Then
                            .Parameters.AddWithValue("@RefNumber", _rec.RefNumber)
                            columnnamesSQL = $"{columnnamesSQL},RefNumber"
                            valuesSQL = $"{valuesSQL},@RefNumber"
                        End If
                        ' Address parts left empty are not named in the INSERT, so those columns
                        ' get their default or NULL rather than an empty string.
                        If Not _rec.BillAddress_Addr1 = "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr1", _rec.BillAddress_Addr1)
                            columnnamesSQL = $"{columnnamesSQL},BillAddress_Addr1"
                            valuesSQL = $"{valuesSQL},@BillAddress_Addr1"
                        End If
                        If Not _rec.BillAddress_Addr2 = "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", _rec.BillAddress_Addr2)
                            columnnamesSQL = $"{columnnamesSQL},BillAddress_Addr2"
                            valuesSQL = $"{valuesSQL},@BillAddress_Addr2"
                        End If
                        If Not _rec.BillAddress_Addr3 = "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", _rec.BillAddress_Addr3)
                            columnnamesSQL = $"{columnnamesSQL},BillAddress_Addr3"
                            valuesSQL = $"{valuesSQL},@BillAddress_Addr3"
                        End If
                        If Not _rec.BillAddress_Addr4 = "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", _rec.BillAddress_Addr4)
                            columnnamesSQL = $"{columnnamesSQL},BillAddress_Addr4"
                            valuesSQL = $"{valuesSQL},@BillAddress_Addr4"
                        End If
                        If Not _rec.BillAddress_Addr5 = "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", _rec.BillAddress_Addr5)
                            columnnamesSQL = $"{columnnamesSQL},BillAddress_Addr5"
                            valuesSQL = $"{valuesSQL},@BillAddress_Addr5"
                        End If
                        If Not _rec.BillAddress_City = "" Then
                            .Parameters.AddWithValue("@BillAddress_City", _rec.BillAddress_City)
                            columnnamesSQL = $"{columnnamesSQL},BillAddress_City"
                            valuesSQL = $"{valuesSQL},@BillAddress_City"
                        End If
                        If Not _rec.BillAddress_State = "" Then
                            .Parameters.AddWithValue("@BillAddress_State", _rec.BillAddress_State)
                            columnnamesSQL = $"{columnnamesSQL},BillAddress_State"
                            valuesSQL = $"{valuesSQL},@BillAddress_State"
                        End If
                        If Not _rec.BillAddress_PostalCode = "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", _rec.BillAddress_PostalCode)
                            columnnamesSQL = $"{columnnamesSQL},BillAddress_PostalCode"
                            valuesSQL = $"{valuesSQL},@BillAddress_PostalCode"
                        End If
                        If Not _rec.BillAddress_Country = "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", _rec.BillAddress_Country)
                            columnnamesSQL = $"{columnnamesSQL},BillAddress_Country"
                            valuesSQL = $"{valuesSQL},@BillAddress_Country"
                        End If
                        If Not _rec.BillAddress_Note = "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", _rec.BillAddress_Note)
                            columnnamesSQL = $"{columnnamesSQL},BillAddress_Note"
                            valuesSQL = $"{valuesSQL},@BillAddress_Note"
                        End If
                        If Not _rec.ShipAddress_Addr1 = "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", _rec.ShipAddress_Addr1)
                            columnnamesSQL = $"{columnnamesSQL},ShipAddress_Addr1"
                            valuesSQL = $"{valuesSQL},@ShipAddress_Addr1"
                        End If
                        If Not _rec.ShipAddress_Addr2 = "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", _rec.ShipAddress_Addr2)
                            columnnamesSQL = $"{columnnamesSQL},ShipAddress_Addr2"
                            valuesSQL = $"{valuesSQL},@ShipAddress_Addr2"
                        End If
                        If Not _rec.ShipAddress_Addr3 = "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", _rec.ShipAddress_Addr3)
                            columnnamesSQL = $"{columnnamesSQL},ShipAddress_Addr3"
                            valuesSQL = $"{valuesSQL},@ShipAddress_Addr3"
                        End If
                        If Not _rec.ShipAddress_Addr4 = "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", _rec.ShipAddress_Addr4)
                            columnnamesSQL = $"{columnnamesSQL},ShipAddress_Addr4"
                            valuesSQL = $"{valuesSQL},@ShipAddress_Addr4"
                        End If
                        If Not _rec.ShipAddress_Addr5 = "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", _rec.ShipAddress_Addr5)
                            columnnamesSQL = $"{columnnamesSQL},ShipAddress_Addr5"
                            valuesSQL = $"{valuesSQL},@ShipAddress_Addr5"
                        End If
                        If Not _rec.ShipAddress_City = "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", _rec.ShipAddress_City)
                            columnnamesSQL = $"{columnnamesSQL},ShipAddress_City"
                            valuesSQL = $"{valuesSQL},@ShipAddress_City"
                        End If
                        If Not _rec.ShipAddress_State = "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", _rec.ShipAddress_State)
                            columnnamesSQL = $"{columnnamesSQL},ShipAddress_State"
                            valuesSQL = $"{valuesSQL},@ShipAddress_State"
                        End If
                        If Not _rec.ShipAddress_PostalCode = "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", _rec.ShipAddress_PostalCode)
                            columnnamesSQL = $"{columnnamesSQL},ShipAddress_PostalCode"
                            valuesSQL = $"{valuesSQL},@ShipAddress_PostalCode"
                        End If
                        If Not _rec.ShipAddress_Country = "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", _rec.ShipAddress_Country)
                            columnnamesSQL = $"{columnnamesSQL},ShipAddress_Country"
                            valuesSQL = $"{valuesSQL},@ShipAddress_Country"
                        End If
                        If Not _rec.ShipAddress_Note = "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", _rec.ShipAddress_Note)
                            columnnamesSQL = $"{columnnamesSQL},ShipAddress_Note"
                            valuesSQL = $"{valuesSQL},@ShipAddress_Note"
                        End If
                        ' A Boolean parameter is sent as bit, so "true" is stored as 1 and "false"
                        ' as 0.
                        If Not _rec.IsPending = "" Then
                            .Parameters.AddWithValue("@IsPending", Convert.ToBoolean(_rec.IsPending))
                            columnnamesSQL = $"{columnnamesSQL},IsPending"
                            valuesSQL = $"{valuesSQL},@IsPending"
                        End If
                        If Not _rec.IsFinanceCharge = "" Then
                            .Parameters.AddWithValue("@IsFinanceCharge", Convert.ToBoolean(_rec.IsFinanceCharge))
                            columnnamesSQL = $"{columnnamesSQL},IsFinanceCharge"
                            valuesSQL = $"{valuesSQL},@IsFinanceCharge"
                        End If
                        If Not _rec.PONumber = "" Then
                            .Parameters.AddWithValue("@PONumber", _rec.PONumber)
                            columnnamesSQL = $"{columnnamesSQL},PONumber"
                            valuesSQL = $"{valuesSQL},@PONumber"
                        End If
                        If Not _rec.TermsRef_ListID = "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", _rec.TermsRef_ListID)
                            columnnamesSQL = $"{columnnamesSQL},TermsRef_ListID"
                            valuesSQL = $"{valuesSQL},@TermsRef_ListID"
                        End If
                        If Not _rec.TermsRef_FullName = "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", _rec.TermsRef_FullName)
                            columnnamesSQL = $"{columnnamesSQL},TermsRef_FullName"
                            valuesSQL = $"{valuesSQL},@TermsRef_FullName"
                        End If
                        If Not _rec.DueDate = "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(_rec.DueDate))
                            columnnamesSQL = $"{columnnamesSQL},DueDate"
                            valuesSQL = $"{valuesSQL},@DueDate"
                        End If
                        If Not _rec.SalesRepRef_ListID = "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", _rec.SalesRepRef_ListID)
                            columnnamesSQL = $"{columnnamesSQL},SalesRepRef_ListID"
                            valuesSQL = $"{valuesSQL},@SalesRepRef_ListID"
                        End If
                        If Not _rec.SalesRepRef_FullName = "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", _rec.SalesRepRef_FullName)
                            columnnamesSQL = $"{columnnamesSQL},SalesRepRef_FullName"
                            valuesSQL = $"{valuesSQL},@SalesRepRef_FullName"
                        End If
                        If Not _rec.FOB = "" Then
                            .Parameters.AddWithValue("@FOB", _rec.FOB)
                            columnnamesSQL = $"{columnnamesSQL},FOB"
                            valuesSQL = $"{valuesSQL},@FOB"
                        End If
                        If Not _rec.ShipDate = "" Then
                            .Parameters.AddWithValue("@ShipDate", Convert.ToDateTime(_rec.ShipDate))
                            columnnamesSQL = $"{columnnamesSQL},ShipDate"
                            valuesSQL = $"{valuesSQL},@ShipDate"
                        End If
                        If Not _rec.ShipMethodRef_ListID = "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", _rec.ShipMethodRef_ListID)
                            columnnamesSQL = $"{columnnamesSQL},ShipMethodRef_ListID"
                            valuesSQL = $"{valuesSQL},@ShipMethodRef_ListID"
                        End If
                        If Not _rec.ShipMethodRef_FullName = "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", _rec.ShipMethodRef_FullName)
                            columnnamesSQL = $"{columnnamesSQL},ShipMethodRef_FullName"
                            valuesSQL = $"{valuesSQL},@ShipMethodRef_FullName"
                        End If
                        ' Subtotal "1500.00" parsed with the invariant culture gives the Decimal
                        ' 1500.00, and AddWithValue infers a decimal parameter from it.
                        If Not _rec.Subtotal = "" Then
                            .Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(_rec.Subtotal, Globalization.CultureInfo.InvariantCulture))
                            columnnamesSQL = $"{columnnamesSQL},Subtotal"
                            valuesSQL = $"{valuesSQL},@Subtotal"
                        End If
                        If Not _rec.ItemSalesTaxRef_ListID = "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", _rec.ItemSalesTaxRef_ListID)
                            columnnamesSQL = $"{columnnamesSQL},ItemSalesTaxRef_ListID"
                            valuesSQL = $"{valuesSQL},@ItemSalesTaxRef_ListID"
                        End If
                        If Not _rec.ItemSalesTaxRef_FullName = "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", _rec.ItemSalesTaxRef_FullName)
                            columnnamesSQL = $"{columnnamesSQL},ItemSalesTaxRef_FullName"
                            valuesSQL = $"{valuesSQL},@ItemSalesTaxRef_FullName"
                        End If
                        If Not _rec.SalesTaxPercentage = "" Then
                            .Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(_rec.SalesTaxPercentage, Globalization.CultureInfo.InvariantCulture))
                            columnnamesSQL = $"{columnnamesSQL},SalesTaxPercentage"
                            valuesSQL = $"{valuesSQL},@SalesTaxPercentage"
                        End If
                        If Not _rec.SalesTaxTotal = "" Then
                            .Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(_rec.SalesTaxTotal, Globalization.CultureInfo.InvariantCulture))
                            columnnamesSQL = $"{columnnamesSQL},SalesTaxTotal"
                            valuesSQL = $"{valuesSQL},@SalesTaxTotal"
                        End If
                        If Not _rec.AppliedAmount = "" Then
                            .Parameters.AddWithValue("@AppliedAmount", Convert.ToDecimal(_rec.AppliedAmount, Globalization.CultureInfo.InvariantCulture))
                            columnnamesSQL = $"{columnnamesSQL},AppliedAmount"
                            valuesSQL = $"{valuesSQL},@AppliedAmount"
                        End If
                        If Not _rec.BalanceRemaining = "" Then
                            .Parameters.AddWithValue("@BalanceRemaining", Convert.ToDecimal(_rec.BalanceRemaining, Globalization.CultureInfo.InvariantCulture))
                            columnnamesSQL = $"{columnnamesSQL},BalanceRemaining"
                            valuesSQL = $"{valuesSQL},@BalanceRemaining"
                        End If
                        If Not _rec.CurrencyRef_ListID = "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", _rec.CurrencyRef_ListID)
                            columnnamesSQL = $"{columnnamesSQL},CurrencyRef_ListID"
                            valuesSQL = $"{valuesSQL},@CurrencyRef_ListID"
                        End If
                        If Not _rec.CurrencyRef_FullName = "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", _rec.CurrencyRef_FullName)
                            columnnamesSQL = $"{columnnamesSQL},CurrencyRef_FullName"
                            valuesSQL = $"{valuesSQL},@CurrencyRef_FullName"
                        End If
                        ' ExchangeRate is read with the invariant culture, as in the UPDATE
                        ' branch, so "1,25" gives 125 here too.
                        If Not _rec.ExchangeRate = "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(_rec.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            columnnamesSQL = $"{columnnamesSQL},ExchangeRate"
                            valuesSQL = $"{valuesSQL},@ExchangeRate"
                        End If
                        If Not _rec.BalRemainingInHomeCurrency = "" Then
                            .Parameters.AddWithValue("@BalRemainingInHomeCurrency", Convert.ToDecimal(_rec.BalRemainingInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            columnnamesSQL = $"{columnnamesSQL},BalRemainingInHomeCurrency"
                            valuesSQL = $"{valuesSQL},@BalRemainingInHomeCurrency"
                        End If
                        If Not _rec.Memo = "" Then
                            .Parameters.AddWithValue("@Memo", _rec.Memo)
                            columnnamesSQL = $"{columnnamesSQL},Memo"
                            valuesSQL = $"{valuesSQL},@Memo"
                        End If
                        If Not _rec.IsPaid = "" Then
                            .Parameters.AddWithValue("@IsPaid", Convert.ToBoolean(_rec.IsPaid))
                            columnnamesSQL = $"{columnnamesSQL},IsPaid"
                            valuesSQL = $"{valuesSQL},@IsPaid"
                        End If
                        If Not _rec.CustomerMsgRef_ListID = "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", _rec.CustomerMsgRef_ListID)
                            columnnamesSQL = $"{columnnamesSQL},CustomerMsgRef_ListID"
                            valuesSQL = $"{valuesSQL},@CustomerMsgRef_ListID"
                        End If
                        If Not _rec.CustomerMsgRef_FullName = "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", _rec.CustomerMsgRef_FullName)
                            columnnamesSQL = $"{columnnamesSQL},CustomerMsgRef_FullName"
                            valuesSQL = $"{valuesSQL},@CustomerMsgRef_FullName"
                        End If
                        If Not _rec.IsToBePrinted = "" Then
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(_rec.IsToBePrinted))
                            columnnamesSQL = $"{columnnamesSQL},IsToBePrinted"
                            valuesSQL = $"{valuesSQL},@IsToBePrinted"
                        End If
                        If Not _rec.IsToBeEmailed = "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(_rec.IsToBeEmailed))
                            columnnamesSQL = $"{columnnamesSQL},IsToBeEmailed"
                            valuesSQL = $"{valuesSQL},@IsToBeEmailed"
                        End If
                        If Not _rec.IsTaxIncluded = "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(_rec.IsTaxIncluded))
                            columnnamesSQL = $"{columnnamesSQL},IsTaxIncluded"
                            valuesSQL = $"{valuesSQL},@IsTaxIncluded"
                        End If
                        If Not _rec.CustSalesTaxCodeRef_ListID = "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", _rec.CustSalesTaxCodeRef_ListID)
                            columnnamesSQL = $"{columnnamesSQL},CustSalesTaxCodeRef_ListID"
                            valuesSQL = $"{valuesSQL},@CustSalesTaxCodeRef_ListID"
                        End If
                        If Not _rec.CustSalesTaxCodeRef_FullName = "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", _rec.CustSalesTaxCodeRef_FullName)
                            columnnamesSQL = $"{columnnamesSQL},CustSalesTaxCodeRef_FullName"
                            valuesSQL = $"{valuesSQL},@CustSalesTaxCodeRef_FullName"
                        End If
                        If Not _rec.SuggestedDiscountAmount = "" Then
                            .Parameters.AddWithValue("@SuggestedDiscountAmount", Convert.ToDecimal(_rec.SuggestedDiscountAmount, Globalization.CultureInfo.InvariantCulture))
                            columnnamesSQL = $"{columnnamesSQL},SuggestedDiscountAmount"
                            valuesSQL = $"{valuesSQL},@SuggestedDiscountAmount"
                        End If
                        If Not _rec.SuggestedDiscountDate = "" Then
                            .Parameters.AddWithValue("@SuggestedDiscountDate", Convert.ToDateTime(_rec.SuggestedDiscountDate))
                            columnnamesSQL = $"{columnnamesSQL},SuggestedDiscountDate"
                            valuesSQL = $"{valuesSQL},@SuggestedDiscountDate"
                        End If
                        If Not _rec.Other = "" Then
                            .Parameters.AddWithValue("@Other", _rec.Other)
                            columnnamesSQL = $"{columnnamesSQL},Other"
                            valuesSQL = $"{valuesSQL},@Other"
                        End If
                        ' ExternalGUID is inserted as text. A value the server cannot convert to
                        ' the column's type fails the INSERT at execution, and the Catch logs it.
                        If Not _rec.ExternalGUID = "" Then
                            .Parameters.AddWithValue("@ExternalGUID", _rec.ExternalGUID)
                            columnnamesSQL = $"{columnnamesSQL},ExternalGUID"
                            valuesSQL = $"{valuesSQL},@ExternalGUID"
                        End If
                        ' The custom fields insert as plain text; an empty one is left out of both
                        ' lists.
                        If Not _rec.CustomField1 = "" Then
                            .Parameters.AddWithValue("@CustomField1", _rec.CustomField1)
                            columnnamesSQL = $"{columnnamesSQL},CustomField1"
                            valuesSQL = $"{valuesSQL},@CustomField1"
                        End If
                        If Not _rec.CustomField2 = "" Then
                            .Parameters.AddWithValue("@CustomField2", _rec.CustomField2)
                            columnnamesSQL = $"{columnnamesSQL},CustomField2"
                            valuesSQL = $"{valuesSQL},@CustomField2"
                        End If
                        If Not _rec.CustomField3 = "" Then
                            .Parameters.AddWithValue("@CustomField3", _rec.CustomField3)
                            columnnamesSQL = $"{columnnamesSQL},CustomField3"
                            valuesSQL = $"{valuesSQL},@CustomField3"
                        End If
                        If Not _rec.CustomField4 = "" Then
                            .Parameters.AddWithValue("@CustomField4", _rec.CustomField4)
                            columnnamesSQL = $"{columnnamesSQL},CustomField4"
                            valuesSQL = $"{valuesSQL},@CustomField4"
                        End If
                        If Not _rec.CustomField5 = "" Then
                            .Parameters.AddWithValue("@CustomField5", _rec.CustomField5)
                            columnnamesSQL = $"{columnnamesSQL},CustomField5"
                            valuesSQL = $"{valuesSQL},@CustomField5"
                        End If
                        If Not _rec.CustomField6 = "" Then
                            .Parameters.AddWithValue("@CustomField6", _rec.CustomField6)
                            columnnamesSQL = $"{columnnamesSQL},CustomField6"
                            valuesSQL = $"{valuesSQL},@CustomField6"
                        End If
                        If Not _rec.CustomField7 = "" Then
                            .Parameters.AddWithValue("@CustomField7", _rec.CustomField7)
                            columnnamesSQL = $"{columnnamesSQL},CustomField7"
                            valuesSQL = $"{valuesSQL},@CustomField7"
                        End If
                        If Not _rec.CustomField8 = "" Then
                            .Parameters.AddWithValue("@CustomField8", _rec.CustomField8)
                            columnnamesSQL = $"{columnnamesSQL},CustomField8"
                            valuesSQL = $"{valuesSQL},@CustomField8"
                        End If
                        If Not _rec.CustomField9 = "" Then
                            .Parameters.AddWithValue("@CustomField9", _rec.CustomField9)
                            columnnamesSQL = $"{columnnamesSQL},CustomField9"
                            valuesSQL = $"{valuesSQL},@CustomField9"
                        End If
                        If Not _rec.CustomField10 = "" Then
                            .Parameters.AddWithValue("@CustomField10", _rec.CustomField10)
                            columnnamesSQL = $"{columnnamesSQL},CustomField10"
                            valuesSQL = $"{valuesSQL},@CustomField10"
                        End If
                        If Not _rec.CustomField11 = "" Then
                            .Parameters.AddWithValue("@CustomField11", _rec.CustomField11)
                            columnnamesSQL = $"{columnnamesSQL},CustomField11"
                            valuesSQL = $"{valuesSQL},@CustomField11"
                        End If
                        If Not _rec.CustomField12 = "" Then
                            .Parameters.AddWithValue("@CustomField12", _rec.CustomField12)
                            columnnamesSQL = $"{columnnamesSQL},CustomField12"
                            valuesSQL = $"{valuesSQL},@CustomField12"
                        End If
                        If Not _rec.CustomField13 = "" Then
                            .Parameters.AddWithValue("@CustomField13", _rec.CustomField13)
                            columnnamesSQL = $"{columnnamesSQL},CustomField13"
                            valuesSQL = $"{valuesSQL},@CustomField13"
                        End If
                        If Not _rec.CustomField14 = "" Then
                            .Parameters.AddWithValue("@CustomField14", _rec.CustomField14)
                            columnnamesSQL = $"{columnnamesSQL},CustomField14"
                            valuesSQL = $"{valuesSQL},@CustomField14"
                        End If
                        If Not _rec.CustomField15 = "" Then
                            .Parameters.AddWithValue("@CustomField15", _rec.CustomField15)
                            columnnamesSQL = $"{columnnamesSQL},CustomField15"
                            valuesSQL = $"{valuesSQL},@CustomField15"
                        End If
                        ' UserData is the last possible column. With only TxnID and UserData set,
                        ' the text becomes "INSERT INTO invoice ( TxnID,UserData ) VALUES (
                        ' @TxnID,@UserData )".
                        If Not _rec.UserData = "" Then
                            .Parameters.AddWithValue("@UserData", _rec.UserData)
                            columnnamesSQL = $"{columnnamesSQL},UserData"
                            valuesSQL = $"{valuesSQL},@UserData"
                        End If

                        ' Columns left out because their source field was empty take the table's
                        ' default or NULL in the new row.
                        mySQL = $"{mySQL}{columnnamesSQL} ) VALUES ( {valuesSQL} )"
                        ' The connection is attached after the text is complete, as in the UPDATE
                        ' branch. Nothing runs until ExecuteNonQuery below.
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = mySQL
                    End With
                    ' If the server rejects the INSERT, control goes to the Catch, and gRowsAdded
                    ' is not incremented.
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    ' gRowsAdded rises only after the insert succeeds, so invoices that fail
                    ' conversion or the insert are not counted.
                    gRowsAdded += 1
                End If

            Catch ex As Exception
                ' A failure is logged with the invoice's TxnID and recorded through NewError, and
                ' then the loop continues. One bad record never stops the rest of the batch or the
                ' sub-table passes.
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                ' The message embeds the raw TxnID, so a Nothing TxnID appears as empty text after
                ' "TxnID:". gError and gMyName are passed through to the logger.
                glog.LogEntry(gError, $"Error Populating Sql Sever db. Invoice TxnID:{_rec.TxnID}. {ex.Message}", gMyName, False)
                ' NewError receives the table name held in TableNameQB and the exception text, so
                ' each failed invoice yields both a log line and this error record.
                NewError(TableNameQB, "Populating Sql Sever", ex.Message, "", Nothing)
            End Try
        Next

        ' With sub-table population off, only invoice rows are written, and child rows already in
        ' the database stay as they are.
        If gSupportSubTablesPopulate = False Then
            Exit Sub
        End If
        ' Each child table is written in its own pass over every invoice, and all passes start
        ' only after every invoice row is written. The order is linked transactions, then lines,
        ' then line groups. A cancel during a later pass leaves the replacements made by earlier
        ' passes in place.
        For Each _rec As Invoice In _invoiceList
            ' The Count check sits outside the Try, so linkedTxnList must not be Nothing. A
            ' Nothing list raises out of this method instead of being logged, and the remaining
            ' invoices and passes are not run. An empty list runs only the delete, so an invoice
            ' that now has no linked transactions loses its old rows.
            If _rec.linkedTxnList.Count > 0 Then
                Try
                    ' Cancel is checked before BEGIN TRANSACTION, so leaving here never leaves a
                    ' transaction open. Exit Sub also skips the line and group passes.
                    If gCancel = True Then
                        RaiseEvent CancelEvent() : Exit Sub
                    End If
                    ' Replacing is delete-then-insert in one transaction. If the third of five
                    ' inserts fails, the last three are never attempted, the delete and the first
                    ' two new rows are rolled back, and the invoice keeps its old rows. The Catch
                    ' then logs the failure under the invoice's TxnID.
                    ExecSQLServerTxnText("BEGIN TRANSACTION")
                    ' This runs inside the transaction and before the first insert, keyed by the
                    ' invoice's TxnID. If it throws, the Catch rolls back and logs, just as for a
                    ' failed insert.
                    DeleteChildRecordFromDB("linkedtxnret", _rec.TxnID)
                    ' This is raised once for each invoice that has linked transactions. Invoices
                    ' with an empty list raise no event in this pass.
                    RaiseEvent StatusEvent(String.Format("Sending to database: LinkedTxn"))
                    ' recordNum and totalRecords restart for each invoice, so RecordEvent reports
                    ' progress within one invoice's list. An invoice with 3 linked transactions
                    ' raises 1/3, 2/3 and 3/3.
                    Dim recordNum As Long = 0
                    Dim totalRecords As Long = _rec.linkedTxnList.Count
                    ' Children are inserted in list order, one statement each.
                    For Each _childrec As LinkedTxn In _rec.linkedTxnList
                        recordNum += 1
                        RaiseEvent RecordEvent(recordNum, totalRecords)
                        ' These resets matter only when the child's TxnID is empty; otherwise
                        ' TxnID assigns and restarts both lists itself.
                        columnnamesSQL = ""
                        valuesSQL = ""
                        mySQL = $"INSERT INTO linkedtxnret ( "
                        ' Each child gets its own command, so parameter names such as @TxnID can
                        ' repeat from child to child without clashing.
                        commandSQL = New SqlCommand
                        With commandSQL
                            .Parameters.Clear()
                            If Not _childrec.TxnID = "" Then
                                .Parameters.AddWithValue("@TxnID", _childrec.TxnID)
                                ' Like the invoice INSERT, TxnID opens the column list without a
                                ' comma, so every linked transaction needs a non-empty TxnID or
                                ' its statement fails.
                                columnnamesSQL = $"TxnID"
                                valuesSQL = $"@TxnID"
                            End If
                            ' TxnType, RefNumber and LinkType are stored as the text given. Only
                            ' TxnDate and Amount are converted in this INSERT.
                            If Not _childrec.TxnType = "" Then
                                .Parameters.AddWithValue("@TxnType", _childrec.TxnType)
                                columnnamesSQL = $"{columnnamesSQL},TxnType"
                                valuesSQL = $"{valuesSQL},@TxnType"
                            End If
                            ' TxnDate is parsed with the current culture. A text that fails ends
                            ' this invoice's linked-transaction loop and sends control to the
                            ' Catch.
                            If Not _childrec.TxnDate = "" Then
                                .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_childrec.TxnDate))
                                columnnamesSQL = $"{columnnamesSQL},TxnDate"
                                valuesSQL = $"{valuesSQL},@TxnDate"
                            End If
                            If Not _childrec.RefNumber = "" Then
                                .Parameters.AddWithValue("@RefNumber", _childrec.RefNumber)
                                columnnamesSQL = $"{columnnamesSQL},RefNumber"
                                valuesSQL = $"{valuesSQL},@RefNumber"
                            End If
                            If Not _childrec.LinkType = "" Then
                                .Parameters.AddWithValue("@LinkType", _childrec.LinkType)
                                columnnamesSQL = $"{columnnamesSQL},LinkType"
                                valuesSQL = $"{valuesSQL},@LinkType"
                            End If
                            If Not _childrec.Amount = "" Then
                                ' Amount is read with the invariant culture's decimal separator,
                                ' like the invoice amounts.
                                .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_childrec.Amount, Globalization.CultureInfo.InvariantCulture))
                                columnnamesSQL = $"{columnnamesSQL},Amount"
                                valuesSQL = $"{valuesSQL},@Amount"
                            End If

                            ' PARENT_IDKEY comes from the child record itself; nothing here copies
                            ' the invoice's TxnID into it. The parent link therefore depends on
                            ' whatever value the child already holds.
                            If Not _childrec.PARENT_IDKEY = "" Then
                                .Parameters.AddWithValue("@PARENT_IDKEY", _childrec.PARENT_IDKEY)
                                columnnamesSQL = $"{columnnamesSQL},PARENT_IDKEY"
                                valuesSQL = $"{valuesSQL},@PARENT_IDKEY"
                            End If
                            ' A SeqNum of -1 means not set and leaves the column out. The value is
                            ' sent as text, so 3 goes as "3", and SQL Server converts it to the
                            ' column's type.
                            If Not _childrec.SeqNum = -1 Then
                                .Parameters.AddWithValue("@SeqNum", _childrec.SeqNum.ToString)
                                columnnamesSQL = $"{columnnamesSQL},SeqNum"
                                valuesSQL = $"{valuesSQL},@SeqNum"
                            End If

                            ' For a child with TxnID, TxnType and SeqNum 0, the text becomes
                            ' "INSERT INTO linkedtxnret ( TxnID,TxnType,SeqNum ) VALUES (
                            ' @TxnID,@TxnType,@SeqNum )". SeqNum 0 is included, because only -1 is
                            ' skipped.
                            mySQL = $"{mySQL}{columnnamesSQL} ) VALUES ( {valuesSQL} )"
                            .Connection = oConnSQL
                            .CommandType = CommandType.Text
                            .CommandText = mySQL
                        End With
                        commandSQL.ExecuteNonQuery()
                        commandSQL.Dispose()
                    Next
                    ' COMMIT runs only after every child insert has returned. It is the last step
                    ' in the Try, so any exception before it leaves the open transaction to the
                    ' Catch's rollback.
                    ExecSQLServerTxnText("COMMIT TRANSACTION")
                Catch ex As Exception
                    ' A failure ends this invoice's linked-transaction loop only. It is logged
                    ' under the invoice's TxnID, and the next invoice is processed.
                    If commandSQL IsNot Nothing Then commandSQL.Dispose()
                    ' The rollback runs before the failure is logged and recorded, so the database
                    ' is restored first.
                    RollbackSQLServerTxn()
                    glog.LogEntry(gError, $"Error Populating Sql Sever db. LinkedTxnRet TxnID:{_rec.TxnID}. {ex.Message}", gMyName, False)
                    NewError(TableNameQB, "Populating Sql Sever", ex.Message, "", Nothing)
                End Try
            Else
                ' This delete sits outside both the Try and any transaction, and no cancel check
                ' runs before it. An exception here leaves the method, and the remaining invoices
                ' and passes are not processed.
                DeleteChildRecordFromDB("linkedtxnret", _rec.TxnID)
            End If


        Next

        ' Second child pass: invoice lines. It starts only after the linked-transaction pass has
        ' finished for every invoice.
        For Each _rec As Invoice In _invoiceList
            ' As with the linked transactions, this Count check is outside the Try, so
            ' invoiceLineRetList must not be Nothing. An empty list runs only the delete, so any
            ' lines already stored for the invoice are removed.
            If _rec.invoiceLineRetList.Count > 0 Then
                Try
                    ' Cancel is checked only for invoices that have lines, right before their
                    ' delete, so the delete and inserts for one invoice are never interrupted
                    ' part-way by a cancel.
                    If gCancel = True Then
                        RaiseEvent CancelEvent() : Exit Sub
                    End If
                    ' This pass raises no StatusEvent or RecordEvent. The last values listeners
                    ' received are therefore the ones raised by the linked-transaction pass.
                    ExecSQLServerTxnText("BEGIN TRANSACTION")
                    ' The invoice's lines are cleared by its TxnID inside the transaction, before
                    ' the first new line is inserted.
                    DeleteChildRecordFromDB("invoicelineret", _rec.TxnID)
                    ' Lines are inserted in list order, with no per-line progress event.
                    For Each _childrec As InvoiceLineRet In _rec.invoiceLineRetList
                        columnnamesSQL = ""
                        valuesSQL = ""
                        mySQL = $"INSERT INTO invoicelineret ( "
                        commandSQL = New SqlCommand
                        With commandSQL
                            .Parameters.Clear()
                            If Not _childrec.TxnLineID = "" Then
                                .Parameters.AddWithValue("@TxnLineID", _childrec.TxnLineID)
                                ' TxnLineID opens the column list without a comma, so every line
                                ' needs a non-empty TxnLineID for its INSERT to be valid.
                                columnnamesSQL = $"TxnLineID"
                                valuesSQL = $"@TxnLineID"
                            End If
                            ' ItemRef and the other reference pairs are checked separately, as in
                            ' the invoice row, so a line can be stored with a ListID and no
                            ' FullName.
                            If Not _childrec.ItemRef_ListID = "" Then
                                .Parameters.AddWithValue("@ItemRef_ListID", _childrec.ItemRef_ListID)
                                columnnamesSQL = $"{columnnamesSQL},ItemRef_ListID"
                                valuesSQL = $"{valuesSQL},@ItemRef_ListID"
                            End If
                            If Not _childrec.ItemRef_FullName = "" Then
                                .Parameters.AddWithValue("@ItemRef_FullName", _childrec.ItemRef_FullName)
                                columnnamesSQL = $"{columnnamesSQL},ItemRef_FullName"
                                valuesSQL = $"{valuesSQL},@ItemRef_FullName"
                            End If
                            If Not _childrec.Desc = "" Then
                                .Parameters.AddWithValue("@FooDesc", _childrec.Desc)
                                ' Desc is a T-SQL keyword, so the column name is bracketed. The
                                ' parameter name only has to match its own use in the VALUES list,
                                ' not the column name.
                                columnnamesSQL = $"{columnnamesSQL},[Desc]"
                                valuesSQL = $"{valuesSQL},@FooDesc"
                            End If
                            ' Quantity is parsed with the invariant culture: "2.5" is 2.5, while
                            ' "2,5" becomes 25 because the comma reads as a thousands separator.
                            If Not _childrec.Quantity = "" Then
                                .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(_childrec.Quantity, Globalization.CultureInfo.InvariantCulture))
                                columnnamesSQL = $"{columnnamesSQL},Quantity"
                                valuesSQL = $"{valuesSQL},@Quantity"
                            End If
                            If Not _childrec.UnitOfMeasure = "" Then
                                .Parameters.AddWithValue("@UnitOfMeasure", _childrec.UnitOfMeasure)
                                columnnamesSQL = $"{columnnamesSQL},UnitOfMeasure"
                                valuesSQL = $"{valuesSQL},@UnitOfMeasure"
                            End If
                            If Not _childrec.OverrideUOMSetRef_ListID = "" Then
                                .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", _childrec.OverrideUOMSetRef_ListID)
                                columnnamesSQL = $"{columnnamesSQL},OverrideUOMSetRef_ListID"
                                valuesSQL = $"{valuesSQL},@OverrideUOMSetRef_ListID"
                            End If
                            If Not _childrec.OverrideUOMSetRef_FullName = "" Then
                                .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", _childrec.OverrideUOMSetRef_FullName)
                                columnnamesSQL = $"{columnnamesSQL},OverrideUOMSetRef_FullName"
                                valuesSQL = $"{valuesSQL},@OverrideUOMSetRef_FullName"
                            End If
                            ' Rate is parsed like the invoice amounts. An unreadable value stops
                            ' this invoice's line loop.
                            If Not _childrec.Rate = "" Then
                                .Parameters.AddWithValue("@Rate", Convert.ToDecimal(_childrec.Rate, Globalization.CultureInfo.InvariantCulture))
                                columnnamesSQL = $"{columnnamesSQL},Rate"
                                valuesSQL = $"{valuesSQL},@Rate"
                            End If
                            ' RatePercent is sent as the number given: "10" is 10, not 0.10.
                            If Not _childrec.RatePercent = "" Then
                                .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(_childrec.RatePercent, Globalization.CultureInfo.InvariantCulture))
                                columnnamesSQL = $"{columnnamesSQL},RatePercent"
                                valuesSQL = $"{valuesSQL},@RatePercent"
                            End If
                            If Not _childrec.ClassRef_ListID = "" Then
                                .Parameters.AddWithValue("@ClassRef_ListID", _childrec.ClassRef_ListID)
                                columnnamesSQL = $"{columnnamesSQL},ClassRef_ListID"
                                valuesSQL = $"{valuesSQL},@ClassRef_ListID"
                            End If
                            If Not _childrec.ClassRef_FullName = "" Then
                                .Parameters.AddWithValue("@ClassRef_FullName", _childrec.ClassRef_FullName)
                                columnnamesSQL = $"{columnnamesSQL},ClassRef_FullName"
                                valuesSQL = $"{valuesSQL},@ClassRef_FullName"
                            End If
                            ' Amount and TaxAmount are each parsed on their own. Neither is
                            ' computed from Quantity and Rate.
                            If Not _childrec.Amount = "" Then
                                .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_childrec.Amount, Globalization.CultureInfo.InvariantCulture))
                                columnnamesSQL = $"{columnnamesSQL},Amount"
                                valuesSQL = $"{valuesSQL},@Amount"
                            End If
                            If Not _childrec.TaxAmount = "" Then
                                .Parameters.AddWithValue("@TaxAmount", Convert.ToDecimal(_childrec.TaxAmount, Globalization.CultureInfo.InvariantCulture))
                                columnnamesSQL = $"{columnnamesSQL},TaxAmount"
                                valuesSQL = $"{valuesSQL},@TaxAmount"
                            End If
                            ' The site and site-location references are written part by part, like
                            ' the other reference pairs.
                            If Not _childrec.InvSiteRef_ListID = "" Then
                                .Parameters.AddWithValue("@InvSiteRef_ListID", _childrec.InvSiteRef_ListID)
                                columnnamesSQL = $"{columnnamesSQL},InvSiteRef_ListID"
                                valuesSQL = $"{valuesSQL},@InvSiteRef_ListID"
                            End If
                            If Not _childrec.InvSiteRef_FullName = "" Then
                                .Parameters.AddWithValue("@InvSiteRef_FullName", _childrec.InvSiteRef_FullName)
                                columnnamesSQL = $"{columnnamesSQL},InvSiteRef_FullName"
                                valuesSQL = $"{valuesSQL},@InvSiteRef_FullName"
                            End If
                            If Not _childrec.InvSiteLocRef_ListID = "" Then
                                .Parameters.AddWithValue("@InvSiteLocRef_ListID", _childrec.InvSiteLocRef_ListID)
                                columnnamesSQL = $"{columnnamesSQL},InvSiteLocRef_ListID"
                                valuesSQL = $"{valuesSQL},@InvSiteLocRef_ListID"
                            End If
                            If Not _childrec.InvSiteLocRef_FullName = "" Then
                                .Parameters.AddWithValue("@InvSiteLocRef_FullName", _childrec.InvSiteLocRef_FullName)
                                columnnamesSQL = $"{columnnamesSQL},InvSiteLocRef_FullName"
                                valuesSQL = $"{valuesSQL},@InvSiteLocRef_FullName"
                            End If
                            ' SerialNumber and LotNumber are plain text and are sent unchanged.
                            If Not _childrec.SerialNumber = "" Then
                                .Parameters.AddWithValue("@SerialNumber", _childrec.SerialNumber)
                                columnnamesSQL = $"{columnnamesSQL},SerialNumber"
                                valuesSQL = $"{valuesSQL},@SerialNumber"
                            End If
                            If Not _childrec.LotNumber = "" Then
                                .Parameters.AddWithValue("@LotNumber", _childrec.LotNumber)
                                columnnamesSQL = $"{columnnamesSQL},LotNumber"
                                valuesSQL = $"{valuesSQL},@LotNumber"
                            End If
                            If Not _childrec.ServiceDate = "" Then
                                ' ServiceDate is parsed with the current culture like the invoice
                                ' dates. A value that fails here ends this invoice's line loop and
                                ' leaves the lines inserted so far.
                                .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(_childrec.ServiceDate))
                                columnnamesSQL = $"{columnnamesSQL},ServiceDate"
                                valuesSQL = $"{valuesSQL},@ServiceDate"
                            End If
                            ' The sales tax code reference pair follows the same per-field rule as
                            ' the other references.
                            If Not _childrec.SalesTaxCodeRef_ListID = "" Then
                                .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", _childrec.SalesTaxCodeRef_ListID)
                                columnnamesSQL = $"{columnnamesSQL},SalesTaxCodeRef_ListID"
                                valuesSQL = $"{valuesSQL},@SalesTaxCodeRef_ListID"
                            End If
                            If Not _childrec.SalesTaxCodeRef_FullName = "" Then
                                .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", _childrec.SalesTaxCodeRef_FullName)
                                columnnamesSQL = $"{columnnamesSQL},SalesTaxCodeRef_FullName"
                                valuesSQL = $"{valuesSQL},@SalesTaxCodeRef_FullName"
                            End If
                            If Not _childrec.IsTaxable = "" Then
                                ' IsTaxable accepts only "true" or "false". Any other text throws,
                                ' and the lines after this one for the invoice are not inserted.
                                .Parameters.AddWithValue("@IsTaxable", Convert.ToBoolean(_childrec.IsTaxable))
                                columnnamesSQL = $"{columnnamesSQL},IsTaxable"
                                valuesSQL = $"{valuesSQL},@IsTaxable"
                            End If
                            ' Other1 and Other2 are free text, each written only when non-empty.
                            If Not _childrec.Other1 = "" Then
                                .Parameters.AddWithValue("@Other1", _childrec.Other1)
                                columnnamesSQL = $"{columnnamesSQL},Other1"
                                valuesSQL = $"{valuesSQL},@Other1"
                            End If
                            If Not _childrec.Other2 = "" Then
                                .Parameters.AddWithValue("@Other2", _childrec.Other2)
                                columnnamesSQL = $"{columnnamesSQL},Other2"
                                valuesSQL = $"{valuesSQL},@Other2"
                            End If
                            ' LinkToTxn_TxnID and LinkToTxn_TxnLineID are checked independently,
                            ' so either can be stored without the other.
                            If Not _childrec.LinkToTxn_TxnID = "" Then
                                .Parameters.AddWithValue("@LinkToTxn_TxnID", _childrec.LinkToTxn_TxnID)
                                columnnamesSQL = $"{columnnamesSQL},LinkToTxn_TxnID"
                                valuesSQL = $"{valuesSQL},@LinkToTxn_TxnID"
                            End If
                            If Not _childrec.LinkToTxn_TxnLineID = "" Then
                                .Parameters.AddWithValue("@LinkToTxn_TxnLineID", _childrec.LinkToTxn_TxnLineID)
                                columnnamesSQL = $"{columnnamesSQL},LinkToTxn_TxnLineID"
                                valuesSQL = $"{valuesSQL},@LinkToTxn_TxnLineID"
                            End If
                            ' The line custom fields are plain text, with the same skip-if-empty
                            ' rule as the invoice's.
                            If Not _childrec.CustomField1 = "" Then
                                .Parameters.AddWithValue("@CustomField1", _childrec.CustomField1)
                                columnnamesSQL = $"{columnnamesSQL},CustomField1"
                                valuesSQL = $"{valuesSQL},@CustomField1"
                            End If
                            If Not _childrec.CustomField2 = "" Then
                                .Parameters.AddWithValue("@CustomField2", _childrec.CustomField2)
                                columnnamesSQL = $"{columnnamesSQL},CustomField2"
                                valuesSQL = $"{valuesSQL},@CustomField2"
                            End If
                            If Not _childrec.CustomField3 = "" Then
                                .Parameters.AddWithValue("@CustomField3", _childrec.CustomField3)
                                columnnamesSQL = $"{columnnamesSQL},CustomField3"
                                valuesSQL = $"{valuesSQL},@CustomField3"
                            End If
                            If Not _childrec.CustomField4 = "" Then
                                .Parameters.AddWithValue("@CustomField4", _childrec.CustomField4)
                                columnnamesSQL = $"{columnnamesSQL},CustomField4"
                                valuesSQL = $"{valuesSQL},@CustomField4"
                            End If
                            If Not _childrec.CustomField5 = "" Then
                                .Parameters.AddWithValue("@CustomField5", _childrec.CustomField5)
                                columnnamesSQL = $"{columnnamesSQL},CustomField5"
                                valuesSQL = $"{valuesSQL},@CustomField5"
                            End If
                            If Not _childrec.CustomField6 = "" Then
                                .Parameters.AddWithValue("@CustomField6", _childrec.CustomField6)
                                columnnamesSQL = $"{columnnamesSQL},CustomField6"
                                valuesSQL = $"{valuesSQL},@CustomField6"
                            End If
                            If Not _childrec.CustomField7 = "" Then
                                .Parameters.AddWithValue("@CustomField7", _childrec.CustomField7)
                                columnnamesSQL = $"{columnnamesSQL},CustomField7"
                                valuesSQL = $"{valuesSQL},@CustomField7"
                            End If
                            If Not _childrec.CustomField8 = "" Then
                                .Parameters.AddWithValue("@CustomField8", _childrec.CustomField8)
                                columnnamesSQL = $"{columnnamesSQL},CustomField8"
                                valuesSQL = $"{valuesSQL},@CustomField8"
                            End If
                            If Not _childrec.CustomField9 = "" Then
                                .Parameters.AddWithValue("@CustomField9", _childrec.CustomField9)
                                columnnamesSQL = $"{columnnamesSQL},CustomField9"
                                valuesSQL = $"{valuesSQL},@CustomField9"
                            End If
                            If Not _childrec.CustomField10 = "" Then
                                .Parameters.AddWithValue("@CustomField10", _childrec.CustomField10)
                                columnnamesSQL = $"{columnnamesSQL},CustomField10"
                                valuesSQL = $"{valuesSQL},@CustomField10"
                            End If
                            If Not _childrec.CustomField11 = "" Then
                                .Parameters.AddWithValue("@CustomField11", _childrec.CustomField11)
                                columnnamesSQL = $"{columnnamesSQL},CustomField11"
                                valuesSQL = $"{valuesSQL},@CustomField11"
                            End If
                            If Not _childrec.CustomField12 = "" Then
                                .Parameters.AddWithValue("@CustomField12", _childrec.CustomField12)
                                columnnamesSQL = $"{columnnamesSQL},CustomField12"
                                valuesSQL = $"{valuesSQL},@CustomField12"
                            End If
                            If Not _childrec.CustomField13 = "" Then
                                .Parameters.AddWithValue("@CustomField13", _childrec.CustomField13)
                                columnnamesSQL = $"{columnnamesSQL},CustomField13"
                                valuesSQL = $"{valuesSQL},@CustomField13"
                            End If
                            If Not _childrec.CustomField14 = "" Then
                                .Parameters.AddWithValue("@CustomField14", _childrec.CustomField14)
                                columnnamesSQL = $"{columnnamesSQL},CustomField14"
                                valuesSQL = $"{valuesSQL},@CustomField14"
                            End If
                            If Not _childrec.CustomField15 = "" Then
                                .Parameters.AddWithValue("@CustomField15", _childrec.CustomField15)
                                columnnamesSQL = $"{columnnamesSQL},CustomField15"
                                valuesSQL = $"{valuesSQL},@CustomField15"
                            End If
                            ' PARENT_IDKEY is taken from the line record. This pass does not set
                            ' it from _rec.TxnID, although the delete above used _rec.TxnID.
                            If Not _childrec.PARENT_IDKEY = "" Then
                                .Parameters.AddWithValue("@PARENT_IDKEY", _childrec.PARENT_IDKEY)
                                columnnamesSQL = $"{columnnamesSQL},PARENT_IDKEY"
                                valuesSQL = $"{valuesSQL},@PARENT_IDKEY"
                            End If
                            If Not _childrec.GroupParent_IDKEY = "" Then
                                ' The group key is written only when present. An empty value
                                ' leaves the column out, so the line is stored with no group link.
                                .Parameters.AddWithValue("@GroupPARENT_IDKEY", _childrec.GroupParent_IDKEY)
                                columnnamesSQL = $"{columnnamesSQL},GroupPARENT_IDKEY"
                                valuesSQL = $"{valuesSQL},@GroupPARENT_IDKEY"
                            End If
                            If Not _childrec.SeqNum = -1 Then
                                ' SeqNum -1 leaves the column out; any other value is sent as its
                                ' text form.
                                .Parameters.AddWithValue("@SeqNum", _childrec.SeqNum.ToString)
                                columnnamesSQL = $"{columnnamesSQL},SeqNum"
                                valuesSQL = $"{valuesSQL},@SeqNum"
                            End If
                            ' A line with TxnLineID, Desc and Quantity gives "INSERT INTO
                            ' invoicelineret ( TxnLineID,[Desc],Quantity ) VALUES (
                            ' @TxnLineID,@FooDesc,@Quantity )".
                            mySQL = $"{mySQL}{columnnamesSQL} ) VALUES ( {valuesSQL} )"
                            .Connection = oConnSQL
                            .CommandType = CommandType.Text
                            .CommandText = mySQL
                        End With
                        commandSQL.ExecuteNonQuery()
                        commandSQL.Dispose()

                    Next
                    ' One COMMIT covers the delete and every line of this invoice. It runs only if
                    ' every insert returned.
                    ExecSQLServerTxnText("COMMIT TRANSACTION")
                Catch ex As Exception
                    ' An error on one line ends the line loop for this invoice, and the remaining
                    ' lines are not inserted. The delete and the lines inserted before the failure
                    ' are rolled back, so this invoice keeps the lines it had.
                    If commandSQL IsNot Nothing Then commandSQL.Dispose()
                    ' The rollback runs before the log entry. The next invoice then starts its own
                    ' transaction.
                    RollbackSQLServerTxn()
                    glog.LogEntry(gError, $"Error Populating Sql Sever db. InvoiceLineRet TxnID:{_rec.TxnID}. {ex.Message}", gMyName, False)
                    NewError(TableNameQB, "Populating Sql Sever", ex.Message, "", Nothing)
                End Try
            Else
                ' This delete runs outside the Try and any transaction, with no cancel check. If
                ' it throws, the method ends, and the group pass does not run.
                DeleteChildRecordFromDB("invoicelineret", _rec.TxnID)
            End If
        Next


        ' Third child pass: line groups, each followed by its own sub-lines, all inside one
        ' transaction per invoice.
        For Each _rec As Invoice In _invoiceList
            ' As with the other passes, this Count check is outside the Try, so
            ' invoiceLineGroupRetList must not be Nothing. An empty list runs only the delete,
            ' so existing group rows are removed.
            If _rec.invoiceLineGroupRetList.Count > 0 Then
                Try
                    If gCancel = True Then
                        RaiseEvent CancelEvent() : Exit Sub
                    End If
                    ' Group rows are cleared by the invoice TxnID before any group is inserted.
                    ' Each group's own sub-lines are cleared separately inside the loop.
                    ExecSQLServerTxnText("BEGIN TRANSACTION")
                    ' This clears the invoice's group rows. The sub-lines of each group are
                    ' cleared later, one group at a time, by TxnLineID.
                    DeleteChildRecordFromDB("invoicelinegroupret", _rec.TxnID)
                    ' Only this pass and the linked-transaction pass raise status and per-record
                    ' events. The record counts here run over the groups, not over their
                    ' sub-lines.
                    RaiseEvent StatusEvent(String.Format("Sending to database: InvoiceLineGroupRet"))
                    Dim recordNum As Long = 0
                    ' totalRecords counts groups only. An invoice with 2 groups of 4 sub-lines
                    ' each reports 1/2 and 2/2.
                    Dim totalRecords As Long = _rec.invoiceLineGroupRetList.Count
                    For Each _childrec As InvoiceLineGroupRet In _rec.invoiceLineGroupRetList
                        recordNum += 1
                        RaiseEvent RecordEvent(recordNum, totalRecords)
                        columnnamesSQL = ""
                        valuesSQL = ""
                        ' Groups go to invoicelinegroupret. Their sub-lines, below, go to
                        ' invoicelineret, the same table the line pass wrote.
                        mySQL = $"INSERT INTO invoicelinegroupret ( "
                        commandSQL = New SqlCommand
                        With commandSQL
                            .Parameters.Clear()
                            ' TxnLineID opens the column list without a comma, so each group needs
                            ' a non-empty TxnLineID.
                            If Not _childrec.TxnLineID = "" Then
                                .Parameters.AddWithValue("@TxnLineID", _childrec.TxnLineID)
                                columnnamesSQL = $"TxnLineID"
                                valuesSQL = $"@TxnLineID"
                            End If
                            ' The item group reference pair is written part by part, like the
                            ' other reference pairs.
                            If Not _childrec.ItemGroupRef_ListID = "" Then
                                .Parameters.AddWithValue("@ItemGroupRef_ListID", _childrec.ItemGroupRef_ListID)
                                columnnamesSQL = $"{columnnamesSQL},ItemGroupRef_ListID"
                                valuesSQL = $"{valuesSQL},@ItemGroupRef_ListID"
                            End If
                            If Not _childrec.ItemGroupRef_FullName = "" Then
                                .Parameters.AddWithValue("@ItemGroupRef_FullName", _childrec.ItemGroupRef_FullName)
                                columnnamesSQL = $"{columnnamesSQL},ItemGroupRef_FullName"
                                valuesSQL = $"{valuesSQL},@ItemGroupRef_FullName"
                            End If
                            If Not _childrec.Desc = "" Then
                                ' The Desc column is bracketed here for the same reason as in the
                                ' line INSERT.
                                .Parameters.AddWithValue("@FooDesc", _childrec.Desc)
                                columnnamesSQL = $"{columnnamesSQL},[Desc]"
                                valuesSQL = $"{valuesSQL},@FooDesc"
                            End If
                            If Not _childrec.Quantity = "" Then
                                ' Quantity is read with the invariant culture's decimal separator,
                                ' like the invoice amounts.
                                .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(_childrec.Quantity, Globalization.CultureInfo.InvariantCulture))
                                columnnamesSQL = $"{columnnamesSQL},Quantity"
                                valuesSQL = $"{valuesSQL},@Quantity"
                            End If
                            If Not _childrec.UnitOfMeasure = "" Then
                                .Parameters.AddWithValue("@UnitOfMeasure", _childrec.UnitOfMeasure)
                                columnnamesSQL = $"{columnnamesSQL},UnitOfMeasure"
                                valuesSQL = $"{valuesSQL},@UnitOfMeasure"
                            End If
                            If Not _childrec.OverrideUOMSetRef_ListID = "" Then
                                .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", _childrec.OverrideUOMSetRef_ListID)
                                columnnamesSQL = $"{columnnamesSQL},OverrideUOMSetRef_ListID"
                                valuesSQL = $"{valuesSQL},@OverrideUOMSetRef_ListID"
                            End If
                            If Not _childrec.OverrideUOMSetRef_FullName = "" Then
                                .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", _childrec.OverrideUOMSetRef_FullName)
                                columnnamesSQL = $"{columnnamesSQL},OverrideUOMSetRef_FullName"
                                valuesSQL = $"{valuesSQL},@OverrideUOMSetRef_FullName"
                            End If
                            If Not _childrec.IsPrintItemsInGroup = "" Then
                                ' IsPrintItemsInGroup accepts only "true" or "false". Any other
                                ' text stops this group and every later group for the invoice.
                                .Parameters.AddWithValue("@IsPrintItemsInGroup", Convert.ToBoolean(_childrec.IsPrintItemsInGroup))
                                columnnamesSQL = $"{columnnamesSQL},IsPrintItemsInGroup"
                                valuesSQL = $"{valuesSQL},@IsPrintItemsInGroup"
                            End If
                            ' TotalAmount is taken as given. It is not checked against the sum of
                            ' the group's sub-line amounts.
                            If Not _childrec.TotalAmount = "" Then
                                .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(_childrec.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                                columnnamesSQL = $"{columnnamesSQL},TotalAmount"
                                valuesSQL = $"{valuesSQL},@TotalAmount"
                            End If
                            ' The group custom fields are plain text, each written only when
                            ' non-empty.
                            If Not _childrec.CustomField1 = "" Then
                                .Parameters.AddWithValue("@CustomField1", _childrec.CustomField1)
                                columnnamesSQL = $"{columnnamesSQL},CustomField1"
                                valuesSQL = $"{valuesSQL},@CustomField1"
                            End If
                            If Not _childrec.CustomField2 = "" Then
                                .Parameters.AddWithValue("@CustomField2", _childrec.CustomField2)
                                columnnamesSQL = $"{columnnamesSQL},CustomField2"
                                valuesSQL = $"{valuesSQL},@CustomField2"
                            End If
                            If Not _childrec.CustomField3 = "" Then
                                .Parameters.AddWithValue("@CustomField3", _childrec.CustomField3)
                                columnnamesSQL = $"{columnnamesSQL},CustomField3"
                                valuesSQL = $"{valuesSQL},@CustomField3"
                            End If
                            If Not _childrec.CustomField4 = "" Then
                                .Parameters.AddWithValue("@CustomField4", _childrec.CustomField4)
                                columnnamesSQL = $"{columnnamesSQL},CustomField4"
                                valuesSQL = $"{valuesSQL},@CustomField4"
                            End If
                            If Not _childrec.CustomField5 = "" Then
                                .Parameters.AddWithValue("@CustomField5", _childrec.CustomField5)
                                columnnamesSQL = $"{columnnamesSQL},CustomField5"
                                valuesSQL = $"{valuesSQL},@CustomField5"
                            End If
                            If Not _childrec.CustomField6 = "" Then
                                .Parameters.AddWithValue("@CustomField6", _childrec.CustomField6)
                                columnnamesSQL = $"{columnnamesSQL},CustomField6"
                                valuesSQL = $"{valuesSQL},@CustomField6"
                            End If
                            If Not _childrec.CustomField7 = "" Then
                                .Parameters.AddWithValue("@CustomField7", _childrec.CustomField7)
                                columnnamesSQL = $"{columnnamesSQL},CustomField7"
                                valuesSQL = $"{valuesSQL},@CustomField7"
                            End If
                            If Not _childrec.CustomField8 = "" Then
                                .Parameters.AddWithValue("@CustomField8", _childrec.CustomField8)
                                columnnamesSQL = $"{columnnamesSQL},CustomField8"
                                valuesSQL = $"{valuesSQL},@CustomField8"
                            End If
                            If Not _childrec.CustomField9 = "" Then
                                .Parameters.AddWithValue("@CustomField9", _childrec.CustomField9)
                                columnnamesSQL = $"{columnnamesSQL},CustomField9"
                                valuesSQL = $"{valuesSQL},@CustomField9"
                            End If
                            If Not _childrec.CustomField10 = "" Then
                                .Parameters.AddWithValue("@CustomField10", _childrec.CustomField10)
                                columnnamesSQL = $"{columnnamesSQL},CustomField10"
                                valuesSQL = $"{valuesSQL},@CustomField10"
                            End If
                            If Not _childrec.CustomField11 = "" Then
                                .Parameters.AddWithValue("@CustomField11", _childrec.CustomField11)
                                columnnamesSQL = $"{columnnamesSQL},CustomField11"
                                valuesSQL = $"{valuesSQL},@CustomField11"
                            End If
                            If Not _childrec.CustomField12 = "" Then
                                .Parameters.AddWithValue("@CustomField12", _childrec.CustomField12)
                                columnnamesSQL = $"{columnnamesSQL},CustomField12"
                                valuesSQL = $"{valuesSQL},@CustomField12"
                            End If
                            If Not _childrec.CustomField13 = "" Then
                                .Parameters.AddWithValue("@CustomField13", _childrec.CustomField13)
                                columnnamesSQL = $"{columnnamesSQL},CustomField13"
                                valuesSQL = $"{valuesSQL},@CustomField13"
                            End If
                            If Not _childrec.CustomField14 = "" Then
                                .Parameters.AddWithValue("@CustomField14", _childrec.CustomField14)
                                columnnamesSQL = $"{columnnamesSQL},CustomField14"
                                valuesSQL = $"{valuesSQL},@CustomField14"
                            End If
                            If Not _childrec.CustomField15 = "" Then
                                .Parameters.AddWithValue("@CustomField15", _childrec.CustomField15)
                                columnnamesSQL = $"{columnnamesSQL},CustomField15"
                                valuesSQL = $"{valuesSQL},@CustomField15"
                            End If
                            ' PARENT_IDKEY comes from the group record itself and is not set from
                            ' _rec.TxnID here.
                            If Not _childrec.PARENT_IDKEY = "" Then
                                .Parameters.AddWithValue("@PARENT_IDKEY", _childrec.PARENT_IDKEY)
                                columnnamesSQL = $"{columnnamesSQL},PARENT_IDKEY"
                                valuesSQL = $"{valuesSQL},@PARENT_IDKEY"
                            End If
                            ' SeqNum -1 leaves the column out; any other value is sent as its text
                            ' form.
                            If Not _childrec.SeqNum = -1 Then
                                .Parameters.AddWithValue("@SeqNum", _childrec.SeqNum.ToString)
                                columnnamesSQL = $"{columnnamesSQL},SeqNum"
                                valuesSQL = $"{valuesSQL},@SeqNum"
                            End If
                            ' A group with TxnLineID, ItemGroupRef_ListID and SeqNum 1 gives
                            ' "INSERT INTO invoicelinegroupret (
                            ' TxnLineID,ItemGroupRef_ListID,SeqNum ) VALUES (
                            ' @TxnLineID,@ItemGroupRef_ListID,@SeqNum )".
                            mySQL = $"{mySQL}{columnnamesSQL} ) VALUES ( {valuesSQL} )"
                            .Connection = oConnSQL
                            .CommandType = CommandType.Text
                            .CommandText = mySQL
                        End With
                        ' count is reused here to hold the rows-affected value of the group
                        ' insert. The UPDATE/INSERT decision in the first pass is already
                        ' finished, so this reuse has no effect on it.
                        count = commandSQL.ExecuteNonQuery()
                        commandSQL.Dispose()

                        ' Sub-lines of a group are cleared using the group's TxnLineID, not the
                        ' invoice TxnID, and only after the group row itself is inserted. This
                        ' delete runs even when the group has no sub-lines, just as the
                        ' invoice-level passes delete even when their list is empty.
                        DeleteChildRecordFromDB("invoicelineret", _childrec.TxnLineID)
                        ' If the group's sub-line list is Nothing, the exception is caught by the
                        ' invoice-level Catch, and the remaining groups for the invoice are
                        ' skipped.
                        For Each _linesubchildrec As InvoiceLineRet In _childrec.invoiceLineRetList
                            ' The shared list variables are reset for each sub-line, so nothing
                            ' from the group INSERT carries over.
                            columnnamesSQL = ""
                            valuesSQL = ""
                            ' Sub-lines use the same column set and the same conversions as the
                            ' direct lines of the line pass.
                            mySQL = $"INSERT INTO invoicelineret ( "
                            commandSQL = New SqlCommand
                            With commandSQL
                                .Parameters.Clear()
                                ' TxnLineID opens the column list without a comma, so each
                                ' sub-line needs a non-empty TxnLineID.
                                If Not _linesubchildrec.TxnLineID = "" Then
                                    .Parameters.AddWithValue("@TxnLineID", _linesubchildrec.TxnLineID)
                                    columnnamesSQL = $"TxnLineID"
                                    valuesSQL = $"@TxnLineID"
                                End If
                                ' The sub-line reference pairs are checked separately, so a ListID
                                ' can be stored without its FullName.
                                If Not _linesubchildrec.ItemRef_ListID = "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", _linesubchildrec.ItemRef_ListID)
                                    columnnamesSQL = $"{columnnamesSQL},ItemRef_ListID"
                                    valuesSQL = $"{valuesSQL},@ItemRef_ListID"
                                End If
                                If Not _linesubchildrec.ItemRef_FullName = "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", _linesubchildrec.ItemRef_FullName)
                                    columnnamesSQL = $"{columnnamesSQL},ItemRef_FullName"
                                    valuesSQL = $"{valuesSQL},@ItemRef_FullName"
                                End If
                                If Not _linesubchildrec.Desc = "" Then
                                    ' The Desc column is bracketed because DESC is a T-SQL
                                    ' keyword.
                                    .Parameters.AddWithValue("@FooDesc", _linesubchildrec.Desc)
                                    columnnamesSQL = $"{columnnamesSQL},[Desc]"
                                    valuesSQL = $"{valuesSQL},@FooDesc"
                                End If
                                If Not _linesubchildrec.Quantity = "" Then
                                    ' Sub-line amounts and quantities are read with the invariant
                                    ' culture's decimal separator, like the invoice amounts.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(_linesubchildrec.Quantity, Globalization.CultureInfo.InvariantCulture))
                                    columnnamesSQL = $"{columnnamesSQL},Quantity"
                                    valuesSQL = $"{valuesSQL},@Quantity"
                                End If
                                If Not _linesubchildrec.UnitOfMeasure = "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", _linesubchildrec.UnitOfMeasure)
                                    columnnamesSQL = $"{columnnamesSQL},UnitOfMeasure"
                                    valuesSQL = $"{valuesSQL},@UnitOfMeasure"
                                End If
                                If Not _linesubchildrec.OverrideUOMSetRef_ListID = "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", _linesubchildrec.OverrideUOMSetRef_ListID)
                                    columnnamesSQL = $"{columnnamesSQL},OverrideUOMSetRef_ListID"
                                    valuesSQL = $"{valuesSQL},@OverrideUOMSetRef_ListID"
                                End If
                                If Not _linesubchildrec.OverrideUOMSetRef_FullName = "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", _linesubchildrec.OverrideUOMSetRef_FullName)
                                    columnnamesSQL = $"{columnnamesSQL},OverrideUOMSetRef_FullName"
                                    valuesSQL = $"{valuesSQL},@OverrideUOMSetRef_FullName"
                                End If
                                If Not _linesubchildrec.Rate = "" Then
                                    ' Rate uses the same invariant-culture decimal parse. An
                                    ' unreadable value ends this group and the later ones for the
                                    ' invoice.
                                    .Parameters.AddWithValue("@Rate", Convert.ToDecimal(_linesubchildrec.Rate, Globalization.CultureInfo.InvariantCulture))
                                    columnnamesSQL = $"{columnnamesSQL},Rate"
                                    valuesSQL = $"{valuesSQL},@Rate"
                                End If
                                ' RatePercent is sent as the number given, not scaled.
                                If Not _linesubchildrec.RatePercent = "" Then
                                    .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(_linesubchildrec.RatePercent, Globalization.CultureInfo.InvariantCulture))
                                    columnnamesSQL = $"{columnnamesSQL},RatePercent"
                                    valuesSQL = $"{valuesSQL},@RatePercent"
                                End If
                                If Not _linesubchildrec.ClassRef_ListID = "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", _linesubchildrec.ClassRef_ListID)
                                    columnnamesSQL = $"{columnnamesSQL},ClassRef_ListID"
                                    valuesSQL = $"{valuesSQL},@ClassRef_ListID"
                                End If
                                If Not _linesubchildrec.ClassRef_FullName = "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", _linesubchildrec.ClassRef_FullName)
                                    columnnamesSQL = $"{columnnamesSQL},ClassRef_FullName"
                                    valuesSQL = $"{valuesSQL},@ClassRef_FullName"
                                End If
                                ' Amount and TaxAmount are parsed separately with the invariant
                                ' culture; neither is derived from Rate or Quantity.
                                If Not _linesubchildrec.Amount = "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_linesubchildrec.Amount, Globalization.CultureInfo.InvariantCulture))
                                    columnnamesSQL = $"{columnnamesSQL},Amount"
                                    valuesSQL = $"{valuesSQL},@Amount"
                                End If
                                If Not _linesubchildrec.TaxAmount = "" Then
                                    .Parameters.AddWithValue("@TaxAmount", Convert.ToDecimal(_linesubchildrec.TaxAmount, Globalization.CultureInfo.InvariantCulture))
                                    columnnamesSQL = $"{columnnamesSQL},TaxAmount"
                                    valuesSQL = $"{valuesSQL},@TaxAmount"
                                End If
                                ' The site and site-location references follow the same per-field
                                ' rule as in the line pass.
                                If Not _linesubchildrec.InvSiteRef_ListID = "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", _linesubchildrec.InvSiteRef_ListID)
                                    columnnamesSQL = $"{columnnamesSQL},InvSiteRef_ListID"
                                    valuesSQL = $"{valuesSQL},@InvSiteRef_ListID"
                                End If
                                If Not _linesubchildrec.InvSiteRef_FullName = "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", _linesubchildrec.InvSiteRef_FullName)
                                    columnnamesSQL = $"{columnnamesSQL},InvSiteRef_FullName"
                                    valuesSQL = $"{valuesSQL},@InvSiteRef_FullName"
                                End If
                                If Not _linesubchildrec.InvSiteLocRef_ListID = "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", _linesubchildrec.InvSiteLocRef_ListID)
                                    columnnamesSQL = $"{columnnamesSQL},InvSiteLocRef_ListID"
                                    valuesSQL = $"{valuesSQL},@InvSiteLocRef_ListID"
                                End If
                                If Not _linesubchildrec.InvSiteLocRef_FullName = "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", _linesubchildrec.InvSiteLocRef_FullName)
                                    columnnamesSQL = $"{columnnamesSQL},InvSiteLocRef_FullName"
                                    valuesSQL = $"{valuesSQL},@InvSiteLocRef_FullName"
                                End If
                                ' SerialNumber and LotNumber are plain text and are sent
                                ' unchanged.
                                If Not _linesubchildrec.SerialNumber = "" Then
                                    .Parameters.AddWithValue("@SerialNumber", _linesubchildrec.SerialNumber)
                                    columnnamesSQL = $"{columnnamesSQL},SerialNumber"
                                    valuesSQL = $"{valuesSQL},@SerialNumber"
                                End If
                                If Not _linesubchildrec.LotNumber = "" Then
                                    .Parameters.AddWithValue("@LotNumber", _linesubchildrec.LotNumber)
                                    columnnamesSQL = $"{columnnamesSQL},LotNumber"
                                    valuesSQL = $"{valuesSQL},@LotNumber"
                                End If
                                If Not _linesubchildrec.ServiceDate = "" Then
                                    ' ServiceDate is parsed with the current culture, and a
                                    ' date-only value becomes midnight of that day.
                                    .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(_linesubchildrec.ServiceDate))
                                    columnnamesSQL = $"{columnnamesSQL},ServiceDate"
                                    valuesSQL = $"{valuesSQL},@ServiceDate"
                                End If
                                ' The sales tax code reference pair is written part by part.
                                If Not _linesubchildrec.SalesTaxCodeRef_ListID = "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", _linesubchildrec.SalesTaxCodeRef_ListID)
                                    columnnamesSQL = $"{columnnamesSQL},SalesTaxCodeRef_ListID"
                                    valuesSQL = $"{valuesSQL},@SalesTaxCodeRef_ListID"
                                End If
                                If Not _linesubchildrec.SalesTaxCodeRef_FullName = "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", _linesubchildrec.SalesTaxCodeRef_FullName)
                                    columnnamesSQL = $"{columnnamesSQL},SalesTaxCodeRef_FullName"
                                    valuesSQL = $"{valuesSQL},@SalesTaxCodeRef_FullName"
                                End If
                                If Not _linesubchildrec.IsTaxable = "" Then
                                    ' IsTaxable accepts only "true" or "false". Any other text
                                    ' stops the remaining sub-lines and groups for the invoice.
                                    .Parameters.AddWithValue("@IsTaxable", Convert.ToBoolean(_linesubchildrec.IsTaxable))
                                    columnnamesSQL = $"{columnnamesSQL},IsTaxable"
                                    valuesSQL = $"{valuesSQL},@IsTaxable"
                                End If
                                ' Other1 and Other2 are free text, each written only when
                                ' non-empty.
                                If Not _linesubchildrec.Other1 = "" Then
                                    .Parameters.AddWithValue("@Other1", _linesubchildrec.Other1)
                                    columnnamesSQL = $"{columnnamesSQL},Other1"
                                    valuesSQL = $"{valuesSQL},@Other1"
                                End If
                                If Not _linesubchildrec.Other2 = "" Then
                                    .Parameters.AddWithValue("@Other2", _linesubchildrec.Other2)
                                    columnnamesSQL = $"{columnnamesSQL},Other2"
                                    valuesSQL = $"{valuesSQL},@Other2"
                                End If
                                ' The two LinkToTxn fields are checked independently, so either
                                ' can be stored alone.
                                If Not _linesubchildrec.LinkToTxn_TxnID = "" Then
                                    .Parameters.AddWithValue("@LinkToTxn_TxnID", _linesubchildrec.LinkToTxn_TxnID)
                                    columnnamesSQL = $"{columnnamesSQL},LinkToTxn_TxnID"
                                    valuesSQL = $"{valuesSQL},@LinkToTxn_TxnID"
                                End If
                                If Not _linesubchildrec.LinkToTxn_TxnLineID = "" Then
                                    .Parameters.AddWithValue("@LinkToTxn_TxnLineID", _linesubchildrec.LinkToTxn_TxnLineID)
                                    columnnamesSQL = $"{columnnamesSQL},LinkToTxn_TxnLineID"
                                    valuesSQL = $"{valuesSQL},@LinkToTxn_TxnLineID"
                                End If
                                ' The sub-line custom fields are plain text, with the same
                                ' skip-if-empty rule.
                                If Not _linesubchildrec.CustomField1 = "" Then
                                    .Parameters.AddWithValue("@CustomField1", _linesubchildrec.CustomField1)
                                    columnnamesSQL = $"{columnnamesSQL},CustomField1"
                                    valuesSQL = $"{valuesSQL},@CustomField1"
                                End If
                                If Not _linesubchildrec.CustomField2 = "" Then
                                    .Parameters.AddWithValue("@CustomField2", _linesubchildrec.CustomField2)
                                    columnnamesSQL = $"{columnnamesSQL},CustomField2"
                                    valuesSQL = $"{valuesSQL},@CustomField2"
                                End If
                                If Not _linesubchildrec.CustomField3 = "" Then
                                    .Parameters.AddWithValue("@CustomField3", _linesubchildrec.CustomField3)
                                    columnnamesSQL = $"{columnnamesSQL},CustomField3"
                                    valuesSQL = $"{valuesSQL},@CustomField3"
                                End If
                                If Not _linesubchildrec.CustomField4 = "" Then
                                    .Parameters.AddWithValue("@CustomField4", _linesubchildrec.CustomField4)
                                    columnnamesSQL = $"{columnnamesSQL},CustomField4"
                                    valuesSQL = $"{valuesSQL},@CustomField4"
                                End If
                                If Not _linesubchildrec.CustomField5 = "" Then
                                    .Parameters.AddWithValue("@CustomField5", _linesubchildrec.CustomField5)
                                    columnnamesSQL = $"{columnnamesSQL},CustomField5"
                                    valuesSQL = $"{valuesSQL},@CustomField5"
                                End If
                                If Not _linesubchildrec.CustomField6 = "" Then
                                    .Parameters.AddWithValue("@CustomField6", _linesubchildrec.CustomField6)
                                    columnnamesSQL = $"{columnnamesSQL},CustomField6"
                                    valuesSQL = $"{valuesSQL},@CustomField6"
                                End If
                                If Not _linesubchildrec.CustomField7 = "" Then
                                    .Parameters.AddWithValue("@CustomField7", _linesubchildrec.CustomField7)
                                    columnnamesSQL = $"{columnnamesSQL},CustomField7"
                                    valuesSQL = $"{valuesSQL},@CustomField7"
                                End If
                                If Not _linesubchildrec.CustomField8 = "" Then
                                    .Parameters.AddWithValue("@CustomField8", _linesubchildrec.CustomField8)
                                    columnnamesSQL = $"{columnnamesSQL},CustomField8"
                                    valuesSQL = $"{valuesSQL},@CustomField8"
                                End If
                                If Not _linesubchildrec.CustomField9 = "" Then
                                    .Parameters.AddWithValue("@CustomField9", _linesubchildrec.CustomField9)
                                    columnnamesSQL = $"{columnnamesSQL},CustomField9"
                                    valuesSQL = $"{valuesSQL},@CustomField9"
                                End If
                                If Not _linesubchildrec.CustomField10 = "" Then
                                    .Parameters.AddWithValue("@CustomField10", _linesubchildrec.CustomField10)
                                    columnnamesSQL = $"{columnnamesSQL},CustomField10"
                                    valuesSQL = $"{valuesSQL},@CustomField10"
                                End If
                                If Not _linesubchildrec.CustomField11 = "" Then
                                    .Parameters.AddWithValue("@CustomField11", _linesubchildrec.CustomField11)
                                    columnnamesSQL = $"{columnnamesSQL},CustomField11"
                                    valuesSQL = $"{valuesSQL},@CustomField11"
                                End If
                                If Not _linesubchildrec.CustomField12 = "" Then
                                    .Parameters.AddWithValue("@CustomField12", _linesubchildrec.CustomField12)
                                    columnnamesSQL = $"{columnnamesSQL},CustomField12"
                                    valuesSQL = $"{valuesSQL},@CustomField12"
                                End If
                                If Not _linesubchildrec.CustomField13 = "" Then
                                    .Parameters.AddWithValue("@CustomField13", _linesubchildrec.CustomField13)
                                    columnnamesSQL = $"{columnnamesSQL},CustomField13"
                                    valuesSQL = $"{valuesSQL},@CustomField13"
                                End If
                                If Not _linesubchildrec.CustomField14 = "" Then
                                    .Parameters.AddWithValue("@CustomField14", _linesubchildrec.CustomField14)
                                    columnnamesSQL = $"{columnnamesSQL},CustomField14"
                                    valuesSQL = $"{valuesSQL},@CustomField14"
                                End If
                                If Not _linesubchildrec.CustomField15 = "" Then
                                    .Parameters.AddWithValue("@CustomField15", _linesubchildrec.CustomField15)
                                    columnnamesSQL = $"{columnnamesSQL},CustomField15"
                                    valuesSQL = $"{valuesSQL},@CustomField15"
                                End If
                                ' PARENT_IDKEY, like GroupParent_IDKEY below, is taken from the
                                ' sub-line record. The group's own PARENT_IDKEY is not copied into
                                ' it.
                                If Not _linesubchildrec.PARENT_IDKEY = "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", _linesubchildrec.PARENT_IDKEY)
                                    columnnamesSQL = $"{columnnamesSQL},PARENT_IDKEY"
                                    valuesSQL = $"{valuesSQL},@PARENT_IDKEY"
                                End If
                                If Not _linesubchildrec.GroupParent_IDKEY = "" Then
                                    ' A sub-line carries the group key only if its record already
                                    ' holds one; nothing here copies it from _childrec.
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", _linesubchildrec.GroupParent_IDKEY)
                                    columnnamesSQL = $"{columnnamesSQL},GroupPARENT_IDKEY"
                                    valuesSQL = $"{valuesSQL},@GroupPARENT_IDKEY"
                                End If
                                ' SeqNum -1 leaves the column out; any other value is sent as its
                                ' text form.
                                If Not _linesubchildrec.SeqNum = -1 Then
                                    .Parameters.AddWithValue("@SeqNum", _linesubchildrec.SeqNum.ToString)
                                    columnnamesSQL = $"{columnnamesSQL},SeqNum"
                                    valuesSQL = $"{valuesSQL},@SeqNum"
                                End If
                                ' A sub-line with TxnLineID, Amount and GroupParent_IDKEY gives
                                ' "INSERT INTO invoicelineret ( TxnLineID,Amount,GroupPARENT_IDKEY
                                ' ) VALUES ( @TxnLineID,@Amount,@GroupPARENT_IDKEY )".
                                mySQL = $"{mySQL}{columnnamesSQL} ) VALUES ( {valuesSQL} )"
                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = mySQL
                            End With
                            ' A failed sub-line insert ends this group and every later group for
                            ' the invoice, and the invoice's group rows and sub-lines are rolled
                            ' back to what they were.
                            count = commandSQL.ExecuteNonQuery()
                            commandSQL.Dispose()

                        Next
                    Next
                    ' A single COMMIT covers the group delete, every group, each per-group
                    ' sub-line delete and every sub-line of this invoice. Nothing is committed
                    ' group by group.
                    ExecSQLServerTxnText("COMMIT TRANSACTION")

                Catch ex As Exception
                    ' An error in any group or any of its sub-lines stops the remaining groups for
                    ' this invoice. The deletes and the groups and sub-lines already inserted are
                    ' rolled back, so the invoice keeps its old group rows. The failure is
                    ' logged under the invoice's TxnID, and the next invoice continues.
                    If commandSQL IsNot Nothing Then commandSQL.Dispose()
                    ' The rollback runs before the log entry. The next invoice starts a new
                    ' transaction.
                    RollbackSQLServerTxn()
                    glog.LogEntry(gError, $"Error Populating Sql Sever db. InvoiceLineGroupRet TxnID:{_rec.TxnID}. {ex.Message}", gMyName, False)
                    NewError(TableNameQB, "Populating Sql Sever", ex.Message, "", Nothing)
                End Try
            Else
                ' This branch deletes only group rows, outside the Try and any transaction. It
                ' makes no delete on invoicelineret, so sub-lines stored under the old groups'
                ' TxnLineIDs are not touched here.
                DeleteChildRecordFromDB("invoicelinegroupret", _rec.TxnID)
            End If
        Next
    End Sub

#End Region

End Class
