' Writes a list of sales receipts into SQL Server: first the receipt rows, then, when
' gSupportSubTablesPopulate is set, their line and line-group rows. A COUNT lookup by TxnID
' decides whether each receipt is updated in place or inserted. Every statement is built at run
' time from only the fields that hold text, with one parameter added for each column named.
' Progress, status and cancellation go out through events and the shared gCancel, gRecordSent and
' gtotalRecord values. A failing receipt is logged and skipped, so the loops carry on, and the
' child passes start only after every parent row has been attempted.
Imports System.Data.SqlClient

Partial Public Class SalesReceipts


#Region "SQL Server"

    ''' <summary>
    ''' Runs three passes over the same list, in this order: parent rows, then plain line rows for
    ''' each receipt, then group rows with their nested lines. A cancel seen in any pass leaves the
    ''' method at once, so later passes never start. Every statement goes through the shared
    ''' connection oConnSQL and the shared command field commandSQL, and the connection must already
    ''' be open when this is called. An empty list writes nothing and raises no events, because
    ''' every pass loops over that list.
    ''' </summary>
    Private Sub SQLServerPopulate(ByVal _salesReceiptList As List(Of SalesReceipt))
        ' Holds the whole statement text being built. It is declared outside the loops so each
        ' Catch can put the last statement text into the log. That text holds placeholders such as
        ' @RefNumber, never the values themselves.
        Dim sqlString As String = ""
        ' Comma-joined column list for an INSERT. It grows in step with sqlSubParams, so the Nth
        ' column always lines up with the Nth placeholder.
        Dim sqlSubString As String = ""
        Dim sqlQuery As String = ""
        ' Comma-joined placeholder list for an INSERT. For a receipt with only TxnID and RefNumber
        ' filled, it ends as "@TxnID,@RefNumber", matching "TxnID,RefNumber" in sqlSubString.
        Dim sqlSubParams As String = ""
        ' Result of the existence lookup, typed Object because ExecuteScalar returns one. It
        ' starts at 0 and is declared outside the loop. When the lookup is skipped for a receipt,
        ' the count left by the previous receipt decides between UPDATE and INSERT. For the first
        ' receipt that count is 0, which means an INSERT.
        Dim recordCount As Object = 0

        'Parent
        For Each oSalesReceipt In _salesReceiptList
            ' Each receipt has its own Try, so a conversion or SQL error costs only that receipt.
            ' The Catch logs it and the loop moves on to the next receipt.
            Try
                ' gCancel is read once per receipt, before any statement for that receipt is sent,
                ' so a cancel takes effect between receipts. Receipts already written stay
                ' written, and neither child pass runs after this exit.
                If gCancel = True Then 'Cancel pressed
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If

                ' gRecordSent is raised before any work, so it counts receipts attempted,
                ' including ones that later fail. With 10 receipts of which one fails, it still
                ' ends at 10 higher than it started.
                gRecordSent = gRecordSent + 1
                ' Cleared here so that, if the lookup itself fails, the Catch does not log the
                ' previous receipt's statement as if it belonged to this one.
                sqlString = ""

                ' The status text and the running count against gtotalRecord are raised for every
                ' receipt before its write. A listener therefore sees "3 of 10" while the third
                ' receipt is still being sent.
                RaiseEvent StatusEvent("Sending to database: SalesReceipt")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)

                ' The existence lookup runs only when gSupportUserDataField is True, gAppendData
                ' is empty or a refresh is writing. A Nothing gAppendData compares equal to "" in
                ' Visual Basic, so it also triggers the lookup. With the flag False, gAppendData
                ' non-empty and no refresh, no lookup happens and the branch depends on the
                ' carried-over recordCount.
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    ' COUNT(*) always returns exactly one row, so ExecuteScalar never comes back
                    ' empty here. A result of 0 means no stored row has this TxnID; 1 or more
                    ' means at least one does.
                    sqlQuery = "SELECT COUNT(*) FROM salesreceipt WHERE TxnID = @TxnID"

                    ' The lookup command runs directly on oConnSQL and is disposed before
                    ' commandSQL is reused for the write.
                    commandSQL = New SqlCommand(sqlQuery, oConnSQL)
                    ' If(x, "") turns a Nothing TxnID into an empty string, so the parameter
                    ' always carries a string value.
                    commandSQL.Parameters.AddWithValue("@TxnID", If(oSalesReceipt.TxnID, ""))
                    ' The boxed Integer count replaces whatever recordCount held before.
                    recordCount = commandSQL.ExecuteScalar
                    commandSQL.Dispose()
                End If

                ' recordCount is an Object, so this comparison is resolved at run time. A count of
                ' 2, from duplicate TxnIDs, still takes the UPDATE path, and the WHERE clause then
                ' rewrites every matching row.
                If recordCount > 0 Then
                    ' The SET list is built from "name=@name" pieces, and every piece after the
                    ' first starts with a comma. TimeCreated is the only piece without one. When
                    ' TimeCreated is missing, the list starts with a stray comma, which the
                    ' Replace after the LSData piece removes.
                    sqlString = "UPDATE salesreceipt Set "

                    ' A fresh command with no connection yet. Connection, CommandType and
                    ' CommandText are set only after every piece is known.
                    commandSQL = New SqlCommand
                    With commandSQL
                        ' The command is new, so Clear has nothing to remove here. Below, each
                        ' parameter and its SET piece are added together, and every placeholder in
                        ' the text must have exactly one parameter of the same name.
                        .Parameters.Clear()

                        ' Convert.ToDateTime(String) parses with the current culture, so text with
                        ' an ambiguous day and month order is read by the machine's settings.
                        ' Unreadable text throws FormatException, which sends this receipt to the
                        ' Catch. A field that is empty or Nothing adds no piece, because Nothing
                        ' compares equal to "" in Visual Basic, and the stored value is then left
                        ' as it is.
                        If oSalesReceipt.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(oSalesReceipt.TimeCreated))
                            sqlString = sqlString & "TimeCreated=@TimeCreated"
                        End If

                        ' From here on every piece starts with a comma. If TimeCreated was
                        ' present, the text now reads "Set
                        ' TimeCreated=@TimeCreated,TimeModified=@TimeModified".
                        If oSalesReceipt.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(oSalesReceipt.TimeModified))
                            sqlString = sqlString & ",TimeModified=@TimeModified"
                        End If

                        ' EditSequence is stored as the exact text it arrives as, with no
                        ' conversion, so it is compared and kept as a string.
                        If oSalesReceipt.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", oSalesReceipt.EditSequence)
                            sqlString = sqlString & ",EditSequence=@EditSequence"
                        End If

                        ' Int32.Parse accepts only an optional sign and surrounding white space.
                        ' "42" gives 42, "1,024" throws FormatException, and anything past
                        ' 2147483647 throws OverflowException. Each failure sends the receipt to
                        ' the Catch.
                        If oSalesReceipt.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(oSalesReceipt.TxnNumber))
                            sqlString = sqlString & ",TxnNumber=@TxnNumber"
                        End If

                        ' Reference fields come in ListID and FullName pairs, and each half is
                        ' written on its own. A receipt carrying only the ListID updates that
                        ' column and leaves the stored FullName as it was.
                        If oSalesReceipt.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", oSalesReceipt.CustomerRef_ListID)
                            sqlString = sqlString & ",CustomerRef_ListID=@CustomerRef_ListID"
                        End If

                        ' An empty or Nothing FullName adds no piece. The UPDATE sets only columns
                        ' whose source text is non-empty and never writes an empty value over a
                        ' stored one.
                        If oSalesReceipt.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", oSalesReceipt.CustomerRef_FullName)
                            sqlString = sqlString & ",CustomerRef_FullName=@CustomerRef_FullName"
                        End If

                        ' Class reference strings are passed unchanged. AddWithValue infers the
                        ' parameter type from the .NET value, so a String goes to the server as
                        ' nvarchar.
                        If oSalesReceipt.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", oSalesReceipt.ClassRef_ListID)
                            sqlString = sqlString & ",ClassRef_ListID=@ClassRef_ListID"
                        End If

                        If oSalesReceipt.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", oSalesReceipt.ClassRef_FullName)
                            sqlString = sqlString & ",ClassRef_FullName=@ClassRef_FullName"
                        End If

                        ' The template pair follows the same rule as the other references: each
                        ' half is written only when it holds text.
                        If oSalesReceipt.TemplateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", oSalesReceipt.TemplateRef_ListID)
                            sqlString = sqlString & ",TemplateRef_ListID=@TemplateRef_ListID"
                        End If

                        If oSalesReceipt.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", oSalesReceipt.TemplateRef_FullName)
                            sqlString = sqlString & ",TemplateRef_FullName=@TemplateRef_FullName"
                        End If

                        ' TxnDate is parsed with Convert.ToDateTime and sent as a DateTime
                        ' parameter. Any time part in the text is kept, and date-only text gets
                        ' midnight.
                        If oSalesReceipt.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(oSalesReceipt.TxnDate))
                            sqlString = sqlString & ",TxnDate=@TxnDate"
                        End If

                        ' RefNumber stays text, so leading zeros survive: "00123" is stored as
                        ' "00123", not 123.
                        If oSalesReceipt.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", oSalesReceipt.RefNumber)
                            sqlString = sqlString & ",RefNumber=@RefNumber"
                        End If

                        ' The bill address is written field by field: five address lines, city,
                        ' state, postal code, country and note. In an UPDATE, each empty field
                        ' leaves the matching stored column as it was.
                        If oSalesReceipt.BillAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr1", oSalesReceipt.BillAddress_Addr1)
                            sqlString = sqlString & ",BillAddress_Addr1=@BillAddress_Addr1"
                        End If

                        If oSalesReceipt.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", oSalesReceipt.BillAddress_Addr2)
                            sqlString = sqlString & ",BillAddress_Addr2=@BillAddress_Addr2"
                        End If

                        If oSalesReceipt.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", oSalesReceipt.BillAddress_Addr3)
                            sqlString = sqlString & ",BillAddress_Addr3=@BillAddress_Addr3"
                        End If

                        If oSalesReceipt.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", oSalesReceipt.BillAddress_Addr4)
                            sqlString = sqlString & ",BillAddress_Addr4=@BillAddress_Addr4"
                        End If

                        If oSalesReceipt.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", oSalesReceipt.BillAddress_Addr5)
                            sqlString = sqlString & ",BillAddress_Addr5=@BillAddress_Addr5"
                        End If

                        ' City, state and country are plain strings with no length check here.
                        ' Text longer than its column is rejected by the server and sends the
                        ' receipt to the Catch.
                        If oSalesReceipt.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", oSalesReceipt.BillAddress_City)
                            sqlString = sqlString & ",BillAddress_City=@BillAddress_City"
                        End If

                        If oSalesReceipt.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", oSalesReceipt.BillAddress_State)
                            sqlString = sqlString & ",BillAddress_State=@BillAddress_State"
                        End If

                        ' The postal code is text, so a value such as "01234" keeps its leading
                        ' zero.
                        If oSalesReceipt.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", oSalesReceipt.BillAddress_PostalCode)
                            sqlString = sqlString & ",BillAddress_PostalCode=@BillAddress_PostalCode"
                        End If

                        If oSalesReceipt.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", oSalesReceipt.BillAddress_Country)
                            sqlString = sqlString & ",BillAddress_Country=@BillAddress_Country"
                        End If

                        ' The address note is the last bill-address piece. The ship address that
                        ' follows uses the same set of fields and the same non-empty rule.
                        If oSalesReceipt.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", oSalesReceipt.BillAddress_Note)
                            sqlString = sqlString & ",BillAddress_Note=@BillAddress_Note"
                        End If

                        ' The ship address is written independently of the bill address. Filling
                        ' one and leaving the other empty changes only the filled columns.
                        If oSalesReceipt.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", oSalesReceipt.ShipAddress_Addr1)
                            sqlString = sqlString & ",ShipAddress_Addr1=@ShipAddress_Addr1"
                        End If

                        If oSalesReceipt.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", oSalesReceipt.ShipAddress_Addr2)
                            sqlString = sqlString & ",ShipAddress_Addr2=@ShipAddress_Addr2"
                        End If

                        If oSalesReceipt.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", oSalesReceipt.ShipAddress_Addr3)
                            sqlString = sqlString & ",ShipAddress_Addr3=@ShipAddress_Addr3"
                        End If

                        If oSalesReceipt.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", oSalesReceipt.ShipAddress_Addr4)
                            sqlString = sqlString & ",ShipAddress_Addr4=@ShipAddress_Addr4"
                        End If

                        If oSalesReceipt.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", oSalesReceipt.ShipAddress_Addr5)
                            sqlString = sqlString & ",ShipAddress_Addr5=@ShipAddress_Addr5"
                        End If

                        If oSalesReceipt.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", oSalesReceipt.ShipAddress_City)
                            sqlString = sqlString & ",ShipAddress_City=@ShipAddress_City"
                        End If

                        If oSalesReceipt.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", oSalesReceipt.ShipAddress_State)
                            sqlString = sqlString & ",ShipAddress_State=@ShipAddress_State"
                        End If

                        If oSalesReceipt.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", oSalesReceipt.ShipAddress_PostalCode)
                            sqlString = sqlString & ",ShipAddress_PostalCode=@ShipAddress_PostalCode"
                        End If

                        If oSalesReceipt.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", oSalesReceipt.ShipAddress_Country)
                            sqlString = sqlString & ",ShipAddress_Country=@ShipAddress_Country"
                        End If

                        If oSalesReceipt.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", oSalesReceipt.ShipAddress_Note)
                            sqlString = sqlString & ",ShipAddress_Note=@ShipAddress_Note"
                        End If

                        ' Convert.ToBoolean(String) accepts "true" or "false" in any case, with
                        ' surrounding white space. "1" or "yes" throws FormatException. The
                        ' Boolean goes to the server as a bit parameter.
                        If oSalesReceipt.IsPending <> "" Then
                            .Parameters.AddWithValue("@IsPending", Convert.ToBoolean(oSalesReceipt.IsPending))
                            sqlString = sqlString & ",IsPending=@IsPending"
                        End If

                        ' CheckNumber is stored as text, not parsed, so any characters it carries
                        ' are written as they are.
                        If oSalesReceipt.CheckNumber <> "" Then
                            .Parameters.AddWithValue("@CheckNumber", oSalesReceipt.CheckNumber)
                            sqlString = sqlString & ",CheckNumber=@CheckNumber"
                        End If

                        ' The payment method reference pair is written only for halves that hold
                        ' text, like the other references.
                        If oSalesReceipt.PaymentMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_ListID", oSalesReceipt.PaymentMethodRef_ListID)
                            sqlString = sqlString & ",PaymentMethodRef_ListID=@PaymentMethodRef_ListID"
                        End If

                        If oSalesReceipt.PaymentMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_FullName", oSalesReceipt.PaymentMethodRef_FullName)
                            sqlString = sqlString & ",PaymentMethodRef_FullName=@PaymentMethodRef_FullName"
                        End If

                        ' DueDate uses the same current-culture date parse as TxnDate. An
                        ' unreadable value ends this receipt in the Catch before any SQL is sent
                        ' for it.
                        If oSalesReceipt.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(oSalesReceipt.DueDate))
                            sqlString = sqlString & ",DueDate=@DueDate"
                        End If

                        ' The sales rep reference pair follows the same per-half rule.
                        If oSalesReceipt.SalesRepRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", oSalesReceipt.SalesRepRef_ListID)
                            sqlString = sqlString & ",SalesRepRef_ListID=@SalesRepRef_ListID"
                        End If

                        If oSalesReceipt.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", oSalesReceipt.SalesRepRef_FullName)
                            sqlString = sqlString & ",SalesRepRef_FullName=@SalesRepRef_FullName"
                        End If

                        ' ShipDate is parsed like the other dates, so its day and month order also
                        ' depends on the machine's culture.
                        If oSalesReceipt.ShipDate <> "" Then
                            .Parameters.AddWithValue("@ShipDate", Convert.ToDateTime(oSalesReceipt.ShipDate))
                            sqlString = sqlString & ",ShipDate=@ShipDate"
                        End If

                        ' The ship method reference pair follows the same per-half rule.
                        If oSalesReceipt.ShipMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", oSalesReceipt.ShipMethodRef_ListID)
                            sqlString = sqlString & ",ShipMethodRef_ListID=@ShipMethodRef_ListID"
                        End If

                        If oSalesReceipt.ShipMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", oSalesReceipt.ShipMethodRef_FullName)
                            sqlString = sqlString & ",ShipMethodRef_FullName=@ShipMethodRef_FullName"
                        End If

                        ' FOB is stored as text exactly as received.
                        If oSalesReceipt.FOB <> "" Then
                            .Parameters.AddWithValue("@FOB", oSalesReceipt.FOB)
                            sqlString = sqlString & ",FOB=@FOB"
                        End If

                        If oSalesReceipt.Subtotal <> "" Then
                            ' Convert.ToDecimal parses with the invariant culture and allows group
                            ' separators. "12.50" gives 12.50 on any machine. Text that cannot be
                            ' parsed throws FormatException and lands in the Catch.
                            .Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(oSalesReceipt.Subtotal, Globalization.CultureInfo.InvariantCulture))
                            ' Only the placeholder name goes into the text; the parsed Decimal
                            ' travels in the parameter. No decimal separator ever appears in the
                            ' SQL, whatever the server's language settings.
                            sqlString = sqlString & ",Subtotal=@Subtotal"
                        End If

                        ' The sales tax item reference pair follows the same per-half rule.
                        If oSalesReceipt.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", oSalesReceipt.ItemSalesTaxRef_ListID)
                            sqlString = sqlString & ",ItemSalesTaxRef_ListID=@ItemSalesTaxRef_ListID"
                        End If

                        If oSalesReceipt.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", oSalesReceipt.ItemSalesTaxRef_FullName)
                            sqlString = sqlString & ",ItemSalesTaxRef_FullName=@ItemSalesTaxRef_FullName"
                        End If

                        ' The percentage is stored as given, not scaled: "8.25" is sent as 8.25,
                        ' not 0.0825.
                        If oSalesReceipt.SalesTaxPercentage <> "" Then
                            .Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(oSalesReceipt.SalesTaxPercentage, Globalization.CultureInfo.InvariantCulture))
                            sqlString = sqlString & ",SalesTaxPercentage=@SalesTaxPercentage"
                        End If

                        ' SalesTaxTotal uses the same invariant-culture decimal parse. "1.5E2"
                        ' throws FormatException, because exponent notation is not allowed by this
                        ' overload's number style.
                        If oSalesReceipt.SalesTaxTotal <> "" Then
                            .Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(oSalesReceipt.SalesTaxTotal, Globalization.CultureInfo.InvariantCulture))
                            sqlString = sqlString & ",SalesTaxTotal=@SalesTaxTotal"
                        End If

                        ' A leading sign is allowed, so "-15.00" gives -15.00, and "1,250.00"
                        ' gives 1250.00 because the comma is read as a group separator.
                        If oSalesReceipt.TotalAmount <> "" Then
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(oSalesReceipt.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                            sqlString = sqlString & ",TotalAmount=@TotalAmount"
                        End If

                        ' The currency reference pair follows the same per-half rule.
                        If oSalesReceipt.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", oSalesReceipt.CurrencyRef_ListID)
                            sqlString = sqlString & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If

                        If oSalesReceipt.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", oSalesReceipt.CurrencyRef_FullName)
                            sqlString = sqlString & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If

                        ' ExchangeRate keeps all of its decimal digits in the parsed Decimal.
                        ' "1.234567" is sent as 1.234567, and the column's scale decides what is
                        ' stored.
                        If oSalesReceipt.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(oSalesReceipt.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            sqlString = sqlString & ",ExchangeRate=@ExchangeRate"
                        End If

                        ' The home-currency total is taken from the source as given; nothing here
                        ' multiplies TotalAmount by ExchangeRate.
                        If oSalesReceipt.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(oSalesReceipt.TotalAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            sqlString = sqlString & ",TotalAmountInHomeCurrency=@TotalAmountInHomeCurrency"
                        End If

                        ' The parameter is named @FooMemo while the column is [Memo]. The two
                        ' names only need to match between the placeholder and the parameter. The
                        ' square brackets quote the column name as an identifier.
                        If oSalesReceipt.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", oSalesReceipt.Memo)
                            sqlString = sqlString & ",[Memo]=@FooMemo"
                        End If

                        ' The customer message reference pair follows the same per-half rule.
                        If oSalesReceipt.CustomerMsgRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", oSalesReceipt.CustomerMsgRef_ListID)
                            sqlString = sqlString & ",CustomerMsgRef_ListID=@CustomerMsgRef_ListID"
                        End If

                        If oSalesReceipt.CustomerMsgRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", oSalesReceipt.CustomerMsgRef_FullName)
                            sqlString = sqlString & ",CustomerMsgRef_FullName=@CustomerMsgRef_FullName"
                        End If

                        ' IsToBePrinted goes through Convert.ToBoolean, so only "true" or "false"
                        ' text, in any case, is accepted.
                        If oSalesReceipt.IsToBePrinted <> "" Then
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(oSalesReceipt.IsToBePrinted))
                            sqlString = sqlString & ",IsToBePrinted=@IsToBePrinted"
                        End If

                        ' IsToBeEmailed is parsed the same way. A value such as "Y" fails and
                        ' skips the whole receipt, not just this column.
                        If oSalesReceipt.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(oSalesReceipt.IsToBeEmailed))
                            sqlString = sqlString & ",IsToBeEmailed=@IsToBeEmailed"
                        End If

                        ' IsTaxIncluded is also parsed with Convert.ToBoolean and sent as a bit.
                        If oSalesReceipt.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(oSalesReceipt.IsTaxIncluded))
                            sqlString = sqlString & ",IsTaxIncluded=@IsTaxIncluded"
                        End If

                        ' The customer sales tax code pair follows the same per-half rule.
                        If oSalesReceipt.CustSalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", oSalesReceipt.CustSalesTaxCodeRef_ListID)
                            sqlString = sqlString & ",CustSalesTaxCodeRef_ListID=@CustSalesTaxCodeRef_ListID"
                        End If

                        If oSalesReceipt.CustSalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", oSalesReceipt.CustSalesTaxCodeRef_FullName)
                            sqlString = sqlString & ",CustSalesTaxCodeRef_FullName=@CustSalesTaxCodeRef_FullName"
                        End If

                        ' The deposit account reference pair follows the same per-half rule.
                        If oSalesReceipt.DepositToAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_ListID", oSalesReceipt.DepositToAccountRef_ListID)
                            sqlString = sqlString & ",DepositToAccountRef_ListID=@DepositToAccountRef_ListID"
                        End If

                        If oSalesReceipt.DepositToAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_FullName", oSalesReceipt.DepositToAccountRef_FullName)
                            sqlString = sqlString & ",DepositToAccountRef_FullName=@DepositToAccountRef_FullName"
                        End If

                        ' The card number is stored as text, so leading zeros and any separators
                        ' are kept as they arrive.
                        If oSalesReceipt.CCTII_CreditCardNumber <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardNumber", oSalesReceipt.CCTII_CreditCardNumber)
                            sqlString = sqlString & ",CCTII_CreditCardNumber=@CCTII_CreditCardNumber"
                        End If

                        ' "07" parses to 7. The month is not range-checked here, so "13" is
                        ' accepted by Int32.Parse and sent as 13.
                        If oSalesReceipt.CCTII_ExpirationMonth <> "" Then
                            .Parameters.AddWithValue("@CCTII_ExpirationMonth", Int32.Parse(oSalesReceipt.CCTII_ExpirationMonth))
                            sqlString = sqlString & ",CCTII_ExpirationMonth=@CCTII_ExpirationMonth"
                        End If

                        ' The year is parsed as an integer with no widening: "25" is sent as 25.
                        If oSalesReceipt.CCTII_ExpirationYear <> "" Then
                            .Parameters.AddWithValue("@CCTII_ExpirationYear", Int32.Parse(oSalesReceipt.CCTII_ExpirationYear))
                            sqlString = sqlString & ",CCTII_ExpirationYear=@CCTII_ExpirationYear"
                        End If

                        ' Name, address and postal code for the card are plain text pieces, each
                        ' written only when non-empty.
                        If oSalesReceipt.CCTII_NameOnCard <> "" Then
                            .Parameters.AddWithValue("@CCTII_NameOnCard", oSalesReceipt.CCTII_NameOnCard)
                            sqlString = sqlString & ",CCTII_NameOnCard=@CCTII_NameOnCard"
                        End If

                        If oSalesReceipt.CCTII_CreditCardAddress <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardAddress", oSalesReceipt.CCTII_CreditCardAddress)
                            sqlString = sqlString & ",CCTII_CreditCardAddress=@CCTII_CreditCardAddress"
                        End If

                        If oSalesReceipt.CCTII_CreditCardPostalCode <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardPostalCode", oSalesReceipt.CCTII_CreditCardPostalCode)
                            sqlString = sqlString & ",CCTII_CreditCardPostalCode=@CCTII_CreditCardPostalCode"
                        End If

                        ' Commercial card code, transaction mode and card transaction type are
                        ' stored as text, with no check against a set of allowed values.
                        If oSalesReceipt.CCTII_CommercialCardCode <> "" Then
                            .Parameters.AddWithValue("@CCTII_CommercialCardCode", oSalesReceipt.CCTII_CommercialCardCode)
                            sqlString = sqlString & ",CCTII_CommercialCardCode=@CCTII_CommercialCardCode"
                        End If

                        If oSalesReceipt.CCTII_TransactionMode <> "" Then
                            .Parameters.AddWithValue("@CCTII_TransactionMode", oSalesReceipt.CCTII_TransactionMode)
                            sqlString = sqlString & ",CCTII_TransactionMode=@CCTII_TransactionMode"
                        End If

                        If oSalesReceipt.CCTII_CreditCardTxnType <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardTxnType", oSalesReceipt.CCTII_CreditCardTxnType)
                            sqlString = sqlString & ",CCTII_CreditCardTxnType=@CCTII_CreditCardTxnType"
                        End If

                        ' Int32.Parse allows a leading minus, so a result code of "-1" is stored
                        ' as -1.
                        If oSalesReceipt.CCTRI_ResultCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ResultCode", Int32.Parse(oSalesReceipt.CCTRI_ResultCode))
                            sqlString = sqlString & ",CCTRI_ResultCode=@CCTRI_ResultCode"
                        End If

                        ' The result message is free text.
                        If oSalesReceipt.CCTRI_ResultMessage <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ResultMessage", oSalesReceipt.CCTRI_ResultMessage)
                            sqlString = sqlString & ",CCTRI_ResultMessage=@CCTRI_ResultMessage"
                        End If

                        ' Transaction ID, merchant account number and authorization code are
                        ' stored as text, never as numbers.
                        If oSalesReceipt.CCTRI_CreditCardTransID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_CreditCardTransID", oSalesReceipt.CCTRI_CreditCardTransID)
                            sqlString = sqlString & ",CCTRI_CreditCardTransID=@CCTRI_CreditCardTransID"
                        End If

                        If oSalesReceipt.CCTRI_MerchantAccountNumber <> "" Then
                            .Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", oSalesReceipt.CCTRI_MerchantAccountNumber)
                            sqlString = sqlString & ",CCTRI_MerchantAccountNumber=@CCTRI_MerchantAccountNumber"
                        End If

                        If oSalesReceipt.CCTRI_AuthorizationCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AuthorizationCode", oSalesReceipt.CCTRI_AuthorizationCode)
                            sqlString = sqlString & ",CCTRI_AuthorizationCode=@CCTRI_AuthorizationCode"
                        End If

                        ' The address and postal-code match results are stored as the text
                        ' received.
                        If oSalesReceipt.CCTRI_AVSStreet <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSStreet", oSalesReceipt.CCTRI_AVSStreet)
                            sqlString = sqlString & ",CCTRI_AVSStreet=@CCTRI_AVSStreet"
                        End If

                        If oSalesReceipt.CCTRI_AVSZip <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSZip", oSalesReceipt.CCTRI_AVSZip)
                            sqlString = sqlString & ",CCTRI_AVSZip=@CCTRI_AVSZip"
                        End If

                        ' The security code match result is stored as text.
                        If oSalesReceipt.CCTRI_CardSecurityCodeMatch <> "" Then
                            .Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", oSalesReceipt.CCTRI_CardSecurityCodeMatch)
                            sqlString = sqlString & ",CCTRI_CardSecurityCodeMatch=@CCTRI_CardSecurityCodeMatch"
                        End If

                        ' ReconBatchID is text.
                        If oSalesReceipt.CCTRI_ReconBatchID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ReconBatchID", oSalesReceipt.CCTRI_ReconBatchID)
                            sqlString = sqlString & ",CCTRI_ReconBatchID=@CCTRI_ReconBatchID"
                        End If

                        ' PaymentGroupingCode is parsed with Int32.Parse and fails the receipt on
                        ' non-numeric text.
                        If oSalesReceipt.CCTRI_PaymentGroupingCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Int32.Parse(oSalesReceipt.CCTRI_PaymentGroupingCode))
                            sqlString = sqlString & ",CCTRI_PaymentGroupingCode=@CCTRI_PaymentGroupingCode"
                        End If

                        If oSalesReceipt.CCTRI_PaymentStatus <> "" Then
                            .Parameters.AddWithValue("@CCTRI_PaymentStatus", oSalesReceipt.CCTRI_PaymentStatus)
                            sqlString = sqlString & ",CCTRI_PaymentStatus=@CCTRI_PaymentStatus"
                        End If

                        ' The authorization time is a DateTime parsed with the current culture,
                        ' like the other dates.
                        If oSalesReceipt.CCTRI_TxnAuthorizationTime <> "" Then
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(oSalesReceipt.CCTRI_TxnAuthorizationTime))
                            sqlString = sqlString & ",CCTRI_TxnAuthorizationTime=@CCTRI_TxnAuthorizationTime"
                        End If

                        ' The authorization stamp must fit an Int32. A value above 2147483647
                        ' throws OverflowException and sends the receipt to the Catch.
                        If oSalesReceipt.CCTRI_TxnAuthorizationStamp <> "" Then
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Int32.Parse(oSalesReceipt.CCTRI_TxnAuthorizationStamp))
                            sqlString = sqlString & ",CCTRI_TxnAuthorizationStamp=@CCTRI_TxnAuthorizationStamp"
                        End If

                        If oSalesReceipt.CCTRI_ClientTransID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ClientTransID", oSalesReceipt.CCTRI_ClientTransID)
                            sqlString = sqlString & ",CCTRI_ClientTransID=@CCTRI_ClientTransID"
                        End If

                        ' Other is stored as text when present.
                        If oSalesReceipt.Other <> "" Then
                            .Parameters.AddWithValue("@Other", oSalesReceipt.Other)
                            sqlString = sqlString & ",Other=@Other"
                        End If

                        ' ExternalGUID is stored as the string received and is not parsed as a
                        ' Guid, so any text format is written unchanged.
                        If oSalesReceipt.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", oSalesReceipt.ExternalGUID)
                            sqlString = sqlString & ",ExternalGUID=@ExternalGUID"
                        End If

                        ' CustomField1 through CustomField15 are each written only when non-empty.
                        ' Clearing one at the source leaves the stored value in an UPDATE.
                        If oSalesReceipt.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", oSalesReceipt.CustomField1)
                            sqlString = sqlString & ",CustomField1=@CustomField1"
                        End If

                        If oSalesReceipt.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", oSalesReceipt.CustomField2)
                            sqlString = sqlString & ",CustomField2=@CustomField2"
                        End If

                        If oSalesReceipt.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", oSalesReceipt.CustomField3)
                            sqlString = sqlString & ",CustomField3=@CustomField3"
                        End If

                        If oSalesReceipt.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", oSalesReceipt.CustomField4)
                            sqlString = sqlString & ",CustomField4=@CustomField4"
                        End If

                        If oSalesReceipt.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", oSalesReceipt.CustomField5)
                            sqlString = sqlString & ",CustomField5=@CustomField5"
                        End If

                        If oSalesReceipt.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", oSalesReceipt.CustomField6)
                            sqlString = sqlString & ",CustomField6=@CustomField6"
                        End If

                        If oSalesReceipt.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", oSalesReceipt.CustomField7)
                            sqlString = sqlString & ",CustomField7=@CustomField7"
                        End If

                        If oSalesReceipt.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", oSalesReceipt.CustomField8)
                            sqlString = sqlString & ",CustomField8=@CustomField8"
                        End If

                        If oSalesReceipt.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", oSalesReceipt.CustomField9)
                            sqlString = sqlString & ",CustomField9=@CustomField9"
                        End If

                        ' CustomField10 onward follow the same pattern. Parameter names stay
                        ' distinct because each one carries its number.
                        If oSalesReceipt.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", oSalesReceipt.CustomField10)
                            sqlString = sqlString & ",CustomField10=@CustomField10"
                        End If

                        If oSalesReceipt.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", oSalesReceipt.CustomField11)
                            sqlString = sqlString & ",CustomField11=@CustomField11"
                        End If

                        If oSalesReceipt.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", oSalesReceipt.CustomField12)
                            sqlString = sqlString & ",CustomField12=@CustomField12"
                        End If

                        If oSalesReceipt.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", oSalesReceipt.CustomField13)
                            sqlString = sqlString & ",CustomField13=@CustomField13"
                        End If

                        If oSalesReceipt.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", oSalesReceipt.CustomField14)
                            sqlString = sqlString & ",CustomField14=@CustomField14"
                        End If

                        ' CustomField15 is the last optional piece before the fixed LSData piece.
                        If oSalesReceipt.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", oSalesReceipt.CustomField15)
                            sqlString = sqlString & ",CustomField15=@CustomField15"
                        End If

                        ' Every UPDATE writes an empty string to LSData, whatever was stored
                        ' before. Because this piece is always added, the SET list is never empty,
                        ' even when every optional field is blank.
                        .Parameters.AddWithValue("@LSData", "")
                        sqlString = sqlString & ",LSData=@LSData"
                        ' Worked case: with TimeCreated blank and TimeModified set, the text reads
                        ' "UPDATE salesreceipt Set ,TimeModified=…", and this Replace turns it
                        ' into "UPDATE salesreceipt Set TimeModified=…". With TimeCreated present
                        ' there is no match and the text is unchanged.
                        sqlString = sqlString.Replace("UPDATE salesreceipt Set ,", "UPDATE salesreceipt Set ")

                        ' UserData is added after the Replace. Its leading comma is always valid
                        ' because the LSData piece is always in front of it.
                        If oSalesReceipt.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", oSalesReceipt.UserData)
                            sqlString = sqlString & ",UserData=@UserData"
                        End If

                        ' The WHERE clause is always appended. This fragment is the only thing
                        ' that limits the UPDATE to one receipt, because nothing else in the
                        ' SET-building code adds a filter.
                        .Parameters.AddWithValue("@TxnID", If(oSalesReceipt.TxnID, ""))
                        ' The leading space keeps the WHERE keyword apart from the last SET piece.
                        sqlString = sqlString & " WHERE TxnID=@TxnID"

                        ' The connection and text are attached only now, once every piece and its
                        ' parameter are in place.
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlString
                    End With

                    ' The returned row count is not used.
                    commandSQL.ExecuteNonQuery()

                    ' The command is disposed here so the next receipt starts with a fresh one.
                    commandSQL.Dispose()

                    ' gRowsUpdated rises only after ExecuteNonQuery returns, so failed receipts
                    ' add nothing. It rises by one per receipt, however many rows the WHERE
                    ' matched.
                    GlobalVariable.gRowsUpdated = GlobalVariable.gRowsUpdated + 1
                Else
                    ' Both lists are cleared for each receipt, so columns from a previous receipt
                    ' never leak into this INSERT.
                    sqlSubString = ""
                    sqlSubParams = ""

                    ' The statement is finished only after every column is known, by adding the
                    ' two lists and the VALUES keyword.
                    sqlString = "INSERT INTO salesreceipt ( "

                    ' A fresh command for this receipt's INSERT, separate from the lookup command
                    ' disposed earlier.
                    commandSQL = New SqlCommand

                    With commandSQL
                        .Parameters.Clear()

                        ' TxnID is the only column added without a leading comma. When it is empty
                        ' or Nothing, the first column added does carry a comma, which TrimStart
                        ' removes later.
                        If oSalesReceipt.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", oSalesReceipt.TxnID)
                            sqlSubString = sqlSubString & "TxnID"
                            sqlSubParams = sqlSubParams & "@TxnID"
                        End If

                        ' TimeCreated is parsed with the current culture, and a parse failure
                        ' skips the INSERT for this receipt.
                        If oSalesReceipt.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(oSalesReceipt.TimeCreated))
                            sqlSubString = sqlSubString & ",TimeCreated"
                            sqlSubParams = sqlSubParams & ",@TimeCreated"
                        End If

                        ' TimeModified follows the same rule, with a comma before both its column
                        ' name and its placeholder.
                        If oSalesReceipt.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(oSalesReceipt.TimeModified))
                            sqlSubString = sqlSubString & ",TimeModified"
                            sqlSubParams = sqlSubParams & ",@TimeModified"
                        End If

                        ' EditSequence is inserted as text.
                        If oSalesReceipt.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", oSalesReceipt.EditSequence)
                            sqlSubString = sqlSubString & ",EditSequence"
                            sqlSubParams = sqlSubParams & ",@EditSequence"
                        End If

                        ' TxnNumber must be plain integer text. "1,024" or an empty-looking "  "
                        ' never gets here as blank; "  " is non-empty and throws FormatException.
                        If oSalesReceipt.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(oSalesReceipt.TxnNumber))
                            sqlSubString = sqlSubString & ",TxnNumber"
                            sqlSubParams = sqlSubParams & ",@TxnNumber"
                        End If

                        ' Each half of a reference pair is inserted only when it holds text, so a
                        ' missing half leaves that column to its default or NULL.
                        If oSalesReceipt.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", oSalesReceipt.CustomerRef_ListID)
                            sqlSubString = sqlSubString & ",CustomerRef_ListID"
                            sqlSubParams = sqlSubParams & ",@CustomerRef_ListID"
                        End If

                        If oSalesReceipt.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", oSalesReceipt.CustomerRef_FullName)
                            sqlSubString = sqlSubString & ",CustomerRef_FullName"
                            sqlSubParams = sqlSubParams & ",@CustomerRef_FullName"
                        End If

                        If oSalesReceipt.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", oSalesReceipt.ClassRef_ListID)
                            sqlSubString = sqlSubString & ",ClassRef_ListID"
                            sqlSubParams = sqlSubParams & ",@ClassRef_ListID"
                        End If

                        If oSalesReceipt.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", oSalesReceipt.ClassRef_FullName)
                            sqlSubString = sqlSubString & ",ClassRef_FullName"
                            sqlSubParams = sqlSubParams & ",@ClassRef_FullName"
                        End If

                        If oSalesReceipt.TemplateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", oSalesReceipt.TemplateRef_ListID)
                            sqlSubString = sqlSubString & ",TemplateRef_ListID"
                            sqlSubParams = sqlSubParams & ",@TemplateRef_ListID"
                        End If

                        If oSalesReceipt.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", oSalesReceipt.TemplateRef_FullName)
                            sqlSubString = sqlSubString & ",TemplateRef_FullName"
                            sqlSubParams = sqlSubParams & ",@TemplateRef_FullName"
                        End If

                        ' TxnDate is parsed with the current culture.
                        If oSalesReceipt.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(oSalesReceipt.TxnDate))
                            sqlSubString = sqlSubString & ",TxnDate"
                            sqlSubParams = sqlSubParams & ",@TxnDate"
                        End If

                        ' RefNumber keeps leading zeros because it is inserted as text.
                        If oSalesReceipt.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", oSalesReceipt.RefNumber)
                            sqlSubString = sqlSubString & ",RefNumber"
                            sqlSubParams = sqlSubParams & ",@RefNumber"
                        End If

                        ' The bill address fields are inserted one by one, each only when
                        ' non-empty.
                        If oSalesReceipt.BillAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr1", oSalesReceipt.BillAddress_Addr1)
                            sqlSubString = sqlSubString & ",BillAddress_Addr1"
                            sqlSubParams = sqlSubParams & ",@BillAddress_Addr1"
                        End If

                        If oSalesReceipt.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", oSalesReceipt.BillAddress_Addr2)
                            sqlSubString = sqlSubString & ",BillAddress_Addr2"
                            sqlSubParams = sqlSubParams & ",@BillAddress_Addr2"
                        End If

                        If oSalesReceipt.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", oSalesReceipt.BillAddress_Addr3)
                            sqlSubString = sqlSubString & ",BillAddress_Addr3"
                            sqlSubParams = sqlSubParams & ",@BillAddress_Addr3"
                        End If

                        If oSalesReceipt.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", oSalesReceipt.BillAddress_Addr4)
                            sqlSubString = sqlSubString & ",BillAddress_Addr4"
                            sqlSubParams = sqlSubParams & ",@BillAddress_Addr4"
                        End If

                        If oSalesReceipt.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", oSalesReceipt.BillAddress_Addr5)
                            sqlSubString = sqlSubString & ",BillAddress_Addr5"
                            sqlSubParams = sqlSubParams & ",@BillAddress_Addr5"
                        End If

                        If oSalesReceipt.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", oSalesReceipt.BillAddress_City)
                            sqlSubString = sqlSubString & ",BillAddress_City"
                            sqlSubParams = sqlSubParams & ",@BillAddress_City"
                        End If

                        If oSalesReceipt.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", oSalesReceipt.BillAddress_State)
                            sqlSubString = sqlSubString & ",BillAddress_State"
                            sqlSubParams = sqlSubParams & ",@BillAddress_State"
                        End If

                        If oSalesReceipt.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", oSalesReceipt.BillAddress_PostalCode)
                            sqlSubString = sqlSubString & ",BillAddress_PostalCode"
                            sqlSubParams = sqlSubParams & ",@BillAddress_PostalCode"
                        End If

                        If oSalesReceipt.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", oSalesReceipt.BillAddress_Country)
                            sqlSubString = sqlSubString & ",BillAddress_Country"
                            sqlSubParams = sqlSubParams & ",@BillAddress_Country"
                        End If

                        If oSalesReceipt.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", oSalesReceipt.BillAddress_Note)
                            sqlSubString = sqlSubString & ",BillAddress_Note"
                            sqlSubParams = sqlSubParams & ",@BillAddress_Note"
                        End If

                        ' The ship address fields are inserted independently of the bill address.
                        If oSalesReceipt.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", oSalesReceipt.ShipAddress_Addr1)
                            sqlSubString = sqlSubString & ",ShipAddress_Addr1"
                            sqlSubParams = sqlSubParams & ",@ShipAddress_Addr1"
                        End If

                        If oSalesReceipt.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", oSalesReceipt.ShipAddress_Addr2)
                            sqlSubString = sqlSubString & ",ShipAddress_Addr2"
                            sqlSubParams = sqlSubParams & ",@ShipAddress_Addr2"
                        End If

                        If oSalesReceipt.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", oSalesReceipt.ShipAddress_Addr3)
                            sqlSubString = sqlSubString & ",ShipAddress_Addr3"
                            sqlSubParams = sqlSubParams & ",@ShipAddress_Addr3"
                        End If

                        If oSalesReceipt.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", oSalesReceipt.ShipAddress_Addr4)
                            sqlSubString = sqlSubString & ",ShipAddress_Addr4"
                            sqlSubParams = sqlSubParams & ",@ShipAddress_Addr4"
                        End If

                        If oSalesReceipt.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", oSalesReceipt.ShipAddress_Addr5)
                            sqlSubString = sqlSubString & ",ShipAddress_Addr5"
                            sqlSubParams = sqlSubParams & ",@ShipAddress_Addr5"
                        End If

                        If oSalesReceipt.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", oSalesReceipt.ShipAddress_City)
                            sqlSubString = sqlSubString & ",ShipAddress_City"
                            sqlSubParams = sqlSubParams & ",@ShipAddress_City"
                        End If

                        If oSalesReceipt.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", oSalesReceipt.ShipAddress_State)
                            sqlSubString = sqlSubString & ",ShipAddress_State"
                            sqlSubParams = sqlSubParams & ",@ShipAddress_State"
                        End If

                        If oSalesReceipt.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", oSalesReceipt.ShipAddress_PostalCode)
                            sqlSubString = sqlSubString & ",ShipAddress_PostalCode"
                            sqlSubParams = sqlSubParams & ",@ShipAddress_PostalCode"
                        End If

                        If oSalesReceipt.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", oSalesReceipt.ShipAddress_Country)
                            sqlSubString = sqlSubString & ",ShipAddress_Country"
                            sqlSubParams = sqlSubParams & ",@ShipAddress_Country"
                        End If

                        If oSalesReceipt.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", oSalesReceipt.ShipAddress_Note)
                            sqlSubString = sqlSubString & ",ShipAddress_Note"
                            sqlSubParams = sqlSubParams & ",@ShipAddress_Note"
                        End If

                        ' IsPending accepts only "true" or "false" text in any case. Anything else
                        ' skips this receipt's INSERT.
                        If oSalesReceipt.IsPending <> "" Then
                            .Parameters.AddWithValue("@IsPending", Convert.ToBoolean(oSalesReceipt.IsPending))
                            sqlSubString = sqlSubString & ",IsPending"
                            sqlSubParams = sqlSubParams & ",@IsPending"
                        End If

                        ' CheckNumber is inserted as text.
                        If oSalesReceipt.CheckNumber <> "" Then
                            .Parameters.AddWithValue("@CheckNumber", oSalesReceipt.CheckNumber)
                            sqlSubString = sqlSubString & ",CheckNumber"
                            sqlSubParams = sqlSubParams & ",@CheckNumber"
                        End If

                        If oSalesReceipt.PaymentMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_ListID", oSalesReceipt.PaymentMethodRef_ListID)
                            sqlSubString = sqlSubString & ",PaymentMethodRef_ListID"
                            sqlSubParams = sqlSubParams & ",@PaymentMethodRef_ListID"
                        End If

                        If oSalesReceipt.PaymentMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_FullName", oSalesReceipt.PaymentMethodRef_FullName)
                            sqlSubString = sqlSubString & ",PaymentMethodRef_FullName"
                            sqlSubParams = sqlSubParams & ",@PaymentMethodRef_FullName"
                        End If

                        ' DueDate is parsed like the other dates.
                        If oSalesReceipt.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(oSalesReceipt.DueDate))
                            sqlSubString = sqlSubString & ",DueDate"
                            sqlSubParams = sqlSubParams & ",@DueDate"
                        End If

                        If oSalesReceipt.SalesRepRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", oSalesReceipt.SalesRepRef_ListID)
                            sqlSubString = sqlSubString & ",SalesRepRef_ListID"
                            sqlSubParams = sqlSubParams & ",@SalesRepRef_ListID"
                        End If

                        If oSalesReceipt.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", oSalesReceipt.SalesRepRef_FullName)
                            sqlSubString = sqlSubString & ",SalesRepRef_FullName"
                            sqlSubParams = sqlSubParams & ",@SalesRepRef_FullName"
                        End If

                        ' ShipDate is parsed like the other dates.
                        If oSalesReceipt.ShipDate <> "" Then
                            .Parameters.AddWithValue("@ShipDate", Convert.ToDateTime(oSalesReceipt.ShipDate))
                            sqlSubString = sqlSubString & ",ShipDate"
                            sqlSubParams = sqlSubParams & ",@ShipDate"
                        End If

                        If oSalesReceipt.ShipMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", oSalesReceipt.ShipMethodRef_ListID)
                            sqlSubString = sqlSubString & ",ShipMethodRef_ListID"
                            sqlSubParams = sqlSubParams & ",@ShipMethodRef_ListID"
                        End If

                        If oSalesReceipt.ShipMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", oSalesReceipt.ShipMethodRef_FullName)
                            sqlSubString = sqlSubString & ",ShipMethodRef_FullName"
                            sqlSubParams = sqlSubParams & ",@ShipMethodRef_FullName"
                        End If

                        ' FOB is inserted as text.
                        If oSalesReceipt.FOB <> "" Then
                            .Parameters.AddWithValue("@FOB", oSalesReceipt.FOB)
                            sqlSubString = sqlSubString & ",FOB"
                            sqlSubParams = sqlSubParams & ",@FOB"
                        End If

                        ' Subtotal is parsed with the invariant culture: "1,250.50" gives 1250.50
                        ' on any machine, while "1.250,50" throws.
                        If oSalesReceipt.Subtotal <> "" Then
                            .Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(oSalesReceipt.Subtotal, Globalization.CultureInfo.InvariantCulture))
                            sqlSubString = sqlSubString & ",Subtotal"
                            sqlSubParams = sqlSubParams & ",@Subtotal"
                        End If

                        If oSalesReceipt.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", oSalesReceipt.ItemSalesTaxRef_ListID)
                            sqlSubString = sqlSubString & ",ItemSalesTaxRef_ListID"
                            sqlSubParams = sqlSubParams & ",@ItemSalesTaxRef_ListID"
                        End If

                        If oSalesReceipt.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", oSalesReceipt.ItemSalesTaxRef_FullName)
                            sqlSubString = sqlSubString & ",ItemSalesTaxRef_FullName"
                            sqlSubParams = sqlSubParams & ",@ItemSalesTaxRef_FullName"
                        End If

                        ' The percentage is stored as given, so "8.25" is inserted as 8.25.
                        If oSalesReceipt.SalesTaxPercentage <> "" Then
                            .Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(oSalesReceipt.SalesTaxPercentage, Globalization.CultureInfo.InvariantCulture))
                            sqlSubString = sqlSubString & ",SalesTaxPercentage"
                            sqlSubParams = sqlSubParams & ",@SalesTaxPercentage"
                        End If

                        If oSalesReceipt.SalesTaxTotal <> "" Then
                            .Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(oSalesReceipt.SalesTaxTotal, Globalization.CultureInfo.InvariantCulture))
                            sqlSubString = sqlSubString & ",SalesTaxTotal"
                            sqlSubParams = sqlSubParams & ",@SalesTaxTotal"
                        End If

                        ' TotalAmount is parsed like Subtotal. A malformed total ends the INSERT
                        ' for this receipt before anything is sent.
                        If oSalesReceipt.TotalAmount <> "" Then
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(oSalesReceipt.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                            sqlSubString = sqlSubString & ",TotalAmount"
                            sqlSubParams = sqlSubParams & ",@TotalAmount"
                        End If

                        If oSalesReceipt.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", oSalesReceipt.CurrencyRef_ListID)
                            sqlSubString = sqlSubString & ",CurrencyRef_ListID"
                            sqlSubParams = sqlSubParams & ",@CurrencyRef_ListID"
                        End If

                        If oSalesReceipt.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", oSalesReceipt.CurrencyRef_FullName)
                            sqlSubString = sqlSubString & ",CurrencyRef_FullName"
                            sqlSubParams = sqlSubParams & ",@CurrencyRef_FullName"
                        End If

                        If oSalesReceipt.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(oSalesReceipt.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            sqlSubString = sqlSubString & ",ExchangeRate"
                            sqlSubParams = sqlSubParams & ",@ExchangeRate"
                        End If

                        If oSalesReceipt.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(oSalesReceipt.TotalAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            sqlSubString = sqlSubString & ",TotalAmountInHomeCurrency"
                            ' Exchange rate and home-currency total use the same invariant-culture
                            ' decimal parse as the other amounts.
                            sqlSubParams = sqlSubParams & ",@TotalAmountInHomeCurrency"
                        End If

                        ' The Memo column needs square brackets here as in the UPDATE, and the
                        ' @FooMemo placeholder must match the parameter name.
                        If oSalesReceipt.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", oSalesReceipt.Memo)
                            sqlSubString = sqlSubString & ",[Memo]"
                            sqlSubParams = sqlSubParams & ",@FooMemo"
                        End If

                        If oSalesReceipt.CustomerMsgRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", oSalesReceipt.CustomerMsgRef_ListID)
                            sqlSubString = sqlSubString & ",CustomerMsgRef_ListID"
                            sqlSubParams = sqlSubParams & ",@CustomerMsgRef_ListID"
                        End If

                        If oSalesReceipt.CustomerMsgRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", oSalesReceipt.CustomerMsgRef_FullName)
                            sqlSubString = sqlSubString & ",CustomerMsgRef_FullName"
                            sqlSubParams = sqlSubParams & ",@CustomerMsgRef_FullName"
                        End If

                        ' The three flag columns below go through Convert.ToBoolean and are sent
                        ' as bit values.
                        If oSalesReceipt.IsToBePrinted <> "" Then
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(oSalesReceipt.IsToBePrinted))
                            sqlSubString = sqlSubString & ",IsToBePrinted"
                            sqlSubParams = sqlSubParams & ",@IsToBePrinted"
                        End If

                        If oSalesReceipt.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(oSalesReceipt.IsToBeEmailed))
                            sqlSubString = sqlSubString & ",IsToBeEmailed"
                            sqlSubParams = sqlSubParams & ",@IsToBeEmailed"
                        End If

                        If oSalesReceipt.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(oSalesReceipt.IsTaxIncluded))
                            sqlSubString = sqlSubString & ",IsTaxIncluded"
                            sqlSubParams = sqlSubParams & ",@IsTaxIncluded"
                        End If

                        If oSalesReceipt.CustSalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", oSalesReceipt.CustSalesTaxCodeRef_ListID)
                            sqlSubString = sqlSubString & ",CustSalesTaxCodeRef_ListID"
                            sqlSubParams = sqlSubParams & ",@CustSalesTaxCodeRef_ListID"
                        End If

                        If oSalesReceipt.CustSalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", oSalesReceipt.CustSalesTaxCodeRef_FullName)
                            sqlSubString = sqlSubString & ",CustSalesTaxCodeRef_FullName"
                            sqlSubParams = sqlSubParams & ",@CustSalesTaxCodeRef_FullName"
                        End If

                        If oSalesReceipt.DepositToAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_ListID", oSalesReceipt.DepositToAccountRef_ListID)
                            sqlSubString = sqlSubString & ",DepositToAccountRef_ListID"
                            sqlSubParams = sqlSubParams & ",@DepositToAccountRef_ListID"
                        End If

                        If oSalesReceipt.DepositToAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_FullName", oSalesReceipt.DepositToAccountRef_FullName)
                            sqlSubString = sqlSubString & ",DepositToAccountRef_FullName"
                            sqlSubParams = sqlSubParams & ",@DepositToAccountRef_FullName"
                        End If

                        ' Card details are inserted as text, except expiration month and year,
                        ' which are parsed as integers.
                        If oSalesReceipt.CCTII_CreditCardNumber <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardNumber", oSalesReceipt.CCTII_CreditCardNumber)
                            sqlSubString = sqlSubString & ",CCTII_CreditCardNumber"
                            sqlSubParams = sqlSubParams & ",@CCTII_CreditCardNumber"
                        End If

                        ' "07" becomes 7. No range check happens here, so any integer that fits an
                        ' Int32 is inserted.
                        If oSalesReceipt.CCTII_ExpirationMonth <> "" Then
                            .Parameters.AddWithValue("@CCTII_ExpirationMonth", Int32.Parse(oSalesReceipt.CCTII_ExpirationMonth))
                            sqlSubString = sqlSubString & ",CCTII_ExpirationMonth"
                            sqlSubParams = sqlSubParams & ",@CCTII_ExpirationMonth"
                        End If

                        If oSalesReceipt.CCTII_ExpirationYear <> "" Then
                            .Parameters.AddWithValue("@CCTII_ExpirationYear", Int32.Parse(oSalesReceipt.CCTII_ExpirationYear))
                            sqlSubString = sqlSubString & ",CCTII_ExpirationYear"
                            sqlSubParams = sqlSubParams & ",@CCTII_ExpirationYear"
                        End If

                        If oSalesReceipt.CCTII_NameOnCard <> "" Then
                            .Parameters.AddWithValue("@CCTII_NameOnCard", oSalesReceipt.CCTII_NameOnCard)
                            sqlSubString = sqlSubString & ",CCTII_NameOnCard"
                            sqlSubParams = sqlSubParams & ",@CCTII_NameOnCard"
                        End If

                        If oSalesReceipt.CCTII_CreditCardAddress <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardAddress", oSalesReceipt.CCTII_CreditCardAddress)
                            sqlSubString = sqlSubString & ",CCTII_CreditCardAddress"
                            sqlSubParams = sqlSubParams & ",@CCTII_CreditCardAddress"
                        End If

                        If oSalesReceipt.CCTII_CreditCardPostalCode <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardPostalCode", oSalesReceipt.CCTII_CreditCardPostalCode)
                            sqlSubString = sqlSubString & ",CCTII_CreditCardPostalCode"
                            sqlSubParams = sqlSubParams & ",@CCTII_CreditCardPostalCode"
                        End If

                        If oSalesReceipt.CCTII_CommercialCardCode <> "" Then
                            .Parameters.AddWithValue("@CCTII_CommercialCardCode", oSalesReceipt.CCTII_CommercialCardCode)
                            sqlSubString = sqlSubString & ",CCTII_CommercialCardCode"
                            sqlSubParams = sqlSubParams & ",@CCTII_CommercialCardCode"
                        End If

                        If oSalesReceipt.CCTII_TransactionMode <> "" Then
                            .Parameters.AddWithValue("@CCTII_TransactionMode", oSalesReceipt.CCTII_TransactionMode)
                            sqlSubString = sqlSubString & ",CCTII_TransactionMode"
                            sqlSubParams = sqlSubParams & ",@CCTII_TransactionMode"
                        End If

                        If oSalesReceipt.CCTII_CreditCardTxnType <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardTxnType", oSalesReceipt.CCTII_CreditCardTxnType)
                            sqlSubString = sqlSubString & ",CCTII_CreditCardTxnType"
                            sqlSubParams = sqlSubParams & ",@CCTII_CreditCardTxnType"
                        End If

                        ' ResultCode may be negative, because Int32.Parse allows a leading sign.
                        If oSalesReceipt.CCTRI_ResultCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ResultCode", Int32.Parse(oSalesReceipt.CCTRI_ResultCode))
                            sqlSubString = sqlSubString & ",CCTRI_ResultCode"
                            sqlSubParams = sqlSubParams & ",@CCTRI_ResultCode"
                        End If

                        If oSalesReceipt.CCTRI_ResultMessage <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ResultMessage", oSalesReceipt.CCTRI_ResultMessage)
                            sqlSubString = sqlSubString & ",CCTRI_ResultMessage"
                            sqlSubParams = sqlSubParams & ",@CCTRI_ResultMessage"
                        End If

                        If oSalesReceipt.CCTRI_CreditCardTransID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_CreditCardTransID", oSalesReceipt.CCTRI_CreditCardTransID)
                            sqlSubString = sqlSubString & ",CCTRI_CreditCardTransID"
                            sqlSubParams = sqlSubParams & ",@CCTRI_CreditCardTransID"
                        End If

                        If oSalesReceipt.CCTRI_MerchantAccountNumber <> "" Then
                            .Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", oSalesReceipt.CCTRI_MerchantAccountNumber)
                            sqlSubString = sqlSubString & ",CCTRI_MerchantAccountNumber"
                            sqlSubParams = sqlSubParams & ",@CCTRI_MerchantAccountNumber"
                        End If

                        If oSalesReceipt.CCTRI_AuthorizationCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AuthorizationCode", oSalesReceipt.CCTRI_AuthorizationCode)
                            sqlSubString = sqlSubString & ",CCTRI_AuthorizationCode"
                            sqlSubParams = sqlSubParams & ",@CCTRI_AuthorizationCode"
                        End If

                        If oSalesReceipt.CCTRI_AVSStreet <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSStreet", oSalesReceipt.CCTRI_AVSStreet)
                            sqlSubString = sqlSubString & ",CCTRI_AVSStreet"
                            sqlSubParams = sqlSubParams & ",@CCTRI_AVSStreet"
                        End If

                        If oSalesReceipt.CCTRI_AVSZip <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSZip", oSalesReceipt.CCTRI_AVSZip)
                            sqlSubString = sqlSubString & ",CCTRI_AVSZip"
                            sqlSubParams = sqlSubParams & ",@CCTRI_AVSZip"
                        End If

                        If oSalesReceipt.CCTRI_CardSecurityCodeMatch <> "" Then
                            .Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", oSalesReceipt.CCTRI_CardSecurityCodeMatch)
                            sqlSubString = sqlSubString & ",CCTRI_CardSecurityCodeMatch"
                            sqlSubParams = sqlSubParams & ",@CCTRI_CardSecurityCodeMatch"
                        End If

                        If oSalesReceipt.CCTRI_ReconBatchID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ReconBatchID", oSalesReceipt.CCTRI_ReconBatchID)
                            sqlSubString = sqlSubString & ",CCTRI_ReconBatchID"
                            sqlSubParams = sqlSubParams & ",@CCTRI_ReconBatchID"
                        End If

                        ' PaymentGroupingCode must be integer text.
                        If oSalesReceipt.CCTRI_PaymentGroupingCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Int32.Parse(oSalesReceipt.CCTRI_PaymentGroupingCode))
                            sqlSubString = sqlSubString & ",CCTRI_PaymentGroupingCode"
                            sqlSubParams = sqlSubParams & ",@CCTRI_PaymentGroupingCode"
                        End If

                        If oSalesReceipt.CCTRI_PaymentStatus <> "" Then
                            .Parameters.AddWithValue("@CCTRI_PaymentStatus", oSalesReceipt.CCTRI_PaymentStatus)
                            sqlSubString = sqlSubString & ",CCTRI_PaymentStatus"
                            sqlSubParams = sqlSubParams & ",@CCTRI_PaymentStatus"
                        End If

                        ' The authorization time is parsed with the current culture.
                        If oSalesReceipt.CCTRI_TxnAuthorizationTime <> "" Then
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(oSalesReceipt.CCTRI_TxnAuthorizationTime))
                            sqlSubString = sqlSubString & ",CCTRI_TxnAuthorizationTime"
                            sqlSubParams = sqlSubParams & ",@CCTRI_TxnAuthorizationTime"
                        End If

                        ' The authorization stamp must fit an Int32, or the INSERT for this
                        ' receipt is abandoned.
                        If oSalesReceipt.CCTRI_TxnAuthorizationStamp <> "" Then
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Int32.Parse(oSalesReceipt.CCTRI_TxnAuthorizationStamp))
                            sqlSubString = sqlSubString & ",CCTRI_TxnAuthorizationStamp"
                            sqlSubParams = sqlSubParams & ",@CCTRI_TxnAuthorizationStamp"
                        End If

                        ' Other and ExternalGUID follow CCTRI_ClientTransID in this INSERT, in the
                        ' same order and with the same rules as in the UPDATE.
                        If oSalesReceipt.CCTRI_ClientTransID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ClientTransID", oSalesReceipt.CCTRI_ClientTransID)
                            sqlSubString = sqlSubString & ",CCTRI_ClientTransID"
                            sqlSubParams = sqlSubParams & ",@CCTRI_ClientTransID"
                        End If

                        If oSalesReceipt.Other <> "" Then
                            .Parameters.AddWithValue("@Other", oSalesReceipt.Other)
                            sqlSubString = sqlSubString & ",Other"
                            sqlSubParams = sqlSubParams & ",@Other"
                        End If

                        If oSalesReceipt.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", oSalesReceipt.ExternalGUID)
                            sqlSubString = sqlSubString & ",ExternalGUID"
                            sqlSubParams = sqlSubParams & ",@ExternalGUID"
                        End If

                        ' The fifteen custom fields are each inserted only when non-empty.
                        If oSalesReceipt.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", oSalesReceipt.CustomField1)
                            sqlSubString = sqlSubString & ",CustomField1"
                            sqlSubParams = sqlSubParams & ",@CustomField1"
                        End If

                        If oSalesReceipt.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", oSalesReceipt.CustomField2)
                            sqlSubString = sqlSubString & ",CustomField2"
                            sqlSubParams = sqlSubParams & ",@CustomField2"
                        End If

                        If oSalesReceipt.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", oSalesReceipt.CustomField3)
                            sqlSubString = sqlSubString & ",CustomField3"
                            sqlSubParams = sqlSubParams & ",@CustomField3"
                        End If

                        If oSalesReceipt.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", oSalesReceipt.CustomField4)
                            sqlSubString = sqlSubString & ",CustomField4"
                            sqlSubParams = sqlSubParams & ",@CustomField4"
                        End If

                        If oSalesReceipt.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", oSalesReceipt.CustomField5)
                            sqlSubString = sqlSubString & ",CustomField5"
                            sqlSubParams = sqlSubParams & ",@CustomField5"
                        End If

                        If oSalesReceipt.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", oSalesReceipt.CustomField6)
                            sqlSubString = sqlSubString & ",CustomField6"
                            sqlSubParams = sqlSubParams & ",@CustomField6"
                        End If

                        If oSalesReceipt.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", oSalesReceipt.CustomField7)
                            sqlSubString = sqlSubString & ",CustomField7"
                            sqlSubParams = sqlSubParams & ",@CustomField7"
                        End If

                        If oSalesReceipt.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", oSalesReceipt.CustomField8)
                            sqlSubString = sqlSubString & ",CustomField8"
                            sqlSubParams = sqlSubParams & ",@CustomField8"
                        End If

                        If oSalesReceipt.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", oSalesReceipt.CustomField9)
                            sqlSubString = sqlSubString & ",CustomField9"
                            sqlSubParams = sqlSubParams & ",@CustomField9"
                        End If

                        If oSalesReceipt.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", oSalesReceipt.CustomField10)
                            sqlSubString = sqlSubString & ",CustomField10"
                            sqlSubParams = sqlSubParams & ",@CustomField10"
                        End If

                        If oSalesReceipt.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", oSalesReceipt.CustomField11)
                            sqlSubString = sqlSubString & ",CustomField11"
                            sqlSubParams = sqlSubParams & ",@CustomField11"
                        End If

                        If oSalesReceipt.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", oSalesReceipt.CustomField12)
                            sqlSubString = sqlSubString & ",CustomField12"
                            sqlSubParams = sqlSubParams & ",@CustomField12"
                        End If

                        If oSalesReceipt.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", oSalesReceipt.CustomField13)
                            sqlSubString = sqlSubString & ",CustomField13"
                            sqlSubParams = sqlSubParams & ",@CustomField13"
                        End If

                        If oSalesReceipt.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", oSalesReceipt.CustomField14)
                            sqlSubString = sqlSubString & ",CustomField14"
                            sqlSubParams = sqlSubParams & ",@CustomField14"
                        End If

                        If oSalesReceipt.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", oSalesReceipt.CustomField15)
                            sqlSubString = sqlSubString & ",CustomField15"
                            sqlSubParams = sqlSubParams & ",@CustomField15"
                        End If

                        ' UserData is the last optional column. Unlike the UPDATE, the INSERT
                        ' never names LSData.
                        If oSalesReceipt.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", oSalesReceipt.UserData)
                            sqlSubString = sqlSubString & ",UserData"
                            sqlSubParams = sqlSubParams & ",@UserData"
                        End If

                        ' Worked case: TxnID blank, RefNumber and TotalAmount set. sqlSubString is
                        ' ",RefNumber,TotalAmount" and TrimStart makes it "RefNumber,TotalAmount".
                        ' The statement becomes "INSERT INTO salesreceipt ( RefNumber,TotalAmount
                        ' ) VALUES ( @RefNumber,@TotalAmount )". With every field blank, both
                        ' lists are empty and SQL Server rejects the statement, so the Catch logs
                        ' it.
                        sqlString = sqlString & sqlSubString.TrimStart(","c) & " ) VALUES ( " & sqlSubParams.TrimStart(","c) & " )"

                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = sqlString
                    End With

                    ' The returned row count is not read. An exception, such as a duplicate key or
                    ' an over-long value, goes to the Catch.
                    commandSQL.ExecuteNonQuery()

                    ' Disposed once it has run, so the next receipt builds its own command.
                    commandSQL.Dispose()

                    ' gRowsAdded rises only after the INSERT succeeds.
                    GlobalVariable.gRowsAdded = GlobalVariable.gRowsAdded + 1
                End If
            Catch ex As Exception
                ' commandSQL may hold the failed write command or, if the lookup failed, the
                ' lookup command. Either way it is disposed before the next receipt.
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                ' The log line carries the TxnID, the statement text with its placeholders, and
                ' the exception message. Parameter values are not logged. A Nothing TxnID
                ' concatenates as empty text.
                glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & oSalesReceipt.TxnID & ". " & sqlString & " " & ex.Message, gMyName, False)
                ' NewError records the table name and message alongside the log entry. The receipt
                ' is then skipped and the loop goes on.
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
            End Try
        Next

        'Sub-level get data (if user selected it)
        If gSupportSubTablesPopulate = True Then
            'Sales Receipt Line Ret List
            For Each oSalesReceipt In _salesReceiptList
                ' The rewrite happens only inside this check. A receipt that arrives with an
                ' empty line list gets only the delete of the salesreceiptlineret rows already
                ' stored for it.
                If oSalesReceipt.salesReceiptLineRetList.Count > 0 Then 'This transaction has line item ?
                    ' Each receipt's line pass has its own Try. A failure rolls that receipt back
                    ' and the loop moves on to the next receipt's lines.
                    Try
                        ' The cancel check comes before BEGIN TRANSACTION, so leaving here never
                        ' leaves a transaction open. Receipts with no lines reach no cancel check
                        ' in this pass.
                        If gCancel = True Then 'Cancel pressed
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' Stored lines are removed first and then reinserted one INSERT per line,
                        ' in one transaction. If a line fails to convert or insert, the Catch ends
                        ' this receipt's pass and rolls back the delete and the lines inserted
                        ' before the failure, so the stored lines stay as they were.
                        ExecSQLServerTxnText("BEGIN TRANSACTION")
                        ' The delete uses the receipt's TxnID as its key and runs inside the
                        ' transaction just begun, so a later failure undoes it.
                        DeleteChildRecordFromDB("salesreceiptlineret", oSalesReceipt.TxnID)

                        ' The status text changes to the line table for each receipt that has
                        ' lines.
                        RaiseEvent StatusEvent("Sending to database: SalesReceiptLineRet")

                        ' The counters restart for each receipt, so RecordEvent now reports "2 of
                        ' 5" lines for this receipt instead of the parent progress.
                        Dim iRecCounter As Long = 0
                        Dim iRecCount As Long = oSalesReceipt.salesReceiptLineRetList.Count

                        ' Lines are inserted in list order, one statement each.
                        For Each oSalesReceiptLineRet In oSalesReceipt.salesReceiptLineRetList
                            iRecCounter = iRecCounter + 1

                            ' Raised before the line's INSERT, so the count shown includes the
                            ' line being sent.
                            RaiseEvent RecordEvent(iRecCounter, iRecCount)

                            ' Cleared for each line, so no column leaks from the previous line
                            ' into this statement.
                            sqlSubString = ""
                            sqlSubParams = ""
                            sqlString = "INSERT INTO salesreceiptlineret ( "

                            ' A new command for each line; the previous one was disposed after it
                            ' ran.
                            commandSQL = New SqlCommand

                            With commandSQL
                                .Parameters.Clear()

                                ' TxnLineID is the only column without a leading comma. When it is
                                ' blank, TrimStart removes the comma carried by the next column.
                                If oSalesReceiptLineRet.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", oSalesReceiptLineRet.TxnLineID)
                                    sqlSubString = sqlSubString & "TxnLineID"
                                    sqlSubParams = sqlSubParams & "@TxnLineID"
                                End If

                                If oSalesReceiptLineRet.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", oSalesReceiptLineRet.ItemRef_ListID)
                                    sqlSubString = sqlSubString & ",ItemRef_ListID"
                                    sqlSubParams = sqlSubParams & ",@ItemRef_ListID"
                                End If

                                If oSalesReceiptLineRet.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", oSalesReceiptLineRet.ItemRef_FullName)
                                    sqlSubString = sqlSubString & ",ItemRef_FullName"
                                    sqlSubParams = sqlSubParams & ",@ItemRef_FullName"
                                End If

                                ' DESC is a T-SQL keyword, so the column name must stay in square
                                ' brackets or the statement will not parse. The parameter is named
                                ' @FooDesc.
                                If oSalesReceiptLineRet.Desc <> "" Then
                                    .Parameters.AddWithValue("@FooDesc", oSalesReceiptLineRet.Desc)
                                    sqlSubString = sqlSubString & ",[Desc]"
                                    sqlSubParams = sqlSubParams & ",@FooDesc"
                                End If

                                If oSalesReceiptLineRet.Quantity <> "" Then
                                    ' Quantity, Rate, RatePercent, Amount and TaxAmount all go
                                    ' through Convert.ToDecimal with the invariant culture. A
                                    ' malformed value ends the pass for the whole receipt, not
                                    ' just this line.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(oSalesReceiptLineRet.Quantity, Globalization.CultureInfo.InvariantCulture))
                                    sqlSubString = sqlSubString & ",Quantity"
                                    sqlSubParams = sqlSubParams & ",@Quantity"
                                End If

                                ' UnitOfMeasure and the override set reference are stored as text
                                ' when present.
                                If oSalesReceiptLineRet.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", oSalesReceiptLineRet.UnitOfMeasure)
                                    sqlSubString = sqlSubString & ",UnitOfMeasure"
                                    sqlSubParams = sqlSubParams & ",@UnitOfMeasure"
                                End If

                                If oSalesReceiptLineRet.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", oSalesReceiptLineRet.OverrideUOMSetRef_ListID)
                                    sqlSubString = sqlSubString & ",OverrideUOMSetRef_ListID"
                                    sqlSubParams = sqlSubParams & ",@OverrideUOMSetRef_ListID"
                                End If

                                If oSalesReceiptLineRet.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", oSalesReceiptLineRet.OverrideUOMSetRef_FullName)
                                    sqlSubString = sqlSubString & ",OverrideUOMSetRef_FullName"
                                    sqlSubParams = sqlSubParams & ",@OverrideUOMSetRef_FullName"
                                End If

                                ' Rate is parsed with the invariant culture: "19.99" gives 19.99
                                ' on any machine.
                                If oSalesReceiptLineRet.Rate <> "" Then
                                    .Parameters.AddWithValue("@Rate", Convert.ToDecimal(oSalesReceiptLineRet.Rate, Globalization.CultureInfo.InvariantCulture))
                                    sqlSubString = sqlSubString & ",Rate"
                                    sqlSubParams = sqlSubParams & ",@Rate"
                                End If

                                ' RatePercent keeps its sign: "-10" gives -10.
                                If oSalesReceiptLineRet.RatePercent <> "" Then
                                    .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(oSalesReceiptLineRet.RatePercent, Globalization.CultureInfo.InvariantCulture))
                                    sqlSubString = sqlSubString & ",RatePercent"
                                    sqlSubParams = sqlSubParams & ",@RatePercent"
                                End If

                                ' The class reference pair on a line follows the same per-half
                                ' rule as on the receipt.
                                If oSalesReceiptLineRet.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", oSalesReceiptLineRet.ClassRef_ListID)
                                    sqlSubString = sqlSubString & ",ClassRef_ListID"
                                    sqlSubParams = sqlSubParams & ",@ClassRef_ListID"
                                End If

                                If oSalesReceiptLineRet.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", oSalesReceiptLineRet.ClassRef_FullName)
                                    sqlSubString = sqlSubString & ",ClassRef_FullName"
                                    sqlSubParams = sqlSubParams & ",@ClassRef_FullName"
                                End If

                                ' Amount is parsed like Rate. Nothing here checks it against
                                ' Quantity times Rate.
                                If oSalesReceiptLineRet.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(oSalesReceiptLineRet.Amount, Globalization.CultureInfo.InvariantCulture))
                                    sqlSubString = sqlSubString & ",Amount"
                                    sqlSubParams = sqlSubParams & ",@Amount"
                                End If

                                If oSalesReceiptLineRet.TaxAmount <> "" Then
                                    ' TaxAmount is parsed like the other amounts. A
                                    ' failure ends the pass for this receipt.
                                    .Parameters.AddWithValue("@TaxAmount", Convert.ToDecimal(oSalesReceiptLineRet.TaxAmount, Globalization.CultureInfo.InvariantCulture))
                                    sqlSubString = sqlSubString & ",TaxAmount"
                                    sqlSubParams = sqlSubParams & ",@TaxAmount"
                                End If

                                ' The site and site-location references are four independent text
                                ' columns.
                                If oSalesReceiptLineRet.InvSiteRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", oSalesReceiptLineRet.InvSiteRef_ListID)
                                    sqlSubString = sqlSubString & ",InvSiteRef_ListID"
                                    sqlSubParams = sqlSubParams & ",@InvSiteRef_ListID"
                                End If

                                If oSalesReceiptLineRet.InvSiteRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", oSalesReceiptLineRet.InvSiteRef_FullName)
                                    sqlSubString = sqlSubString & ",InvSiteRef_FullName"
                                    sqlSubParams = sqlSubParams & ",@InvSiteRef_FullName"
                                End If

                                If oSalesReceiptLineRet.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", oSalesReceiptLineRet.InvSiteLocRef_ListID)
                                    sqlSubString = sqlSubString & ",InvSiteLocRef_ListID"
                                    sqlSubParams = sqlSubParams & ",@InvSiteLocRef_ListID"
                                End If

                                If oSalesReceiptLineRet.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", oSalesReceiptLineRet.InvSiteLocRef_FullName)
                                    sqlSubString = sqlSubString & ",InvSiteLocRef_FullName"
                                    sqlSubParams = sqlSubParams & ",@InvSiteLocRef_FullName"
                                End If

                                ' SerialNumber and LotNumber are stored as text.
                                If oSalesReceiptLineRet.SerialNumber <> "" Then
                                    .Parameters.AddWithValue("@SerialNumber", oSalesReceiptLineRet.SerialNumber)
                                    sqlSubString = sqlSubString & ",SerialNumber"
                                    sqlSubParams = sqlSubParams & ",@SerialNumber"
                                End If

                                If oSalesReceiptLineRet.LotNumber <> "" Then
                                    .Parameters.AddWithValue("@LotNumber", oSalesReceiptLineRet.LotNumber)
                                    sqlSubString = sqlSubString & ",LotNumber"
                                    sqlSubParams = sqlSubParams & ",@LotNumber"
                                End If

                                ' ServiceDate is parsed with the current culture.
                                If oSalesReceiptLineRet.ServiceDate <> "" Then
                                    .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(oSalesReceiptLineRet.ServiceDate))
                                    sqlSubString = sqlSubString & ",ServiceDate"
                                    sqlSubParams = sqlSubParams & ",@ServiceDate"
                                End If

                                ' The sales tax code pair follows the same per-half rule.
                                If oSalesReceiptLineRet.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", oSalesReceiptLineRet.SalesTaxCodeRef_ListID)
                                    sqlSubString = sqlSubString & ",SalesTaxCodeRef_ListID"
                                    sqlSubParams = sqlSubParams & ",@SalesTaxCodeRef_ListID"
                                End If

                                If oSalesReceiptLineRet.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", oSalesReceiptLineRet.SalesTaxCodeRef_FullName)
                                    sqlSubString = sqlSubString & ",SalesTaxCodeRef_FullName"
                                    sqlSubParams = sqlSubParams & ",@SalesTaxCodeRef_FullName"
                                End If

                                ' Other1 and Other2 are free text.
                                If oSalesReceiptLineRet.Other1 <> "" Then
                                    .Parameters.AddWithValue("@Other1", oSalesReceiptLineRet.Other1)
                                    sqlSubString = sqlSubString & ",Other1"
                                    sqlSubParams = sqlSubParams & ",@Other1"
                                End If

                                If oSalesReceiptLineRet.Other2 <> "" Then
                                    .Parameters.AddWithValue("@Other2", oSalesReceiptLineRet.Other2)
                                    sqlSubString = sqlSubString & ",Other2"
                                    sqlSubParams = sqlSubParams & ",@Other2"
                                End If

                                ' Line-level card fields are converted the same way as the
                                ' receipt-level ones: text, except the integer month, year, result
                                ' code, grouping code and stamp.
                                If oSalesReceiptLineRet.CCTII_CreditCardNumber <> "" Then
                                    .Parameters.AddWithValue("@CCTII_CreditCardNumber", oSalesReceiptLineRet.CCTII_CreditCardNumber)
                                    sqlSubString = sqlSubString & ",CCTII_CreditCardNumber"
                                    sqlSubParams = sqlSubParams & ",@CCTII_CreditCardNumber"
                                End If

                                ' "07" becomes 7, with no range check.
                                If oSalesReceiptLineRet.CCTII_ExpirationMonth <> "" Then
                                    .Parameters.AddWithValue("@CCTII_ExpirationMonth", Int32.Parse(oSalesReceiptLineRet.CCTII_ExpirationMonth))
                                    sqlSubString = sqlSubString & ",CCTII_ExpirationMonth"
                                    sqlSubParams = sqlSubParams & ",@CCTII_ExpirationMonth"
                                End If

                                If oSalesReceiptLineRet.CCTII_ExpirationYear <> "" Then
                                    .Parameters.AddWithValue("@CCTII_ExpirationYear", Int32.Parse(oSalesReceiptLineRet.CCTII_ExpirationYear))
                                    sqlSubString = sqlSubString & ",CCTII_ExpirationYear"
                                    sqlSubParams = sqlSubParams & ",@CCTII_ExpirationYear"
                                End If

                                If oSalesReceiptLineRet.CCTII_NameOnCard <> "" Then
                                    .Parameters.AddWithValue("@CCTII_NameOnCard", oSalesReceiptLineRet.CCTII_NameOnCard)
                                    sqlSubString = sqlSubString & ",CCTII_NameOnCard"
                                    sqlSubParams = sqlSubParams & ",@CCTII_NameOnCard"
                                End If

                                If oSalesReceiptLineRet.CCTII_CreditCardAddress <> "" Then
                                    .Parameters.AddWithValue("@CCTII_CreditCardAddress", oSalesReceiptLineRet.CCTII_CreditCardAddress)
                                    sqlSubString = sqlSubString & ",CCTII_CreditCardAddress"
                                    sqlSubParams = sqlSubParams & ",@CCTII_CreditCardAddress"
                                End If

                                If oSalesReceiptLineRet.CCTII_CreditCardPostalCode <> "" Then
                                    .Parameters.AddWithValue("@CCTII_CreditCardPostalCode", oSalesReceiptLineRet.CCTII_CreditCardPostalCode)
                                    sqlSubString = sqlSubString & ",CCTII_CreditCardPostalCode"
                                    sqlSubParams = sqlSubParams & ",@CCTII_CreditCardPostalCode"
                                End If

                                If oSalesReceiptLineRet.CCTII_CommercialCardCode <> "" Then
                                    .Parameters.AddWithValue("@CCTII_CommercialCardCode", oSalesReceiptLineRet.CCTII_CommercialCardCode)
                                    sqlSubString = sqlSubString & ",CCTII_CommercialCardCode"
                                    sqlSubParams = sqlSubParams & ",@CCTII_CommercialCardCode"
                                End If

                                If oSalesReceiptLineRet.CCTII_TransactionMode <> "" Then
                                    .Parameters.AddWithValue("@CCTII_TransactionMode", oSalesReceiptLineRet.CCTII_TransactionMode)
                                    sqlSubString = sqlSubString & ",CCTII_TransactionMode"
                                    sqlSubParams = sqlSubParams & ",@CCTII_TransactionMode"
                                End If

                                If oSalesReceiptLineRet.CCTII_CreditCardTxnType <> "" Then
                                    .Parameters.AddWithValue("@CCTII_CreditCardTxnType", oSalesReceiptLineRet.CCTII_CreditCardTxnType)
                                    sqlSubString = sqlSubString & ",CCTII_CreditCardTxnType"
                                    sqlSubParams = sqlSubParams & ",@CCTII_CreditCardTxnType"
                                End If

                                ' ResultCode may be negative.
                                If oSalesReceiptLineRet.CCTRI_ResultCode <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_ResultCode", Int32.Parse(oSalesReceiptLineRet.CCTRI_ResultCode))
                                    sqlSubString = sqlSubString & ",CCTRI_ResultCode"
                                    sqlSubParams = sqlSubParams & ",@CCTRI_ResultCode"
                                End If

                                If oSalesReceiptLineRet.CCTRI_ResultMessage <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_ResultMessage", oSalesReceiptLineRet.CCTRI_ResultMessage)
                                    sqlSubString = sqlSubString & ",CCTRI_ResultMessage"
                                    sqlSubParams = sqlSubParams & ",@CCTRI_ResultMessage"
                                End If

                                If oSalesReceiptLineRet.CCTRI_CreditCardTransID <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_CreditCardTransID", oSalesReceiptLineRet.CCTRI_CreditCardTransID)
                                    sqlSubString = sqlSubString & ",CCTRI_CreditCardTransID"
                                    sqlSubParams = sqlSubParams & ",@CCTRI_CreditCardTransID"
                                End If

                                If oSalesReceiptLineRet.CCTRI_MerchantAccountNumber <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", oSalesReceiptLineRet.CCTRI_MerchantAccountNumber)
                                    sqlSubString = sqlSubString & ",CCTRI_MerchantAccountNumber"
                                    sqlSubParams = sqlSubParams & ",@CCTRI_MerchantAccountNumber"
                                End If

                                If oSalesReceiptLineRet.CCTRI_AuthorizationCode <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_AuthorizationCode", oSalesReceiptLineRet.CCTRI_AuthorizationCode)
                                    sqlSubString = sqlSubString & ",CCTRI_AuthorizationCode"
                                    sqlSubParams = sqlSubParams & ",@CCTRI_AuthorizationCode"
                                End If

                                If oSalesReceiptLineRet.CCTRI_AVSStreet <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_AVSStreet", oSalesReceiptLineRet.CCTRI_AVSStreet)
                                    sqlSubString = sqlSubString & ",CCTRI_AVSStreet"
                                    sqlSubParams = sqlSubParams & ",@CCTRI_AVSStreet"
                                End If

                                If oSalesReceiptLineRet.CCTRI_AVSZip <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_AVSZip", oSalesReceiptLineRet.CCTRI_AVSZip)
                                    sqlSubString = sqlSubString & ",CCTRI_AVSZip"
                                    sqlSubParams = sqlSubParams & ",@CCTRI_AVSZip"
                                End If

                                If oSalesReceiptLineRet.CCTRI_CardSecurityCodeMatch <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", oSalesReceiptLineRet.CCTRI_CardSecurityCodeMatch)
                                    sqlSubString = sqlSubString & ",CCTRI_CardSecurityCodeMatch"
                                    sqlSubParams = sqlSubParams & ",@CCTRI_CardSecurityCodeMatch"
                                End If

                                If oSalesReceiptLineRet.CCTRI_ReconBatchID <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_ReconBatchID", oSalesReceiptLineRet.CCTRI_ReconBatchID)
                                    sqlSubString = sqlSubString & ",CCTRI_ReconBatchID"
                                    sqlSubParams = sqlSubParams & ",@CCTRI_ReconBatchID"
                                End If

                                If oSalesReceiptLineRet.CCTRI_PaymentGroupingCode <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Int32.Parse(oSalesReceiptLineRet.CCTRI_PaymentGroupingCode))
                                    sqlSubString = sqlSubString & ",CCTRI_PaymentGroupingCode"
                                    sqlSubParams = sqlSubParams & ",@CCTRI_PaymentGroupingCode"
                                End If

                                If oSalesReceiptLineRet.CCTRI_PaymentStatus <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_PaymentStatus", oSalesReceiptLineRet.CCTRI_PaymentStatus)
                                    sqlSubString = sqlSubString & ",CCTRI_PaymentStatus"
                                    sqlSubParams = sqlSubParams & ",@CCTRI_PaymentStatus"
                                End If

                                ' The authorization time is parsed with the current culture.
                                If oSalesReceiptLineRet.CCTRI_TxnAuthorizationTime <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(oSalesReceiptLineRet.CCTRI_TxnAuthorizationTime))
                                    sqlSubString = sqlSubString & ",CCTRI_TxnAuthorizationTime"
                                    sqlSubParams = sqlSubParams & ",@CCTRI_TxnAuthorizationTime"
                                End If

                                ' The authorization stamp must fit an Int32.
                                If oSalesReceiptLineRet.CCTRI_TxnAuthorizationStamp <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Int32.Parse(oSalesReceiptLineRet.CCTRI_TxnAuthorizationStamp))
                                    sqlSubString = sqlSubString & ",CCTRI_TxnAuthorizationStamp"
                                    sqlSubParams = sqlSubParams & ",@CCTRI_TxnAuthorizationStamp"
                                End If

                                If oSalesReceiptLineRet.CCTRI_ClientTransID <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_ClientTransID", oSalesReceiptLineRet.CCTRI_ClientTransID)
                                    sqlSubString = sqlSubString & ",CCTRI_ClientTransID"
                                    sqlSubParams = sqlSubParams & ",@CCTRI_ClientTransID"
                                End If

                                ' Line custom fields 1 to 15 are each inserted only when
                                ' non-empty.
                                If oSalesReceiptLineRet.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", oSalesReceiptLineRet.CustomField1)
                                    sqlSubString = sqlSubString & ",CustomField1"
                                    sqlSubParams = sqlSubParams & ",@CustomField1"
                                End If

                                If oSalesReceiptLineRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", oSalesReceiptLineRet.CustomField2)
                                    sqlSubString = sqlSubString & ",CustomField2"
                                    sqlSubParams = sqlSubParams & ",@CustomField2"
                                End If

                                If oSalesReceiptLineRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", oSalesReceiptLineRet.CustomField3)
                                    sqlSubString = sqlSubString & ",CustomField3"
                                    sqlSubParams = sqlSubParams & ",@CustomField3"
                                End If

                                If oSalesReceiptLineRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", oSalesReceiptLineRet.CustomField4)
                                    sqlSubString = sqlSubString & ",CustomField4"
                                    sqlSubParams = sqlSubParams & ",@CustomField4"
                                End If

                                If oSalesReceiptLineRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", oSalesReceiptLineRet.CustomField5)
                                    sqlSubString = sqlSubString & ",CustomField5"
                                    sqlSubParams = sqlSubParams & ",@CustomField5"
                                End If

                                If oSalesReceiptLineRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", oSalesReceiptLineRet.CustomField6)
                                    sqlSubString = sqlSubString & ",CustomField6"
                                    sqlSubParams = sqlSubParams & ",@CustomField6"
                                End If

                                If oSalesReceiptLineRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", oSalesReceiptLineRet.CustomField7)
                                    sqlSubString = sqlSubString & ",CustomField7"
                                    sqlSubParams = sqlSubParams & ",@CustomField7"
                                End If

                                If oSalesReceiptLineRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", oSalesReceiptLineRet.CustomField8)
                                    sqlSubString = sqlSubString & ",CustomField8"
                                    sqlSubParams = sqlSubParams & ",@CustomField8"
                                End If

                                If oSalesReceiptLineRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", oSalesReceiptLineRet.CustomField9)
                                    sqlSubString = sqlSubString & ",CustomField9"
                                    sqlSubParams = sqlSubParams & ",@CustomField9"
                                End If

                                If oSalesReceiptLineRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", oSalesReceiptLineRet.CustomField10)
                                    sqlSubString = sqlSubString & ",CustomField10"
                                    sqlSubParams = sqlSubParams & ",@CustomField10"
                                End If

                                If oSalesReceiptLineRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", oSalesReceiptLineRet.CustomField11)
                                    sqlSubString = sqlSubString & ",CustomField11"
                                    sqlSubParams = sqlSubParams & ",@CustomField11"
                                End If

                                If oSalesReceiptLineRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", oSalesReceiptLineRet.CustomField12)
                                    sqlSubString = sqlSubString & ",CustomField12"
                                    sqlSubParams = sqlSubParams & ",@CustomField12"
                                End If

                                If oSalesReceiptLineRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", oSalesReceiptLineRet.CustomField13)
                                    sqlSubString = sqlSubString & ",CustomField13"
                                    sqlSubParams = sqlSubParams & ",@CustomField13"
                                End If

                                If oSalesReceiptLineRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", oSalesReceiptLineRet.CustomField14)
                                    sqlSubString = sqlSubString & ",CustomField14"
                                    sqlSubParams = sqlSubParams & ",@CustomField14"
                                End If

                                If oSalesReceiptLineRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", oSalesReceiptLineRet.CustomField15)
                                    sqlSubString = sqlSubString & ",CustomField15"
                                    sqlSubParams = sqlSubParams & ",@CustomField15"
                                End If

                                ' PARENT_IDKEY is taken from the line object as given. This code
                                ' does not fill it from the receipt's TxnID, and a blank value
                                ' leaves the column out.
                                If oSalesReceiptLineRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", oSalesReceiptLineRet.PARENT_IDKEY)
                                    sqlSubString = sqlSubString & ",PARENT_IDKEY"
                                    sqlSubParams = sqlSubParams & ",@PARENT_IDKEY"
                                End If

                                ' GroupPARENT_IDKEY is taken from the line object as given; a
                                ' blank value leaves the column out.
                                If oSalesReceiptLineRet.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", oSalesReceiptLineRet.GroupPARENT_IDKEY)
                                    sqlSubString = sqlSubString & ",GroupPARENT_IDKEY"
                                    sqlSubParams = sqlSubParams & ",@GroupPARENT_IDKEY"
                                End If

                                ' A SeqNum of -1 means no value, and the empty Then branch leaves
                                ' the column out. Every other value, including 0, is written.
                                If oSalesReceiptLineRet.SeqNum = -1 Then
                                Else
                                    ' SeqNum is sent as its text form, so 3 goes to the server as
                                    ' "3" rather than as an integer parameter.
                                    .Parameters.AddWithValue("@SeqNum", oSalesReceiptLineRet.SeqNum.ToString)
                                    sqlSubString = sqlSubString & ",SeqNum"
                                    sqlSubParams = sqlSubParams & ",@SeqNum"
                                End If

                                ' As for the parent, TrimStart removes the one leading comma that
                                ' appears when TxnLineID is blank.
                                sqlString = sqlString & sqlSubString.TrimStart(","c) & " ) VALUES ( " & sqlSubParams.TrimStart(","c) & " )"

                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = sqlString
                            End With

                            ' Each line is a separate round trip to the server inside the same
                            ' transaction.
                            commandSQL.ExecuteNonQuery()

                            ' Disposed before the next line builds its command.
                            commandSQL.Dispose()
                        Next
                        ' Reached only when every line of this receipt has been inserted. Only
                        ' then are the delete and the inserts kept.
                        ExecSQLServerTxnText("COMMIT TRANSACTION")
                    Catch ex As Exception
                        ' Disposes whichever line command was current when the failure happened.
                        If commandSQL IsNot Nothing Then commandSQL.Dispose()
                        ' Undoes this receipt's delete and the lines already inserted, before the
                        ' error is logged.
                        RollbackSQLServerTxn()
                        ' For a failed line INSERT, sqlString holds that line's statement, so the
                        ' log shows which columns it named.
                        glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & oSalesReceipt.TxnID & ". " & sqlString & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
                    End Try
                Else
                    ' A receipt that now has no lines has its stored line rows removed without a
                    ' transaction. This call sits outside any Try in this method, so anything it
                    ' throws is not caught here.
                    DeleteChildRecordFromDB("salesreceiptlineret", oSalesReceipt.TxnID)
                End If
            Next

            'Sales Receipt Line Group Ret List
            For Each oSalesReceipt In _salesReceiptList
                ' Receipts with groups get the full rewrite. For receipts without groups, the Else
                ' removes only the group rows, and nested line rows stored for those groups are
                ' not touched by it.
                If oSalesReceipt.salesReceiptLineGroupRetList.Count > 0 Then 'This transaction has line item ?
                    ' One Try per receipt. A failure in any group or nested line rolls back this
                    ' receipt's group pass and moves on to the next receipt.
                    Try
                        ' Checked before BEGIN TRANSACTION, so a cancel here leaves no open
                        ' transaction.
                        If gCancel = True Then 'Cancel pressed
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' Group rows for the receipt are cleared before any group is inserted, in
                        ' one transaction with the group and nested-line writes. A failure partway
                        ' through rolls them all back, so the stored rows stay as they were.
                        ExecSQLServerTxnText("BEGIN TRANSACTION")
                        ' Keyed by the receipt's TxnID, inside the transaction, so a later failure
                        ' restores the old group rows.
                        DeleteChildRecordFromDB("salesreceiptlinegroupret", oSalesReceipt.TxnID)

                        ' The status text switches to the group table for each receipt with
                        ' groups.
                        RaiseEvent StatusEvent("Sending to database: SalesReceiptLineGroupRet")

                        ' The counters restart for each receipt and count groups only. Nested
                        ' lines raise no RecordEvent.
                        Dim iRecCounter As Long = 0
                        Dim iRecCount As Long = oSalesReceipt.salesReceiptLineGroupRetList.Count

                        ' Groups are inserted in list order, each followed at once by its own
                        ' nested lines.
                        For Each oSalesReceiptLineGroupRet In oSalesReceipt.salesReceiptLineGroupRetList
                            iRecCounter = iRecCounter + 1

                            RaiseEvent RecordEvent(iRecCounter, iRecCount)

                            sqlSubString = ""
                            sqlSubParams = ""
                            ' The group INSERT is built the same way as a line INSERT, from a
                            ' column list and a matching placeholder list.
                            sqlString = "INSERT INTO salesreceiptlinegroupret ( "

                            commandSQL = New SqlCommand

                            With commandSQL
                                .Parameters.Clear()

                                ' The group's TxnLineID is also the key used below to clear that
                                ' group's nested lines.
                                If oSalesReceiptLineGroupRet.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", oSalesReceiptLineGroupRet.TxnLineID)
                                    sqlSubString = sqlSubString & "TxnLineID"
                                    sqlSubParams = sqlSubParams & "@TxnLineID"
                                End If

                                If oSalesReceiptLineGroupRet.ItemGroupRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", oSalesReceiptLineGroupRet.ItemGroupRef_ListID)
                                    sqlSubString = sqlSubString & ",ItemGroupRef_ListID"
                                    sqlSubParams = sqlSubParams & ",@ItemGroupRef_ListID"
                                End If

                                If oSalesReceiptLineGroupRet.ItemGroupRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", oSalesReceiptLineGroupRet.ItemGroupRef_FullName)
                                    sqlSubString = sqlSubString & ",ItemGroupRef_FullName"
                                    sqlSubParams = sqlSubParams & ",@ItemGroupRef_FullName"
                                End If

                                ' DESC is a keyword, so the bracketed column name is needed here
                                ' as well.
                                If oSalesReceiptLineGroupRet.Desc <> "" Then
                                    .Parameters.AddWithValue("@FooDesc", oSalesReceiptLineGroupRet.Desc)
                                    sqlSubString = sqlSubString & ",[Desc]"
                                    sqlSubParams = sqlSubParams & ",@FooDesc"
                                End If

                                If oSalesReceiptLineGroupRet.Quantity <> "" Then
                                    ' The group Quantity is parsed like the line Quantity.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(oSalesReceiptLineGroupRet.Quantity, Globalization.CultureInfo.InvariantCulture))
                                    sqlSubString = sqlSubString & ",Quantity"
                                    sqlSubParams = sqlSubParams & ",@Quantity"
                                End If

                                ' UnitOfMeasure and the override set reference pair are text
                                ' columns.
                                If oSalesReceiptLineGroupRet.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", oSalesReceiptLineGroupRet.UnitOfMeasure)
                                    sqlSubString = sqlSubString & ",UnitOfMeasure"
                                    sqlSubParams = sqlSubParams & ",@UnitOfMeasure"
                                End If

                                If oSalesReceiptLineGroupRet.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", oSalesReceiptLineGroupRet.OverrideUOMSetRef_ListID)
                                    sqlSubString = sqlSubString & ",OverrideUOMSetRef_ListID"
                                    sqlSubParams = sqlSubParams & ",@OverrideUOMSetRef_ListID"
                                End If

                                If oSalesReceiptLineGroupRet.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", oSalesReceiptLineGroupRet.OverrideUOMSetRef_FullName)
                                    sqlSubString = sqlSubString & ",OverrideUOMSetRef_FullName"
                                    sqlSubParams = sqlSubParams & ",@OverrideUOMSetRef_FullName"
                                End If

                                ' IsPrintItemsInGroup goes through Convert.ToBoolean, so only
                                ' "true" or "false" text, in any case, is accepted.
                                If oSalesReceiptLineGroupRet.IsPrintItemsInGroup <> "" Then
                                    .Parameters.AddWithValue("@IsPrintItemsInGroup", Convert.ToBoolean(oSalesReceiptLineGroupRet.IsPrintItemsInGroup))
                                    sqlSubString = sqlSubString & ",IsPrintItemsInGroup"
                                    sqlSubParams = sqlSubParams & ",@IsPrintItemsInGroup"
                                End If

                                ' The group total is parsed with the invariant culture. It is
                                ' taken as given, not summed from the nested lines.
                                If oSalesReceiptLineGroupRet.TotalAmount <> "" Then
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(oSalesReceiptLineGroupRet.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                                    sqlSubString = sqlSubString & ",TotalAmount"
                                    sqlSubParams = sqlSubParams & ",@TotalAmount"
                                End If

                                ' ServiceDate is parsed with the current culture.
                                If oSalesReceiptLineGroupRet.ServiceDate <> "" Then
                                    .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(oSalesReceiptLineGroupRet.ServiceDate))
                                    sqlSubString = sqlSubString & ",ServiceDate"
                                    sqlSubParams = sqlSubParams & ",@ServiceDate"
                                End If

                                ' Group custom fields 1 to 15 are each inserted only when
                                ' non-empty.
                                If oSalesReceiptLineGroupRet.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", oSalesReceiptLineGroupRet.CustomField1)
                                    sqlSubString = sqlSubString & ",CustomField1"
                                    sqlSubParams = sqlSubParams & ",@CustomField1"
                                End If

                                If oSalesReceiptLineGroupRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", oSalesReceiptLineGroupRet.CustomField2)
                                    sqlSubString = sqlSubString & ",CustomField2"
                                    sqlSubParams = sqlSubParams & ",@CustomField2"
                                End If

                                If oSalesReceiptLineGroupRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", oSalesReceiptLineGroupRet.CustomField3)
                                    sqlSubString = sqlSubString & ",CustomField3"
                                    sqlSubParams = sqlSubParams & ",@CustomField3"
                                End If

                                If oSalesReceiptLineGroupRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", oSalesReceiptLineGroupRet.CustomField4)
                                    sqlSubString = sqlSubString & ",CustomField4"
                                    sqlSubParams = sqlSubParams & ",@CustomField4"
                                End If

                                If oSalesReceiptLineGroupRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", oSalesReceiptLineGroupRet.CustomField5)
                                    sqlSubString = sqlSubString & ",CustomField5"
                                    sqlSubParams = sqlSubParams & ",@CustomField5"
                                End If

                                If oSalesReceiptLineGroupRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", oSalesReceiptLineGroupRet.CustomField6)
                                    sqlSubString = sqlSubString & ",CustomField6"
                                    sqlSubParams = sqlSubParams & ",@CustomField6"
                                End If

                                If oSalesReceiptLineGroupRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", oSalesReceiptLineGroupRet.CustomField7)
                                    sqlSubString = sqlSubString & ",CustomField7"
                                    sqlSubParams = sqlSubParams & ",@CustomField7"
                                End If

                                If oSalesReceiptLineGroupRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", oSalesReceiptLineGroupRet.CustomField8)
                                    sqlSubString = sqlSubString & ",CustomField8"
                                    sqlSubParams = sqlSubParams & ",@CustomField8"
                                End If

                                If oSalesReceiptLineGroupRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", oSalesReceiptLineGroupRet.CustomField9)
                                    sqlSubString = sqlSubString & ",CustomField9"
                                    sqlSubParams = sqlSubParams & ",@CustomField9"
                                End If

                                If oSalesReceiptLineGroupRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", oSalesReceiptLineGroupRet.CustomField10)
                                    sqlSubString = sqlSubString & ",CustomField10"
                                    sqlSubParams = sqlSubParams & ",@CustomField10"
                                End If

                                If oSalesReceiptLineGroupRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", oSalesReceiptLineGroupRet.CustomField11)
                                    sqlSubString = sqlSubString & ",CustomField11"
                                    sqlSubParams = sqlSubParams & ",@CustomField11"
                                End If

                                If oSalesReceiptLineGroupRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", oSalesReceiptLineGroupRet.CustomField12)
                                    sqlSubString = sqlSubString & ",CustomField12"
                                    sqlSubParams = sqlSubParams & ",@CustomField12"
                                End If

                                If oSalesReceiptLineGroupRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", oSalesReceiptLineGroupRet.CustomField13)
                                    sqlSubString = sqlSubString & ",CustomField13"
                                    sqlSubParams = sqlSubParams & ",@CustomField13"
                                End If

                                If oSalesReceiptLineGroupRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", oSalesReceiptLineGroupRet.CustomField14)
                                    sqlSubString = sqlSubString & ",CustomField14"
                                    sqlSubParams = sqlSubParams & ",@CustomField14"
                                End If

                                If oSalesReceiptLineGroupRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", oSalesReceiptLineGroupRet.CustomField15)
                                    sqlSubString = sqlSubString & ",CustomField15"
                                    sqlSubParams = sqlSubParams & ",@CustomField15"
                                End If

                                ' PARENT_IDKEY comes from the group object as given; this code
                                ' does not set it.
                                If oSalesReceiptLineGroupRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", oSalesReceiptLineGroupRet.PARENT_IDKEY)
                                    sqlSubString = sqlSubString & ",PARENT_IDKEY"
                                    sqlSubParams = sqlSubParams & ",@PARENT_IDKEY"
                                End If

                                If oSalesReceiptLineGroupRet.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", oSalesReceiptLineGroupRet.GroupPARENT_IDKEY)
                                    sqlSubString = sqlSubString & ",GroupPARENT_IDKEY"
                                    sqlSubParams = sqlSubParams & ",@GroupPARENT_IDKEY"
                                End If

                                ' As for lines, -1 leaves SeqNum out and any other value is
                                ' written as text.
                                If oSalesReceiptLineGroupRet.SeqNum = -1 Then
                                Else
                                    .Parameters.AddWithValue("@SeqNum", oSalesReceiptLineGroupRet.SeqNum.ToString)
                                    sqlSubString = sqlSubString & ",SeqNum"
                                    sqlSubParams = sqlSubParams & ",@SeqNum"
                                End If

                                ' TrimStart removes the leading comma that appears when the
                                ' group's TxnLineID is blank.
                                sqlString = sqlString & sqlSubString.TrimStart(","c) & " ) VALUES ( " & sqlSubParams.TrimStart(","c) & " )"

                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = sqlString
                            End With

                            ' The group row is written before its nested lines, in the receipt's
                            ' group-pass transaction.
                            commandSQL.ExecuteNonQuery()

                            ' The group command is disposed before commandSQL is reused for the
                            ' nested lines.
                            commandSQL.Dispose()

                            'Line Item Ret
                            DeleteChildRecordFromDB("salesreceiptlineret", oSalesReceiptLineGroupRet.TxnLineID)

                            ' Nested lines have no cancel check and no progress event. A group
                            ' whose line list is empty gets only its group row, after its stored
                            ' nested lines have been cleared.
                            For Each oSalesReceiptLineRet In oSalesReceiptLineGroupRet.salesReceiptLineRetList
                                ' Cleared for each nested line so its column list starts empty.
                                sqlSubString = ""
                                sqlSubParams = ""
                                sqlString = "INSERT INTO salesreceiptlineret ( "

                                ' A new command for each nested line.
                                commandSQL = New SqlCommand

                                With commandSQL
                                    .Parameters.Clear()

                                    ' Nested lines use the same columns and conversions as plain
                                    ' lines. TxnLineID again is the only column without a leading
                                    ' comma.
                                    If oSalesReceiptLineRet.TxnLineID <> "" Then
                                        .Parameters.AddWithValue("@TxnLineID", oSalesReceiptLineRet.TxnLineID)
                                        sqlSubString = sqlSubString & "TxnLineID"
                                        sqlSubParams = sqlSubParams & "@TxnLineID"
                                    End If

                                    If oSalesReceiptLineRet.ItemRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_ListID", oSalesReceiptLineRet.ItemRef_ListID)
                                        sqlSubString = sqlSubString & ",ItemRef_ListID"
                                        sqlSubParams = sqlSubParams & ",@ItemRef_ListID"
                                    End If

                                    If oSalesReceiptLineRet.ItemRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", oSalesReceiptLineRet.ItemRef_FullName)
                                        sqlSubString = sqlSubString & ",ItemRef_FullName"
                                        sqlSubParams = sqlSubParams & ",@ItemRef_FullName"
                                    End If

                                    ' The bracketed [Desc] and the @FooDesc placeholder must stay
                                    ' paired.
                                    If oSalesReceiptLineRet.Desc <> "" Then
                                        .Parameters.AddWithValue("@FooDesc", oSalesReceiptLineRet.Desc)
                                        sqlSubString = sqlSubString & ",[Desc]"
                                        sqlSubParams = sqlSubParams & ",@FooDesc"
                                    End If

                                    ' The quantity is parsed with the invariant culture.
                                    If oSalesReceiptLineRet.Quantity <> "" Then
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(oSalesReceiptLineRet.Quantity, Globalization.CultureInfo.InvariantCulture))
                                        sqlSubString = sqlSubString & ",Quantity"
                                        sqlSubParams = sqlSubParams & ",@Quantity"
                                    End If

                                    If oSalesReceiptLineRet.UnitOfMeasure <> "" Then
                                        .Parameters.AddWithValue("@UnitOfMeasure", oSalesReceiptLineRet.UnitOfMeasure)
                                        sqlSubString = sqlSubString & ",UnitOfMeasure"
                                        sqlSubParams = sqlSubParams & ",@UnitOfMeasure"
                                    End If

                                    If oSalesReceiptLineRet.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", oSalesReceiptLineRet.OverrideUOMSetRef_ListID)
                                        sqlSubString = sqlSubString & ",OverrideUOMSetRef_ListID"
                                        sqlSubParams = sqlSubParams & ",@OverrideUOMSetRef_ListID"
                                    End If

                                    If oSalesReceiptLineRet.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", oSalesReceiptLineRet.OverrideUOMSetRef_FullName)
                                        sqlSubString = sqlSubString & ",OverrideUOMSetRef_FullName"
                                        sqlSubParams = sqlSubParams & ",@OverrideUOMSetRef_FullName"
                                    End If

                                    ' Rate and RatePercent are parsed with the invariant culture.
                                    ' A malformed value stops the whole group pass for this
                                    ' receipt.
                                    If oSalesReceiptLineRet.Rate <> "" Then
                                        .Parameters.AddWithValue("@Rate", Convert.ToDecimal(oSalesReceiptLineRet.Rate, Globalization.CultureInfo.InvariantCulture))
                                        sqlSubString = sqlSubString & ",Rate"
                                        sqlSubParams = sqlSubParams & ",@Rate"
                                    End If

                                    If oSalesReceiptLineRet.RatePercent <> "" Then
                                        .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(oSalesReceiptLineRet.RatePercent, Globalization.CultureInfo.InvariantCulture))
                                        sqlSubString = sqlSubString & ",RatePercent"
                                        sqlSubParams = sqlSubParams & ",@RatePercent"
                                    End If

                                    If oSalesReceiptLineRet.ClassRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", oSalesReceiptLineRet.ClassRef_ListID)
                                        sqlSubString = sqlSubString & ",ClassRef_ListID"
                                        sqlSubParams = sqlSubParams & ",@ClassRef_ListID"
                                    End If

                                    If oSalesReceiptLineRet.ClassRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", oSalesReceiptLineRet.ClassRef_FullName)
                                        sqlSubString = sqlSubString & ",ClassRef_FullName"
                                        sqlSubParams = sqlSubParams & ",@ClassRef_FullName"
                                    End If

                                    If oSalesReceiptLineRet.Amount <> "" Then
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(oSalesReceiptLineRet.Amount, Globalization.CultureInfo.InvariantCulture))
                                        sqlSubString = sqlSubString & ",Amount"
                                        sqlSubParams = sqlSubParams & ",@Amount"
                                    End If

                                    ' TaxAmount is parsed like Amount.
                                    If oSalesReceiptLineRet.TaxAmount <> "" Then
                                        .Parameters.AddWithValue("@TaxAmount", Convert.ToDecimal(oSalesReceiptLineRet.TaxAmount, Globalization.CultureInfo.InvariantCulture))
                                        sqlSubString = sqlSubString & ",TaxAmount"
                                        sqlSubParams = sqlSubParams & ",@TaxAmount"
                                    End If

                                    If oSalesReceiptLineRet.InvSiteRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_ListID", oSalesReceiptLineRet.InvSiteRef_ListID)
                                        sqlSubString = sqlSubString & ",InvSiteRef_ListID"
                                        sqlSubParams = sqlSubParams & ",@InvSiteRef_ListID"
                                    End If

                                    If oSalesReceiptLineRet.InvSiteRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_FullName", oSalesReceiptLineRet.InvSiteRef_FullName)
                                        sqlSubString = sqlSubString & ",InvSiteRef_FullName"
                                        sqlSubParams = sqlSubParams & ",@InvSiteRef_FullName"
                                    End If

                                    If oSalesReceiptLineRet.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", oSalesReceiptLineRet.InvSiteLocRef_ListID)
                                        sqlSubString = sqlSubString & ",InvSiteLocRef_ListID"
                                        sqlSubParams = sqlSubParams & ",@InvSiteLocRef_ListID"
                                    End If

                                    If oSalesReceiptLineRet.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", oSalesReceiptLineRet.InvSiteLocRef_FullName)
                                        sqlSubString = sqlSubString & ",InvSiteLocRef_FullName"
                                        sqlSubParams = sqlSubParams & ",@InvSiteLocRef_FullName"
                                    End If

                                    If oSalesReceiptLineRet.SerialNumber <> "" Then
                                        .Parameters.AddWithValue("@SerialNumber", oSalesReceiptLineRet.SerialNumber)
                                        sqlSubString = sqlSubString & ",SerialNumber"
                                        sqlSubParams = sqlSubParams & ",@SerialNumber"
                                    End If

                                    If oSalesReceiptLineRet.LotNumber <> "" Then
                                        .Parameters.AddWithValue("@LotNumber", oSalesReceiptLineRet.LotNumber)
                                        sqlSubString = sqlSubString & ",LotNumber"
                                        sqlSubParams = sqlSubParams & ",@LotNumber"
                                    End If

                                    ' ServiceDate is parsed with the current culture.
                                    If oSalesReceiptLineRet.ServiceDate <> "" Then
                                        .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(oSalesReceiptLineRet.ServiceDate))
                                        sqlSubString = sqlSubString & ",ServiceDate"
                                        sqlSubParams = sqlSubParams & ",@ServiceDate"
                                    End If

                                    If oSalesReceiptLineRet.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", oSalesReceiptLineRet.SalesTaxCodeRef_ListID)
                                        sqlSubString = sqlSubString & ",SalesTaxCodeRef_ListID"
                                        sqlSubParams = sqlSubParams & ",@SalesTaxCodeRef_ListID"
                                    End If

                                    If oSalesReceiptLineRet.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", oSalesReceiptLineRet.SalesTaxCodeRef_FullName)
                                        sqlSubString = sqlSubString & ",SalesTaxCodeRef_FullName"
                                        sqlSubParams = sqlSubParams & ",@SalesTaxCodeRef_FullName"
                                    End If

                                    If oSalesReceiptLineRet.Other1 <> "" Then
                                        .Parameters.AddWithValue("@Other1", oSalesReceiptLineRet.Other1)
                                        sqlSubString = sqlSubString & ",Other1"
                                        sqlSubParams = sqlSubParams & ",@Other1"
                                    End If

                                    If oSalesReceiptLineRet.Other2 <> "" Then
                                        .Parameters.AddWithValue("@Other2", oSalesReceiptLineRet.Other2)
                                        sqlSubString = sqlSubString & ",Other2"
                                        sqlSubParams = sqlSubParams & ",@Other2"
                                    End If

                                    If oSalesReceiptLineRet.CCTII_CreditCardNumber <> "" Then
                                        .Parameters.AddWithValue("@CCTII_CreditCardNumber", oSalesReceiptLineRet.CCTII_CreditCardNumber)
                                        sqlSubString = sqlSubString & ",CCTII_CreditCardNumber"
                                        sqlSubParams = sqlSubParams & ",@CCTII_CreditCardNumber"
                                    End If

                                    ' "07" becomes 7, with no range check.
                                    If oSalesReceiptLineRet.CCTII_ExpirationMonth <> "" Then
                                        .Parameters.AddWithValue("@CCTII_ExpirationMonth", Int32.Parse(oSalesReceiptLineRet.CCTII_ExpirationMonth))
                                        sqlSubString = sqlSubString & ",CCTII_ExpirationMonth"
                                        sqlSubParams = sqlSubParams & ",@CCTII_ExpirationMonth"
                                    End If

                                    If oSalesReceiptLineRet.CCTII_ExpirationYear <> "" Then
                                        .Parameters.AddWithValue("@CCTII_ExpirationYear", Int32.Parse(oSalesReceiptLineRet.CCTII_ExpirationYear))
                                        sqlSubString = sqlSubString & ",CCTII_ExpirationYear"
                                        sqlSubParams = sqlSubParams & ",@CCTII_ExpirationYear"
                                    End If

                                    If oSalesReceiptLineRet.CCTII_NameOnCard <> "" Then
                                        .Parameters.AddWithValue("@CCTII_NameOnCard", oSalesReceiptLineRet.CCTII_NameOnCard)
                                        sqlSubString = sqlSubString & ",CCTII_NameOnCard"
                                        sqlSubParams = sqlSubParams & ",@CCTII_NameOnCard"
                                    End If

                                    If oSalesReceiptLineRet.CCTII_CreditCardAddress <> "" Then
                                        .Parameters.AddWithValue("@CCTII_CreditCardAddress", oSalesReceiptLineRet.CCTII_CreditCardAddress)
                                        sqlSubString = sqlSubString & ",CCTII_CreditCardAddress"
                                        sqlSubParams = sqlSubParams & ",@CCTII_CreditCardAddress"
                                    End If

                                    If oSalesReceiptLineRet.CCTII_CreditCardPostalCode <> "" Then
                                        .Parameters.AddWithValue("@CCTII_CreditCardPostalCode", oSalesReceiptLineRet.CCTII_CreditCardPostalCode)
                                        sqlSubString = sqlSubString & ",CCTII_CreditCardPostalCode"
                                        sqlSubParams = sqlSubParams & ",@CCTII_CreditCardPostalCode"
                                    End If

                                    If oSalesReceiptLineRet.CCTII_CommercialCardCode <> "" Then
                                        .Parameters.AddWithValue("@CCTII_CommercialCardCode", oSalesReceiptLineRet.CCTII_CommercialCardCode)
                                        sqlSubString = sqlSubString & ",CCTII_CommercialCardCode"
                                        sqlSubParams = sqlSubParams & ",@CCTII_CommercialCardCode"
                                    End If

                                    If oSalesReceiptLineRet.CCTII_TransactionMode <> "" Then
                                        .Parameters.AddWithValue("@CCTII_TransactionMode", oSalesReceiptLineRet.CCTII_TransactionMode)
                                        sqlSubString = sqlSubString & ",CCTII_TransactionMode"
                                        sqlSubParams = sqlSubParams & ",@CCTII_TransactionMode"
                                    End If

                                    If oSalesReceiptLineRet.CCTII_CreditCardTxnType <> "" Then
                                        .Parameters.AddWithValue("@CCTII_CreditCardTxnType", oSalesReceiptLineRet.CCTII_CreditCardTxnType)
                                        sqlSubString = sqlSubString & ",CCTII_CreditCardTxnType"
                                        sqlSubParams = sqlSubParams & ",@CCTII_CreditCardTxnType"
                                    End If

                                    ' ResultCode may be negative.
                                    If oSalesReceiptLineRet.CCTRI_ResultCode <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_ResultCode", Int32.Parse(oSalesReceiptLineRet.CCTRI_ResultCode))
                                        sqlSubString = sqlSubString & ",CCTRI_ResultCode"
                                        sqlSubParams = sqlSubParams & ",@CCTRI_ResultCode"
                                    End If

                                    If oSalesReceiptLineRet.CCTRI_ResultMessage <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_ResultMessage", oSalesReceiptLineRet.CCTRI_ResultMessage)
                                        sqlSubString = sqlSubString & ",CCTRI_ResultMessage"
                                        sqlSubParams = sqlSubParams & ",@CCTRI_ResultMessage"
                                    End If

                                    If oSalesReceiptLineRet.CCTRI_CreditCardTransID <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_CreditCardTransID", oSalesReceiptLineRet.CCTRI_CreditCardTransID)
                                        sqlSubString = sqlSubString & ",CCTRI_CreditCardTransID"
                                        sqlSubParams = sqlSubParams & ",@CCTRI_CreditCardTransID"
                                    End If

                                    If oSalesReceiptLineRet.CCTRI_MerchantAccountNumber <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", oSalesReceiptLineRet.CCTRI_MerchantAccountNumber)
                                        sqlSubString = sqlSubString & ",CCTRI_MerchantAccountNumber"
                                        sqlSubParams = sqlSubParams & ",@CCTRI_MerchantAccountNumber"
                                    End If

                                    If oSalesReceiptLineRet.CCTRI_AuthorizationCode <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_AuthorizationCode", oSalesReceiptLineRet.CCTRI_AuthorizationCode)
                                        sqlSubString = sqlSubString & ",CCTRI_AuthorizationCode"
                                        sqlSubParams = sqlSubParams & ",@CCTRI_AuthorizationCode"
                                    End If

                                    If oSalesReceiptLineRet.CCTRI_AVSStreet <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_AVSStreet", oSalesReceiptLineRet.CCTRI_AVSStreet)
                                        sqlSubString = sqlSubString & ",CCTRI_AVSStreet"
                                        sqlSubParams = sqlSubParams & ",@CCTRI_AVSStreet"
                                    End If

                                    If oSalesReceiptLineRet.CCTRI_AVSZip <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_AVSZip", oSalesReceiptLineRet.CCTRI_AVSZip)
                                        sqlSubString = sqlSubString & ",CCTRI_AVSZip"
                                        sqlSubParams = sqlSubParams & ",@CCTRI_AVSZip"
                                    End If

                                    If oSalesReceiptLineRet.CCTRI_CardSecurityCodeMatch <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", oSalesReceiptLineRet.CCTRI_CardSecurityCodeMatch)
                                        sqlSubString = sqlSubString & ",CCTRI_CardSecurityCodeMatch"
                                        sqlSubParams = sqlSubParams & ",@CCTRI_CardSecurityCodeMatch"
                                    End If

                                    If oSalesReceiptLineRet.CCTRI_ReconBatchID <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_ReconBatchID", oSalesReceiptLineRet.CCTRI_ReconBatchID)
                                        sqlSubString = sqlSubString & ",CCTRI_ReconBatchID"
                                        sqlSubParams = sqlSubParams & ",@CCTRI_ReconBatchID"
                                    End If

                                    If oSalesReceiptLineRet.CCTRI_PaymentGroupingCode <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Int32.Parse(oSalesReceiptLineRet.CCTRI_PaymentGroupingCode))
                                        sqlSubString = sqlSubString & ",CCTRI_PaymentGroupingCode"
                                        sqlSubParams = sqlSubParams & ",@CCTRI_PaymentGroupingCode"
                                    End If

                                    If oSalesReceiptLineRet.CCTRI_PaymentStatus <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_PaymentStatus", oSalesReceiptLineRet.CCTRI_PaymentStatus)
                                        sqlSubString = sqlSubString & ",CCTRI_PaymentStatus"
                                        sqlSubParams = sqlSubParams & ",@CCTRI_PaymentStatus"
                                    End If

                                    ' The authorization time is parsed with the current culture.
                                    If oSalesReceiptLineRet.CCTRI_TxnAuthorizationTime <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(oSalesReceiptLineRet.CCTRI_TxnAuthorizationTime))
                                        sqlSubString = sqlSubString & ",CCTRI_TxnAuthorizationTime"
                                        sqlSubParams = sqlSubParams & ",@CCTRI_TxnAuthorizationTime"
                                    End If

                                    If oSalesReceiptLineRet.CCTRI_TxnAuthorizationStamp <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Int32.Parse(oSalesReceiptLineRet.CCTRI_TxnAuthorizationStamp))
                                        sqlSubString = sqlSubString & ",CCTRI_TxnAuthorizationStamp"
                                        sqlSubParams = sqlSubParams & ",@CCTRI_TxnAuthorizationStamp"
                                    End If

                                    ' ClientTransID is text.
                                    If oSalesReceiptLineRet.CCTRI_ClientTransID <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_ClientTransID", oSalesReceiptLineRet.CCTRI_ClientTransID)
                                        sqlSubString = sqlSubString & ",CCTRI_ClientTransID"
                                        sqlSubParams = sqlSubParams & ",@CCTRI_ClientTransID"
                                    End If

                                    ' Nested-line custom fields are each inserted only when
                                    ' non-empty.
                                    If oSalesReceiptLineRet.CustomField1 <> "" Then
                                        .Parameters.AddWithValue("@CustomField1", oSalesReceiptLineRet.CustomField1)
                                        sqlSubString = sqlSubString & ",CustomField1"
                                        sqlSubParams = sqlSubParams & ",@CustomField1"
                                    End If

                                    If oSalesReceiptLineRet.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@CustomField2", oSalesReceiptLineRet.CustomField2)
                                        sqlSubString = sqlSubString & ",CustomField2"
                                        sqlSubParams = sqlSubParams & ",@CustomField2"
                                    End If

                                    If oSalesReceiptLineRet.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@CustomField3", oSalesReceiptLineRet.CustomField3)
                                        sqlSubString = sqlSubString & ",CustomField3"
                                        sqlSubParams = sqlSubParams & ",@CustomField3"
                                    End If

                                    If oSalesReceiptLineRet.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@CustomField4", oSalesReceiptLineRet.CustomField4)
                                        sqlSubString = sqlSubString & ",CustomField4"
                                        sqlSubParams = sqlSubParams & ",@CustomField4"
                                    End If

                                    If oSalesReceiptLineRet.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@CustomField5", oSalesReceiptLineRet.CustomField5)
                                        sqlSubString = sqlSubString & ",CustomField5"
                                        sqlSubParams = sqlSubParams & ",@CustomField5"
                                    End If

                                    If oSalesReceiptLineRet.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@CustomField6", oSalesReceiptLineRet.CustomField6)
                                        sqlSubString = sqlSubString & ",CustomField6"
                                        sqlSubParams = sqlSubParams & ",@CustomField6"
                                    End If

                                    If oSalesReceiptLineRet.CustomField7 <> "" Then
                                        .Parameters.AddWithValue("@CustomField7", oSalesReceiptLineRet.CustomField7)
                                        sqlSubString = sqlSubString & ",CustomField7"
                                        sqlSubParams = sqlSubParams & ",@CustomField7"
                                    End If

                                    If oSalesReceiptLineRet.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@CustomField8", oSalesReceiptLineRet.CustomField8)
                                        sqlSubString = sqlSubString & ",CustomField8"
                                        sqlSubParams = sqlSubParams & ",@CustomField8"
                                    End If

                                    If oSalesReceiptLineRet.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@CustomField9", oSalesReceiptLineRet.CustomField9)
                                        sqlSubString = sqlSubString & ",CustomField9"
                                        sqlSubParams = sqlSubParams & ",@CustomField9"
                                    End If

                                    If oSalesReceiptLineRet.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@CustomField10", oSalesReceiptLineRet.CustomField10)
                                        sqlSubString = sqlSubString & ",CustomField10"
                                        sqlSubParams = sqlSubParams & ",@CustomField10"
                                    End If

                                    If oSalesReceiptLineRet.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@CustomField11", oSalesReceiptLineRet.CustomField11)
                                        sqlSubString = sqlSubString & ",CustomField11"
                                        sqlSubParams = sqlSubParams & ",@CustomField11"
                                    End If

                                    If oSalesReceiptLineRet.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@CustomField12", oSalesReceiptLineRet.CustomField12)
                                        sqlSubString = sqlSubString & ",CustomField12"
                                        sqlSubParams = sqlSubParams & ",@CustomField12"
                                    End If

                                    If oSalesReceiptLineRet.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@CustomField13", oSalesReceiptLineRet.CustomField13)
                                        sqlSubString = sqlSubString & ",CustomField13"
                                        sqlSubParams = sqlSubParams & ",@CustomField13"
                                    End If

                                    If oSalesReceiptLineRet.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@CustomField14", oSalesReceiptLineRet.CustomField14)
                                        sqlSubString = sqlSubString & ",CustomField14"
                                        sqlSubParams = sqlSubParams & ",@CustomField14"
                                    End If

                                    If oSalesReceiptLineRet.CustomField15 <> "" Then
                                        .Parameters.AddWithValue("@CustomField15", oSalesReceiptLineRet.CustomField15)
                                        sqlSubString = sqlSubString & ",CustomField15"
                                        sqlSubParams = sqlSubParams & ",@CustomField15"
                                    End If

                                    ' PARENT_IDKEY and GroupPARENT_IDKEY come from the nested line
                                    ' object as given. This code does not copy them from the group
                                    ' or the receipt.
                                    If oSalesReceiptLineRet.PARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", oSalesReceiptLineRet.PARENT_IDKEY)
                                        sqlSubString = sqlSubString & ",PARENT_IDKEY"
                                        sqlSubParams = sqlSubParams & ",@PARENT_IDKEY"
                                    End If

                                    If oSalesReceiptLineRet.GroupPARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", oSalesReceiptLineRet.GroupPARENT_IDKEY)
                                        sqlSubString = sqlSubString & ",GroupPARENT_IDKEY"
                                        sqlSubParams = sqlSubParams & ",@GroupPARENT_IDKEY"
                                    End If

                                    ' -1 leaves SeqNum out; any other value is sent as text.
                                    If oSalesReceiptLineRet.SeqNum = -1 Then
                                    Else
                                        .Parameters.AddWithValue("@SeqNum", oSalesReceiptLineRet.SeqNum.ToString)
                                        sqlSubString = sqlSubString & ",SeqNum"
                                        sqlSubParams = sqlSubParams & ",@SeqNum"
                                    End If

                                    ' The statement is completed with both lists after their
                                    ' single leading comma is removed.
                                    sqlString = sqlString & sqlSubString.TrimStart(","c) & " ) VALUES ( " & sqlSubParams.TrimStart(","c) & " )"

                                    ' Nested line commands share oConnSQL and the receipt's
                                    ' group-pass transaction, so a failure rolls earlier rows back.
                                    .Connection = oConnSQL
                                    ' The commands run as plain text, not as stored procedures.
                                    .CommandType = CommandType.Text
                                    .CommandText = sqlString
                                End With

                                ' A failure here ends the nested loop and the remaining groups of
                                ' this receipt, and the receipt's group pass is rolled back.
                                commandSQL.ExecuteNonQuery()

                                ' Disposed before the next nested line or group reuses commandSQL.
                                commandSQL.Dispose()
                            Next
                        Next
                        ' Reached only after every group and every nested line of this receipt has
                        ' been inserted.
                        ExecSQLServerTxnText("COMMIT TRANSACTION")
                    Catch ex As Exception
                        ' Disposes the group or nested-line command that was current at the
                        ' failure.
                        If commandSQL IsNot Nothing Then commandSQL.Dispose()
                        ' Rolls back this receipt's group delete, its group rows and its nested
                        ' lines.
                        RollbackSQLServerTxn()
                        ' sqlString holds the last statement built, either a group INSERT or a
                        ' nested-line INSERT, whichever failed.
                        glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & oSalesReceipt.TxnID & ". " & sqlString & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Sql server db", ex.Message, "")
                    End Try
                Else
                    ' A receipt that now has no groups has its stored group rows removed without a
                    ' transaction, outside any Try in this method.
                    DeleteChildRecordFromDB("salesreceiptlinegroupret", oSalesReceipt.TxnID)
                End If
            Next
        End If

    End Sub

#End Region

End Class
