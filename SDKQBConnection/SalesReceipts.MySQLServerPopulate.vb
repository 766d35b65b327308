Option Explicit On
Imports System.Data.OleDb
Imports DataConnectionBase
Imports EnumerationsBase
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Imports System.Security.Cryptography

Partial Public Class SalesReceipts

#Region "Populate Database"

    ''' <summary>
    ''' Writes a list of parsed sales receipts into the MySQL tables in three passes over the same
    ''' list. First each receipt header is inserted into or updated in salesreceipt. Then, when
    ''' sub-table population is on, each receipt's plain lines replace its rows in
    ''' salesreceiptlineret. Last, its line groups replace its rows in salesreceiptlinegroupret
    ''' together with each group's nested lines. Every statement goes through the shared oConnMySQL
    ''' connection and the shared commandMySQL field. Errors from the writes are logged and passed
    ''' to NewError instead of being thrown, so one bad row does not stop the whole list.
    ''' </summary>
    Private Sub MySQLServerPopulate(ByVal _salesReceiptList As List(Of SalesReceipt))
        ' Reused by the header, line and group passes for whichever statement is being built, so
        ' at any moment it holds the most recent UPDATE or INSERT text begun in this call. Each
        ' Catch reads it, which is why it is declared once at method level and not inside the
        ' loops.
        Dim liSql As String = ""
        ' Holds only the existence-check SELECT. The writes build their text in liSql, so the
        ' check's text never mixes with a write statement.
        Dim sSql As String = ""
        Dim uSql As String = ""
        ' k and v are shared by every INSERT in all three passes. They are cleared before each
        ' statement, and TrimStart later strips the single leading comma that appears when the
        ' first listed column is absent.
        Dim k As String = ""
        Dim v As String = ""
        ' Declared As Object to hold the boxed COUNT(*) returned by ExecuteScalar; the later "> 0"
        ' test is late-bound. It is refreshed only when the existence check runs. On a pass that
        ' skips the check, the value left by the previous receipt (0 on the first receipt) picks
        ' UPDATE or INSERT.
        Dim MySQLKeysvalues As Object = 0

        ' The header pass. Receipts are handled strictly in list order, and the line and group
        ' passes below walk this same list again from the start, so every header is attempted
        ' before any line or group row is written.
        For Each pSalesReceipt In _salesReceiptList
            ' The Try starts before the field list is built, so a conversion error partway through
            ' the fields stops before ExecuteNonQuery. No half-built row is sent for that receipt.
            Try
                ' Cancellation is checked once per receipt, before any database work for it. Exit
                ' Sub also skips the line and group passes, so headers already written stay
                ' without their lines.
                If gCancel = True Then
                    ' Raised before leaving so listeners learn that the run stopped. The receipt
                    ' about to be handled is not counted, so gRecordSent stays at the number of
                    ' receipts already attempted.
                    RaiseEvent CancelEvent()
                    ' Leaving from inside the Try does not enter the Catch, so a cancel is neither
                    ' logged as an error nor passed to NewError.
                    Exit Sub
                Else
                    ' Counted before the write, so gRecordSent counts attempted receipts, failures
                    ' included.
                    gRecordSent = gRecordSent + 1
                    ' Cleared so the error log for this receipt never shows SQL left from the
                    ' previous one.
                    liSql = ""
                    ' The status text is the same for every receipt. The receipt's position comes
                    ' only from the RecordEvent raised next.
                    RaiseEvent StatusEvent("Sending to database: SalesReceipt")
                    ' This reports progress across the whole run. The child passes below report
                    ' progress per receipt instead.
                    RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                End If

                ' The existence check runs only when user data is supported, gAppendData is
                ' blank or a refresh is writing. Or evaluates both operands.
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    'Insert or update only.
                    sSql = "SELECT COUNT(*) FROM salesreceipt WHERE TxnID = @TxnID"
                    'check for existing ID
                    commandMySQL = New MySqlCommand(sSql, oConnMySQL)
                    ' TxnID is bound as a parameter rather than joined into the SQL text.
                    commandMySQL.Parameters.AddWithValue("@TxnID", pSalesReceipt.TxnID)
                    ' Existing rows are matched only by TxnID. A count of 1 or more sends the
                    ' receipt down the UPDATE branch.
                    MySQLKeysvalues = commandMySQL.ExecuteScalar
                    ' Disposing here does not affect the count, because ExecuteScalar has already
                    ' returned it into MySQLKeysvalues as a boxed value. The comparison below
                    ' works on that object through late binding, which compiles only while Option
                    ' Strict is Off.
                    commandMySQL.Dispose()
                End If

                'Insert or update based on count.
                If MySQLKeysvalues > 0 Then
                    ' Only TimeCreated is appended without a leading comma, and every later column
                    ' adds its own. The SET list therefore depends on TimeCreated coming first.
                    liSql = "UPDATE salesreceipt Set "
                    ' Each receipt gets a new command, so parameters bound for an earlier receipt
                    ' can never reach this statement. The Clear on the next line therefore works
                    ' on an empty collection.
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        ' A column is written only when the source text is non-empty. An empty
                        ' source value therefore leaves the stored column unchanged on update
                        ' instead of clearing it.
                        If pSalesReceipt.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture. Text it cannot
                            ' read throws FormatException, which the Catch below logs before
                            ' skipping the rest of this receipt.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(pSalesReceipt.TimeCreated))
                            ' Worked example: with only TimeCreated and EditSequence present,
                            ' liSql reads "UPDATE salesreceipt Set
                            ' TimeCreated=@TimeCreated,EditSequence=@EditSequence" by the end of
                            ' the field list, before LSData and the WHERE clause are added.
                            liSql = liSql & "TimeCreated=@TimeCreated"
                        End If
                        ' In VB a string that is Nothing compares equal to "", so an unset
                        ' property is skipped exactly like an empty one. The same holds for every
                        ' <> "" test in this method.
                        If pSalesReceipt.TimeModified <> "" Then
                            ' TimeModified goes through the same current-culture conversion as
                            ' TimeCreated. A receipt whose timestamps parse on one machine can
                            ' therefore fail on another machine with different regional settings.
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(pSalesReceipt.TimeModified))
                            liSql = liSql & ",TimeModified=@TimeModified"
                        End If
                        If pSalesReceipt.EditSequence <> "" Then
                            ' EditSequence is bound as text with no conversion, so whatever
                            ' characters the source holds are stored unchanged.
                            .Parameters.AddWithValue("@EditSequence", pSalesReceipt.EditSequence)
                            liSql = liSql & ",EditSequence=@EditSequence"
                        End If
                        If pSalesReceipt.TxnNumber <> "" Then
                            ' Integer.Parse accepts only whole numbers within Int32. "12.5" throws
                            ' FormatException and "3000000000" throws OverflowException, and
                            ' either skips this receipt's header write.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(pSalesReceipt.TxnNumber))
                            ' A TxnNumber of "0" is not empty, so it is written as 0. Only the
                            ' empty string skips a column, never a zero value.
                            liSql = liSql & ",TxnNumber=@TxnNumber"
                        End If
                        If pSalesReceipt.CustomerRef_ListID <> "" Then
                            ' The ListID and FullName columns of each reference are written
                            ' independently. A receipt that carries only a FullName updates that
                            ' column and leaves the stored ListID as it was.
                            .Parameters.AddWithValue("@CustomerRef_ListID", pSalesReceipt.CustomerRef_ListID)
                            liSql = liSql & ",CustomerRef_ListID=@CustomerRef_ListID"
                        End If
                        If pSalesReceipt.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", pSalesReceipt.CustomerRef_FullName)
                            liSql = liSql & ",CustomerRef_FullName=@CustomerRef_FullName"
                        End If
                        If pSalesReceipt.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", pSalesReceipt.ClassRef_ListID)
                            liSql = liSql & ",ClassRef_ListID=@ClassRef_ListID"
                        End If
                        If pSalesReceipt.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", pSalesReceipt.ClassRef_FullName)
                            liSql = liSql & ",ClassRef_FullName=@ClassRef_FullName"
                        End If
                        If pSalesReceipt.TemplateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", pSalesReceipt.TemplateRef_ListID)
                            liSql = liSql & ",TemplateRef_ListID=@TemplateRef_ListID"
                        End If
                        If pSalesReceipt.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", pSalesReceipt.TemplateRef_FullName)
                            liSql = liSql & ",TemplateRef_FullName=@TemplateRef_FullName"
                        End If
                        If pSalesReceipt.TxnDate <> "" Then
                            ' TxnDate is converted like the timestamps. A value with no time part
                            ' becomes a DateTime at midnight before it is bound.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(pSalesReceipt.TxnDate))
                            liSql = liSql & ",TxnDate=@TxnDate"
                        End If
                        If pSalesReceipt.RefNumber <> "" Then
                            ' RefNumber stays text even when it looks numeric, so leading zeros in
                            ' a value such as "00042" are kept.
                            .Parameters.AddWithValue("@RefNumber", pSalesReceipt.RefNumber)
                            liSql = liSql & ",RefNumber=@RefNumber"
                        End If
                        If pSalesReceipt.BillAddress_Addr1 <> "" Then
                            ' Example: if a stored row has BillAddress_Addr2 set and the new
                            ' receipt's Addr2 is empty, the update writes the new Addr1 and leaves
                            ' the old Addr2 in place beside it.
                            .Parameters.AddWithValue("@BillAddress_Addr1", pSalesReceipt.BillAddress_Addr1)
                            liSql = liSql & ",BillAddress_Addr1=@BillAddress_Addr1"
                        End If
                        If pSalesReceipt.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", pSalesReceipt.BillAddress_Addr2)
                            liSql = liSql & ",BillAddress_Addr2=@BillAddress_Addr2"
                        End If
                        If pSalesReceipt.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", pSalesReceipt.BillAddress_Addr3)
                            liSql = liSql & ",BillAddress_Addr3=@BillAddress_Addr3"
                        End If
                        If pSalesReceipt.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", pSalesReceipt.BillAddress_Addr4)
                            liSql = liSql & ",BillAddress_Addr4=@BillAddress_Addr4"
                        End If
                        If pSalesReceipt.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", pSalesReceipt.BillAddress_Addr5)
                            liSql = liSql & ",BillAddress_Addr5=@BillAddress_Addr5"
                        End If
                        If pSalesReceipt.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", pSalesReceipt.BillAddress_City)
                            liSql = liSql & ",BillAddress_City=@BillAddress_City"
                        End If
                        If pSalesReceipt.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", pSalesReceipt.BillAddress_State)
                            liSql = liSql & ",BillAddress_State=@BillAddress_State"
                        End If
                        If pSalesReceipt.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", pSalesReceipt.BillAddress_PostalCode)
                            liSql = liSql & ",BillAddress_PostalCode=@BillAddress_PostalCode"
                        End If
                        If pSalesReceipt.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", pSalesReceipt.BillAddress_Country)
                            liSql = liSql & ",BillAddress_Country=@BillAddress_Country"
                        End If
                        If pSalesReceipt.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", pSalesReceipt.BillAddress_Note)
                            liSql = liSql & ",BillAddress_Note=@BillAddress_Note"
                        End If
                        If pSalesReceipt.ShipAddress_Addr1 <> "" Then
                            ' Parameters are matched by name, not by position, so the order of the
                            ' columns in the SET list only has to agree with itself. Each "@Name"
                            ' in liSql must still have a parameter of exactly that name, and the
                            ' two are added together inside one If for that reason.
                            .Parameters.AddWithValue("@ShipAddress_Addr1", pSalesReceipt.ShipAddress_Addr1)
                            liSql = liSql & ",ShipAddress_Addr1=@ShipAddress_Addr1"
                        End If
                        If pSalesReceipt.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", pSalesReceipt.ShipAddress_Addr2)
                            liSql = liSql & ",ShipAddress_Addr2=@ShipAddress_Addr2"
                        End If
                        If pSalesReceipt.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", pSalesReceipt.ShipAddress_Addr3)
                            liSql = liSql & ",ShipAddress_Addr3=@ShipAddress_Addr3"
                        End If
                        If pSalesReceipt.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", pSalesReceipt.ShipAddress_Addr4)
                            liSql = liSql & ",ShipAddress_Addr4=@ShipAddress_Addr4"
                        End If
                        If pSalesReceipt.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", pSalesReceipt.ShipAddress_Addr5)
                            liSql = liSql & ",ShipAddress_Addr5=@ShipAddress_Addr5"
                        End If
                        If pSalesReceipt.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", pSalesReceipt.ShipAddress_City)
                            liSql = liSql & ",ShipAddress_City=@ShipAddress_City"
                        End If
                        If pSalesReceipt.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", pSalesReceipt.ShipAddress_State)
                            liSql = liSql & ",ShipAddress_State=@ShipAddress_State"
                        End If
                        If pSalesReceipt.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", pSalesReceipt.ShipAddress_PostalCode)
                            liSql = liSql & ",ShipAddress_PostalCode=@ShipAddress_PostalCode"
                        End If
                        If pSalesReceipt.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", pSalesReceipt.ShipAddress_Country)
                            liSql = liSql & ",ShipAddress_Country=@ShipAddress_Country"
                        End If
                        If pSalesReceipt.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", pSalesReceipt.ShipAddress_Note)
                            liSql = liSql & ",ShipAddress_Note=@ShipAddress_Note"
                        End If
                        If pSalesReceipt.IsPending <> "" Then
                            ' Convert.ToBoolean accepts "True" or "False" in any letter case.
                            ' Other text, such as "1" or "yes", throws FormatException.
                            .Parameters.AddWithValue("@IsPending", Convert.ToBoolean(pSalesReceipt.IsPending))
                            ' The converted Boolean is bound, not the original text, so "TRUE" and
                            ' "true" store the same value.
                            liSql = liSql & ",IsPending=@IsPending"
                        End If
                        If pSalesReceipt.CheckNumber <> "" Then
                            ' CheckNumber is text, so values with letters or leading zeros pass
                            ' through unchanged.
                            .Parameters.AddWithValue("@CheckNumber", pSalesReceipt.CheckNumber)
                            liSql = liSql & ",CheckNumber=@CheckNumber"
                        End If
                        If pSalesReceipt.PaymentMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_ListID", pSalesReceipt.PaymentMethodRef_ListID)
                            liSql = liSql & ",PaymentMethodRef_ListID=@PaymentMethodRef_ListID"
                        End If
                        If pSalesReceipt.PaymentMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_FullName", pSalesReceipt.PaymentMethodRef_FullName)
                            liSql = liSql & ",PaymentMethodRef_FullName=@PaymentMethodRef_FullName"
                        End If
                        If pSalesReceipt.DueDate <> "" Then
                            ' A DueDate holding a single space is not empty, so it reaches
                            ' Convert.ToDateTime and throws FormatException, which ends this
                            ' receipt's header write. Only a truly empty string skips the column.
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(pSalesReceipt.DueDate))
                            liSql = liSql & ",DueDate=@DueDate"
                        End If
                        If pSalesReceipt.SalesRepRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", pSalesReceipt.SalesRepRef_ListID)
                            liSql = liSql & ",SalesRepRef_ListID=@SalesRepRef_ListID"
                        End If
                        If pSalesReceipt.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", pSalesReceipt.SalesRepRef_FullName)
                            liSql = liSql & ",SalesRepRef_FullName=@SalesRepRef_FullName"
                        End If
                        If pSalesReceipt.ShipDate <> "" Then
                            ' ShipDate, like every date here, is parsed with the current culture.
                            ' A day-first string can be read month-first on a machine set to a
                            ' month-first culture, or it can throw when the day is above twelve.
                            .Parameters.AddWithValue("@ShipDate", Convert.ToDateTime(pSalesReceipt.ShipDate))
                            liSql = liSql & ",ShipDate=@ShipDate"
                        End If
                        If pSalesReceipt.ShipMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", pSalesReceipt.ShipMethodRef_ListID)
                            liSql = liSql & ",ShipMethodRef_ListID=@ShipMethodRef_ListID"
                        End If
                        If pSalesReceipt.ShipMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", pSalesReceipt.ShipMethodRef_FullName)
                            liSql = liSql & ",ShipMethodRef_FullName=@ShipMethodRef_FullName"
                        End If
                        If pSalesReceipt.FOB <> "" Then
                            .Parameters.AddWithValue("@FOB", pSalesReceipt.FOB)
                            liSql = liSql & ",FOB=@FOB"
                        End If
                        If pSalesReceipt.Subtotal <> "" Then
                            ' Convert.ToDecimal uses the invariant culture's decimal separator, so
                            ' "12.50" parses the same whatever the machine's settings.
                            .Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(pSalesReceipt.Subtotal, Globalization.CultureInfo.InvariantCulture))
                            ' Example: a Subtotal of "1234.50" is bound as 1234.50. This
                            ' conversion also accepts a comma as a thousands separator, so "12,50"
                            ' becomes 1250, not 12.5.
                            liSql = liSql & ",Subtotal=@Subtotal"
                        End If
                        If pSalesReceipt.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", pSalesReceipt.ItemSalesTaxRef_ListID)
                            liSql = liSql & ",ItemSalesTaxRef_ListID=@ItemSalesTaxRef_ListID"
                        End If
                        If pSalesReceipt.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", pSalesReceipt.ItemSalesTaxRef_FullName)
                            liSql = liSql & ",ItemSalesTaxRef_FullName=@ItemSalesTaxRef_FullName"
                        End If
                        If pSalesReceipt.SalesTaxPercentage <> "" Then
                            ' The percentage is stored as the number written in the source. For
                            ' example "7.5" stays 7.5; it is not divided by 100 here.
                            .Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(pSalesReceipt.SalesTaxPercentage, Globalization.CultureInfo.InvariantCulture))
                            liSql = liSql & ",SalesTaxPercentage=@SalesTaxPercentage"
                        End If
                        If pSalesReceipt.SalesTaxTotal <> "" Then
                            .Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(pSalesReceipt.SalesTaxTotal, Globalization.CultureInfo.InvariantCulture))
                            ' This conversion does not accept scientific notation or currency
                            ' symbols, so "1E2" and "$10.00" both throw FormatException and end
                            ' this receipt's header write.
                            liSql = liSql & ",SalesTaxTotal=@SalesTaxTotal"
                        End If
                        If pSalesReceipt.TotalAmount <> "" Then
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(pSalesReceipt.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                            liSql = liSql & ",TotalAmount=@TotalAmount"
                        End If
                        If pSalesReceipt.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", pSalesReceipt.CurrencyRef_ListID)
                            liSql = liSql & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If
                        If pSalesReceipt.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", pSalesReceipt.CurrencyRef_FullName)
                            liSql = liSql & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If
                        If pSalesReceipt.ExchangeRate <> "" Then
                            ' A blank ExchangeRate leaves the column out, but "0" is non-empty and
                            ' is written as 0.
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(pSalesReceipt.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            liSql = liSql & ",ExchangeRate=@ExchangeRate"
                        End If
                        If pSalesReceipt.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(pSalesReceipt.TotalAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            ' Decimal holds values up to about 7.9 × 10^28. Longer numbers throw
                            ' OverflowException, and the receipt's header is not written.
                            liSql = liSql & ",TotalAmountInHomeCurrency=@TotalAmountInHomeCurrency"
                        End If
                        If pSalesReceipt.Memo <> "" Then
                            ' Memo is bound as a parameter, so quotes, semicolons or line breaks
                            ' inside it are sent as data and cannot change the statement text.
                            .Parameters.AddWithValue("@Memo", pSalesReceipt.Memo)
                            liSql = liSql & ",Memo=@Memo"
                        End If
                        If pSalesReceipt.CustomerMsgRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", pSalesReceipt.CustomerMsgRef_ListID)
                            liSql = liSql & ",CustomerMsgRef_ListID=@CustomerMsgRef_ListID"
                        End If
                        If pSalesReceipt.CustomerMsgRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", pSalesReceipt.CustomerMsgRef_FullName)
                            liSql = liSql & ",CustomerMsgRef_FullName=@CustomerMsgRef_FullName"
                        End If
                        If pSalesReceipt.IsToBePrinted <> "" Then
                            ' Each Boolean column is converted on its own. If IsToBePrinted holds
                            ' "1", the FormatException stops this receipt even though IsPending
                            ' converted just above.
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(pSalesReceipt.IsToBePrinted))
                            liSql = liSql & ",IsToBePrinted=@IsToBePrinted"
                        End If
                        If pSalesReceipt.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(pSalesReceipt.IsToBeEmailed))
                            liSql = liSql & ",IsToBeEmailed=@IsToBeEmailed"
                        End If
                        If pSalesReceipt.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(pSalesReceipt.IsTaxIncluded))
                            liSql = liSql & ",IsTaxIncluded=@IsTaxIncluded"
                        End If
                        If pSalesReceipt.CustSalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", pSalesReceipt.CustSalesTaxCodeRef_ListID)
                            liSql = liSql & ",CustSalesTaxCodeRef_ListID=@CustSalesTaxCodeRef_ListID"
                        End If
                        If pSalesReceipt.CustSalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", pSalesReceipt.CustSalesTaxCodeRef_FullName)
                            liSql = liSql & ",CustSalesTaxCodeRef_FullName=@CustSalesTaxCodeRef_FullName"
                        End If
                        If pSalesReceipt.DepositToAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_ListID", pSalesReceipt.DepositToAccountRef_ListID)
                            liSql = liSql & ",DepositToAccountRef_ListID=@DepositToAccountRef_ListID"
                        End If
                        If pSalesReceipt.DepositToAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_FullName", pSalesReceipt.DepositToAccountRef_FullName)
                            liSql = liSql & ",DepositToAccountRef_FullName=@DepositToAccountRef_FullName"
                        End If
                        If pSalesReceipt.CCTII_CreditCardNumber <> "" Then
                            ' The card number text is written as received, spaces and all. No
                            ' formatting is applied here.
                            .Parameters.AddWithValue("@CCTII_CreditCardNumber", pSalesReceipt.CCTII_CreditCardNumber)
                            liSql = liSql & ",CCTII_CreditCardNumber=@CCTII_CreditCardNumber"
                        End If
                        If pSalesReceipt.CCTII_ExpirationMonth <> "" Then
                            ' Month and year are stored as integers, so text such as "07" becomes
                            ' 7.
                            .Parameters.AddWithValue("@CCTII_ExpirationMonth", Integer.Parse(pSalesReceipt.CCTII_ExpirationMonth))
                            liSql = liSql & ",CCTII_ExpirationMonth=@CCTII_ExpirationMonth"
                        End If
                        If pSalesReceipt.CCTII_ExpirationYear <> "" Then
                            ' Integer.Parse accepts a sign and surrounding spaces, so " 2 "
                            ' becomes 2. A two-digit year is stored as parsed and is not widened
                            ' to four digits.
                            .Parameters.AddWithValue("@CCTII_ExpirationYear", Integer.Parse(pSalesReceipt.CCTII_ExpirationYear))
                            liSql = liSql & ",CCTII_ExpirationYear=@CCTII_ExpirationYear"
                        End If
                        If pSalesReceipt.CCTII_NameOnCard <> "" Then
                            .Parameters.AddWithValue("@CCTII_NameOnCard", pSalesReceipt.CCTII_NameOnCard)
                            liSql = liSql & ",CCTII_NameOnCard=@CCTII_NameOnCard"
                        End If
                        If pSalesReceipt.CCTII_CreditCardAddress <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardAddress", pSalesReceipt.CCTII_CreditCardAddress)
                            liSql = liSql & ",CCTII_CreditCardAddress=@CCTII_CreditCardAddress"
                        End If
                        If pSalesReceipt.CCTII_CreditCardPostalCode <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardPostalCode", pSalesReceipt.CCTII_CreditCardPostalCode)
                            liSql = liSql & ",CCTII_CreditCardPostalCode=@CCTII_CreditCardPostalCode"
                        End If
                        If pSalesReceipt.CCTII_CommercialCardCode <> "" Then
                            .Parameters.AddWithValue("@CCTII_CommercialCardCode", pSalesReceipt.CCTII_CommercialCardCode)
                            liSql = liSql & ",CCTII_CommercialCardCode=@CCTII_CommercialCardCode"
                        End If
                        If pSalesReceipt.CCTII_TransactionMode <> "" Then
                            .Parameters.AddWithValue("@CCTII_TransactionMode", pSalesReceipt.CCTII_TransactionMode)
                            liSql = liSql & ",CCTII_TransactionMode=@CCTII_TransactionMode"
                        End If
                        If pSalesReceipt.CCTII_CreditCardTxnType <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardTxnType", pSalesReceipt.CCTII_CreditCardTxnType)
                            liSql = liSql & ",CCTII_CreditCardTxnType=@CCTII_CreditCardTxnType"
                        End If
                        If pSalesReceipt.CCTRI_ResultCode <> "" Then
                            ' Integer.Parse accepts a leading minus, so "-1" is stored as -1.
                            ' "1,000" throws FormatException because this parse does not allow
                            ' thousands separators.
                            .Parameters.AddWithValue("@CCTRI_ResultCode", Integer.Parse(pSalesReceipt.CCTRI_ResultCode))
                            liSql = liSql & ",CCTRI_ResultCode=@CCTRI_ResultCode"
                        End If
                        If pSalesReceipt.CCTRI_ResultMessage <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ResultMessage", pSalesReceipt.CCTRI_ResultMessage)
                            liSql = liSql & ",CCTRI_ResultMessage=@CCTRI_ResultMessage"
                        End If
                        If pSalesReceipt.CCTRI_CreditCardTransID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_CreditCardTransID", pSalesReceipt.CCTRI_CreditCardTransID)
                            liSql = liSql & ",CCTRI_CreditCardTransID=@CCTRI_CreditCardTransID"
                        End If
                        If pSalesReceipt.CCTRI_MerchantAccountNumber <> "" Then
                            .Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", pSalesReceipt.CCTRI_MerchantAccountNumber)
                            liSql = liSql & ",CCTRI_MerchantAccountNumber=@CCTRI_MerchantAccountNumber"
                        End If
                        If pSalesReceipt.CCTRI_AuthorizationCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AuthorizationCode", pSalesReceipt.CCTRI_AuthorizationCode)
                            liSql = liSql & ",CCTRI_AuthorizationCode=@CCTRI_AuthorizationCode"
                        End If
                        If pSalesReceipt.CCTRI_AVSStreet <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSStreet", pSalesReceipt.CCTRI_AVSStreet)
                            liSql = liSql & ",CCTRI_AVSStreet=@CCTRI_AVSStreet"
                        End If
                        If pSalesReceipt.CCTRI_AVSZip <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSZip", pSalesReceipt.CCTRI_AVSZip)
                            liSql = liSql & ",CCTRI_AVSZip=@CCTRI_AVSZip"
                        End If
                        If pSalesReceipt.CCTRI_CardSecurityCodeMatch <> "" Then
                            .Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", pSalesReceipt.CCTRI_CardSecurityCodeMatch)
                            liSql = liSql & ",CCTRI_CardSecurityCodeMatch=@CCTRI_CardSecurityCodeMatch"
                        End If
                        If pSalesReceipt.CCTRI_ReconBatchID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ReconBatchID", pSalesReceipt.CCTRI_ReconBatchID)
                            liSql = liSql & ",CCTRI_ReconBatchID=@CCTRI_ReconBatchID"
                        End If
                        If pSalesReceipt.CCTRI_PaymentGroupingCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Integer.Parse(pSalesReceipt.CCTRI_PaymentGroupingCode))
                            liSql = liSql & ",CCTRI_PaymentGroupingCode=@CCTRI_PaymentGroupingCode"
                        End If
                        If pSalesReceipt.CCTRI_PaymentStatus <> "" Then
                            .Parameters.AddWithValue("@CCTRI_PaymentStatus", pSalesReceipt.CCTRI_PaymentStatus)
                            liSql = liSql & ",CCTRI_PaymentStatus=@CCTRI_PaymentStatus"
                        End If
                        If pSalesReceipt.CCTRI_TxnAuthorizationTime <> "" Then
                            ' The authorization time uses the same current-culture rules as the
                            ' header dates. A failure here abandons the whole command, including
                            ' every card field already bound for this receipt.
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(pSalesReceipt.CCTRI_TxnAuthorizationTime))
                            liSql = liSql & ",CCTRI_TxnAuthorizationTime=@CCTRI_TxnAuthorizationTime"
                        End If
                        If pSalesReceipt.CCTRI_TxnAuthorizationStamp <> "" Then
                            ' Parsed as Int32, so a stamp above 2,147,483,647 throws
                            ' OverflowException and the receipt is not written.
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Integer.Parse(pSalesReceipt.CCTRI_TxnAuthorizationStamp))
                            liSql = liSql & ",CCTRI_TxnAuthorizationStamp=@CCTRI_TxnAuthorizationStamp"
                        End If
                        If pSalesReceipt.CCTRI_ClientTransID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ClientTransID", pSalesReceipt.CCTRI_ClientTransID)
                            liSql = liSql & ",CCTRI_ClientTransID=@CCTRI_ClientTransID"
                        End If
                        ' Other and ExternalGUID are written here and also by the INSERT
                        ' branch below.
                        If pSalesReceipt.Other <> "" Then
                            .Parameters.AddWithValue("@Other", pSalesReceipt.Other)
                            liSql = liSql & ",Other=@Other"
                        End If
                        If pSalesReceipt.ExternalGUID <> "" Then
                            ' ExternalGUID is stored as the text given, braces included if
                            ' present. It is not parsed as a Guid.
                            .Parameters.AddWithValue("@ExternalGUID", pSalesReceipt.ExternalGUID)
                            liSql = liSql & ",ExternalGUID=@ExternalGUID"
                        End If
                        If pSalesReceipt.CustomField1 <> "" Then
                            ' The custom fields are numbered 1 to 15, and each has a matching
                            ' @CustomFieldN name. Adding another means a column, a property and a
                            ' block in both the UPDATE and the INSERT branch.
                            .Parameters.AddWithValue("@CustomField1", pSalesReceipt.CustomField1)
                            liSql = liSql & ",CustomField1=@CustomField1"
                        End If
                        If pSalesReceipt.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", pSalesReceipt.CustomField2)
                            liSql = liSql & ",CustomField2=@CustomField2"
                        End If
                        If pSalesReceipt.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", pSalesReceipt.CustomField3)
                            liSql = liSql & ",CustomField3=@CustomField3"
                        End If
                        If pSalesReceipt.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", pSalesReceipt.CustomField4)
                            liSql = liSql & ",CustomField4=@CustomField4"
                        End If
                        If pSalesReceipt.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", pSalesReceipt.CustomField5)
                            liSql = liSql & ",CustomField5=@CustomField5"
                        End If
                        If pSalesReceipt.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", pSalesReceipt.CustomField6)
                            liSql = liSql & ",CustomField6=@CustomField6"
                        End If
                        If pSalesReceipt.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", pSalesReceipt.CustomField7)
                            liSql = liSql & ",CustomField7=@CustomField7"
                        End If
                        If pSalesReceipt.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", pSalesReceipt.CustomField8)
                            liSql = liSql & ",CustomField8=@CustomField8"
                        End If
                        If pSalesReceipt.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", pSalesReceipt.CustomField9)
                            liSql = liSql & ",CustomField9=@CustomField9"
                        End If
                        If pSalesReceipt.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", pSalesReceipt.CustomField10)
                            liSql = liSql & ",CustomField10=@CustomField10"
                        End If
                        If pSalesReceipt.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", pSalesReceipt.CustomField11)
                            liSql = liSql & ",CustomField11=@CustomField11"
                        End If
                        If pSalesReceipt.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", pSalesReceipt.CustomField12)
                            liSql = liSql & ",CustomField12=@CustomField12"
                        End If
                        If pSalesReceipt.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", pSalesReceipt.CustomField13)
                            liSql = liSql & ",CustomField13=@CustomField13"
                        End If
                        If pSalesReceipt.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", pSalesReceipt.CustomField14)
                            liSql = liSql & ",CustomField14=@CustomField14"
                        End If
                        If pSalesReceipt.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", pSalesReceipt.CustomField15)
                            liSql = liSql & ",CustomField15=@CustomField15"
                        End If
                        ' LSData is set to an empty string on every update, whatever the source
                        ' holds. The INSERT branch does not write this column.
                        .Parameters.AddWithValue("@LSData", "")
                        ' LSData is appended before the comma cleanup on the next line, so the SET
                        ' list always has at least this one column, even when every source field
                        ' is empty.
                        liSql = liSql & ",LSData=@LSData"
                        ' When TimeCreated is empty, the first column appended starts with a
                        ' comma, and this Replace removes it. Example: with only TimeModified
                        ' present, "UPDATE salesreceipt Set
                        ' ,TimeModified=@TimeModified,LSData=@LSData" becomes "UPDATE salesreceipt
                        ' Set TimeModified=@TimeModified,LSData=@LSData". The match text uses the
                        ' same "Set" spelling and casing as the opening text, so the two must
                        ' change together.
                        liSql = liSql.Replace("UPDATE salesreceipt Set ,", "UPDATE salesreceipt Set ")
                        If pSalesReceipt.UserData <> "" Then
                            ' UserData is appended after the cleanup. LSData always comes before
                            ' it, so its leading comma never lands straight after Set.
                            .Parameters.AddWithValue("@UserData", pSalesReceipt.UserData)
                            liSql = liSql & ",UserData=@UserData"
                        End If
                        ' The WHERE clause is appended after the last SET column, so any new
                        ' column must be added above this block to stay inside the SET list.
                        .Parameters.AddWithValue("@TxnID", If(pSalesReceipt.TxnID, ""))
                        ' The If(TxnID, "") above binds an empty string when TxnID is Nothing, so
                        ' @TxnID always has a value. When two or more stored rows share the TxnID,
                        ' this single UPDATE changes all of them, while gRowsUpdated still goes up
                        ' by one.
                        liSql = liSql & " WHERE TxnID=@TxnID"
                        ' The connection is attached only after the text and parameters are built.
                        ' The command was created without one.
                        .Connection = oConnMySQL
                        ' Text is also the default command type. Setting it explicitly makes clear
                        ' that CommandText is SQL and not the name of a stored procedure.
                        .CommandType = CommandType.Text
                        .CommandText = liSql
                    End With
                    ' ExecuteNonQuery returns the affected row count, which is not checked.
                    ' gRowsUpdated goes up even if no row changed.
                    commandMySQL.ExecuteNonQuery()
                    ' Disposed after a successful update. If ExecuteNonQuery throws, this line is
                    ' skipped and the Catch disposes the command instead.
                    commandMySQL.Dispose()
                    ' Reached only after ExecuteNonQuery succeeds, so failed updates are not
                    ' counted.
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    ' Reset for each receipt so column and value lists from the previous statement
                    ' do not carry over.
                    k = ""
                    v = ""
                    ' The statement is built from three parts: this prefix, the column list from k
                    ' and the placeholder list from v. They are joined only after every field has
                    ' been checked.
                    liSql = "INSERT INTO salesreceipt ( "
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        .Parameters.Clear()
                        ' TxnID is the only column added without a leading comma, so the column
                        ' and value lists both depend on it coming first.
                        If pSalesReceipt.TxnID <> "" Then
                            ' Example: with no TxnID but a TimeCreated, k is ",TimeCreated" and v
                            ' is ",@TimeCreated". The TrimStart calls at the end turn them into
                            ' "TimeCreated" and "@TimeCreated".
                            .Parameters.AddWithValue("@TxnID", pSalesReceipt.TxnID)
                            k = k & "TxnID"
                            v = v & "@TxnID"
                        End If
                        If pSalesReceipt.TimeCreated <> "" Then
                            ' The INSERT branch converts each field exactly as the UPDATE branch
                            ' does. A receipt that fails a conversion fails on either path, and
                            ' there is no fallback from one branch to the other.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(pSalesReceipt.TimeCreated))
                            k = k & ",TimeCreated"
                            v = v & ",@TimeCreated"
                        End If
                        If pSalesReceipt.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(pSalesReceipt.TimeModified))
                            k = k & ",TimeModified"
                            v = v & ",@TimeModified"
                        End If
                        If pSalesReceipt.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", pSalesReceipt.EditSequence)
                            k = k & ",EditSequence"
                            v = v & ",@EditSequence"
                        End If
                        If pSalesReceipt.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(pSalesReceipt.TxnNumber))
                            k = k & ",TxnNumber"
                            v = v & ",@TxnNumber"
                        End If
                        If pSalesReceipt.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", pSalesReceipt.CustomerRef_ListID)
                            k = k & ",CustomerRef_ListID"
                            v = v & ",@CustomerRef_ListID"
                        End If
                        If pSalesReceipt.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", pSalesReceipt.CustomerRef_FullName)
                            k = k & ",CustomerRef_FullName"
                            v = v & ",@CustomerRef_FullName"
                        End If
                        If pSalesReceipt.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", pSalesReceipt.ClassRef_ListID)
                            k = k & ",ClassRef_ListID"
                            v = v & ",@ClassRef_ListID"
                        End If
                        If pSalesReceipt.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", pSalesReceipt.ClassRef_FullName)
                            k = k & ",ClassRef_FullName"
                            v = v & ",@ClassRef_FullName"
                        End If
                        If pSalesReceipt.TemplateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", pSalesReceipt.TemplateRef_ListID)
                            k = k & ",TemplateRef_ListID"
                            v = v & ",@TemplateRef_ListID"
                        End If
                        If pSalesReceipt.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", pSalesReceipt.TemplateRef_FullName)
                            k = k & ",TemplateRef_FullName"
                            v = v & ",@TemplateRef_FullName"
                        End If
                        If pSalesReceipt.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(pSalesReceipt.TxnDate))
                            k = k & ",TxnDate"
                            v = v & ",@TxnDate"
                        End If
                        If pSalesReceipt.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", pSalesReceipt.RefNumber)
                            k = k & ",RefNumber"
                            v = v & ",@RefNumber"
                        End If
                        If pSalesReceipt.BillAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr1", pSalesReceipt.BillAddress_Addr1)
                            k = k & ",BillAddress_Addr1"
                            v = v & ",@BillAddress_Addr1"
                        End If
                        If pSalesReceipt.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", pSalesReceipt.BillAddress_Addr2)
                            k = k & ",BillAddress_Addr2"
                            v = v & ",@BillAddress_Addr2"
                        End If
                        If pSalesReceipt.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", pSalesReceipt.BillAddress_Addr3)
                            k = k & ",BillAddress_Addr3"
                            v = v & ",@BillAddress_Addr3"
                        End If
                        If pSalesReceipt.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", pSalesReceipt.BillAddress_Addr4)
                            k = k & ",BillAddress_Addr4"
                            v = v & ",@BillAddress_Addr4"
                        End If
                        If pSalesReceipt.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", pSalesReceipt.BillAddress_Addr5)
                            k = k & ",BillAddress_Addr5"
                            v = v & ",@BillAddress_Addr5"
                        End If
                        If pSalesReceipt.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", pSalesReceipt.BillAddress_City)
                            k = k & ",BillAddress_City"
                            v = v & ",@BillAddress_City"
                        End If
                        If pSalesReceipt.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", pSalesReceipt.BillAddress_State)
                            k = k & ",BillAddress_State"
                            v = v & ",@BillAddress_State"
                        End If
                        If pSalesReceipt.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", pSalesReceipt.BillAddress_PostalCode)
                            k = k & ",BillAddress_PostalCode"
                            v = v & ",@BillAddress_PostalCode"
                        End If
                        If pSalesReceipt.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", pSalesReceipt.BillAddress_Country)
                            k = k & ",BillAddress_Country"
                            v = v & ",@BillAddress_Country"
                        End If
                        If pSalesReceipt.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", pSalesReceipt.BillAddress_Note)
                            k = k & ",BillAddress_Note"
                            v = v & ",@BillAddress_Note"
                        End If
                        If pSalesReceipt.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", pSalesReceipt.ShipAddress_Addr1)
                            k = k & ",ShipAddress_Addr1"
                            v = v & ",@ShipAddress_Addr1"
                        End If
                        If pSalesReceipt.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", pSalesReceipt.ShipAddress_Addr2)
                            k = k & ",ShipAddress_Addr2"
                            v = v & ",@ShipAddress_Addr2"
                        End If
                        If pSalesReceipt.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", pSalesReceipt.ShipAddress_Addr3)
                            k = k & ",ShipAddress_Addr3"
                            v = v & ",@ShipAddress_Addr3"
                        End If
                        If pSalesReceipt.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", pSalesReceipt.ShipAddress_Addr4)
                            k = k & ",ShipAddress_Addr4"
                            v = v & ",@ShipAddress_Addr4"
                        End If
                        If pSalesReceipt.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", pSalesReceipt.ShipAddress_Addr5)
                            k = k & ",ShipAddress_Addr5"
                            v = v & ",@ShipAddress_Addr5"
                        End If
                        If pSalesReceipt.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", pSalesReceipt.ShipAddress_City)
                            k = k & ",ShipAddress_City"
                            v = v & ",@ShipAddress_City"
                        End If
                        If pSalesReceipt.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", pSalesReceipt.ShipAddress_State)
                            k = k & ",ShipAddress_State"
                            v = v & ",@ShipAddress_State"
                        End If
                        If pSalesReceipt.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", pSalesReceipt.ShipAddress_PostalCode)
                            k = k & ",ShipAddress_PostalCode"
                            v = v & ",@ShipAddress_PostalCode"
                        End If
                        If pSalesReceipt.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", pSalesReceipt.ShipAddress_Country)
                            k = k & ",ShipAddress_Country"
                            v = v & ",@ShipAddress_Country"
                        End If
                        If pSalesReceipt.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", pSalesReceipt.ShipAddress_Note)
                            k = k & ",ShipAddress_Note"
                            v = v & ",@ShipAddress_Note"
                        End If
                        If pSalesReceipt.IsPending <> "" Then
                            ' Convert.ToBoolean trims surrounding white space before matching, so
                            ' " true " is accepted. An empty value never reaches it because of the
                            ' test above.
                            .Parameters.AddWithValue("@IsPending", Convert.ToBoolean(pSalesReceipt.IsPending))
                            k = k & ",IsPending"
                            v = v & ",@IsPending"
                        End If
                        If pSalesReceipt.CheckNumber <> "" Then
                            .Parameters.AddWithValue("@CheckNumber", pSalesReceipt.CheckNumber)
                            k = k & ",CheckNumber"
                            v = v & ",@CheckNumber"
                        End If
                        If pSalesReceipt.PaymentMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_ListID", pSalesReceipt.PaymentMethodRef_ListID)
                            k = k & ",PaymentMethodRef_ListID"
                            v = v & ",@PaymentMethodRef_ListID"
                        End If
                        If pSalesReceipt.PaymentMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_FullName", pSalesReceipt.PaymentMethodRef_FullName)
                            k = k & ",PaymentMethodRef_FullName"
                            v = v & ",@PaymentMethodRef_FullName"
                        End If
                        If pSalesReceipt.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(pSalesReceipt.DueDate))
                            k = k & ",DueDate"
                            v = v & ",@DueDate"
                        End If
                        If pSalesReceipt.SalesRepRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", pSalesReceipt.SalesRepRef_ListID)
                            k = k & ",SalesRepRef_ListID"
                            v = v & ",@SalesRepRef_ListID"
                        End If
                        If pSalesReceipt.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", pSalesReceipt.SalesRepRef_FullName)
                            k = k & ",SalesRepRef_FullName"
                            v = v & ",@SalesRepRef_FullName"
                        End If
                        If pSalesReceipt.ShipDate <> "" Then
                            .Parameters.AddWithValue("@ShipDate", Convert.ToDateTime(pSalesReceipt.ShipDate))
                            k = k & ",ShipDate"
                            v = v & ",@ShipDate"
                        End If
                        If pSalesReceipt.ShipMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", pSalesReceipt.ShipMethodRef_ListID)
                            k = k & ",ShipMethodRef_ListID"
                            v = v & ",@ShipMethodRef_ListID"
                        End If
                        If pSalesReceipt.ShipMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", pSalesReceipt.ShipMethodRef_FullName)
                            k = k & ",ShipMethodRef_FullName"
                            v = v & ",@ShipMethodRef_FullName"
                        End If
                        If pSalesReceipt.FOB <> "" Then
                            .Parameters.AddWithValue("@FOB", pSalesReceipt.FOB)
                            k = k & ",FOB"
                            v = v & ",@FOB"
                        End If
                        If pSalesReceipt.Subtotal <> "" Then
                            .Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(pSalesReceipt.Subtotal, Globalization.CultureInfo.InvariantCulture))
                            k = k & ",Subtotal"
                            v = v & ",@Subtotal"
                        End If
                        If pSalesReceipt.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", pSalesReceipt.ItemSalesTaxRef_ListID)
                            k = k & ",ItemSalesTaxRef_ListID"
                            v = v & ",@ItemSalesTaxRef_ListID"
                        End If
                        If pSalesReceipt.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", pSalesReceipt.ItemSalesTaxRef_FullName)
                            k = k & ",ItemSalesTaxRef_FullName"
                            v = v & ",@ItemSalesTaxRef_FullName"
                        End If
                        If pSalesReceipt.SalesTaxPercentage <> "" Then
                            .Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(pSalesReceipt.SalesTaxPercentage, Globalization.CultureInfo.InvariantCulture))
                            k = k & ",SalesTaxPercentage"
                            v = v & ",@SalesTaxPercentage"
                        End If
                        If pSalesReceipt.SalesTaxTotal <> "" Then
                            .Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(pSalesReceipt.SalesTaxTotal, Globalization.CultureInfo.InvariantCulture))
                            k = k & ",SalesTaxTotal"
                            v = v & ",@SalesTaxTotal"
                        End If
                        If pSalesReceipt.TotalAmount <> "" Then
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(pSalesReceipt.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                            k = k & ",TotalAmount"
                            v = v & ",@TotalAmount"
                        End If
                        If pSalesReceipt.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", pSalesReceipt.CurrencyRef_ListID)
                            k = k & ",CurrencyRef_ListID"
                            v = v & ",@CurrencyRef_ListID"
                        End If
                        If pSalesReceipt.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", pSalesReceipt.CurrencyRef_FullName)
                            k = k & ",CurrencyRef_FullName"
                            v = v & ",@CurrencyRef_FullName"
                        End If
                        If pSalesReceipt.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(pSalesReceipt.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            k = k & ",ExchangeRate"
                            v = v & ",@ExchangeRate"
                        End If
                        If pSalesReceipt.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(pSalesReceipt.TotalAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            k = k & ",TotalAmountInHomeCurrency"
                            v = v & ",@TotalAmountInHomeCurrency"
                        End If
                        If pSalesReceipt.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", pSalesReceipt.Memo)
                            k = k & ",Memo"
                            v = v & ",@Memo"
                        End If
                        If pSalesReceipt.CustomerMsgRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", pSalesReceipt.CustomerMsgRef_ListID)
                            k = k & ",CustomerMsgRef_ListID"
                            v = v & ",@CustomerMsgRef_ListID"
                        End If
                        If pSalesReceipt.CustomerMsgRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", pSalesReceipt.CustomerMsgRef_FullName)
                            k = k & ",CustomerMsgRef_FullName"
                            v = v & ",@CustomerMsgRef_FullName"
                        End If
                        If pSalesReceipt.IsToBePrinted <> "" Then
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(pSalesReceipt.IsToBePrinted))
                            k = k & ",IsToBePrinted"
                            v = v & ",@IsToBePrinted"
                        End If
                        If pSalesReceipt.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(pSalesReceipt.IsToBeEmailed))
                            k = k & ",IsToBeEmailed"
                            v = v & ",@IsToBeEmailed"
                        End If
                        If pSalesReceipt.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(pSalesReceipt.IsTaxIncluded))
                            k = k & ",IsTaxIncluded"
                            v = v & ",@IsTaxIncluded"
                        End If
                        If pSalesReceipt.CustSalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", pSalesReceipt.CustSalesTaxCodeRef_ListID)
                            k = k & ",CustSalesTaxCodeRef_ListID"
                            v = v & ",@CustSalesTaxCodeRef_ListID"
                        End If
                        If pSalesReceipt.CustSalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", pSalesReceipt.CustSalesTaxCodeRef_FullName)
                            k = k & ",CustSalesTaxCodeRef_FullName"
                            v = v & ",@CustSalesTaxCodeRef_FullName"
                        End If
                        If pSalesReceipt.DepositToAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_ListID", pSalesReceipt.DepositToAccountRef_ListID)
                            k = k & ",DepositToAccountRef_ListID"
                            v = v & ",@DepositToAccountRef_ListID"
                        End If
                        If pSalesReceipt.DepositToAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_FullName", pSalesReceipt.DepositToAccountRef_FullName)
                            k = k & ",DepositToAccountRef_FullName"
                            v = v & ",@DepositToAccountRef_FullName"
                        End If
                        If pSalesReceipt.CCTII_CreditCardNumber <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardNumber", pSalesReceipt.CCTII_CreditCardNumber)
                            k = k & ",CCTII_CreditCardNumber"
                            v = v & ",@CCTII_CreditCardNumber"
                        End If
                        If pSalesReceipt.CCTII_ExpirationMonth <> "" Then
                            .Parameters.AddWithValue("@CCTII_ExpirationMonth", Integer.Parse(pSalesReceipt.CCTII_ExpirationMonth))
                            k = k & ",CCTII_ExpirationMonth"
                            v = v & ",@CCTII_ExpirationMonth"
                        End If
                        If pSalesReceipt.CCTII_ExpirationYear <> "" Then
                            .Parameters.AddWithValue("@CCTII_ExpirationYear", Integer.Parse(pSalesReceipt.CCTII_ExpirationYear))
                            k = k & ",CCTII_ExpirationYear"
                            v = v & ",@CCTII_ExpirationYear"
                        End If
                        If pSalesReceipt.CCTII_NameOnCard <> "" Then
                            .Parameters.AddWithValue("@CCTII_NameOnCard", pSalesReceipt.CCTII_NameOnCard)
                            k = k & ",CCTII_NameOnCard"
                            v = v & ",@CCTII_NameOnCard"
                        End If
                        If pSalesReceipt.CCTII_CreditCardAddress <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardAddress", pSalesReceipt.CCTII_CreditCardAddress)
                            k = k & ",CCTII_CreditCardAddress"
                            v = v & ",@CCTII_CreditCardAddress"
                        End If
                        If pSalesReceipt.CCTII_CreditCardPostalCode <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardPostalCode", pSalesReceipt.CCTII_CreditCardPostalCode)
                            k = k & ",CCTII_CreditCardPostalCode"
                            v = v & ",@CCTII_CreditCardPostalCode"
                        End If
                        If pSalesReceipt.CCTII_CommercialCardCode <> "" Then
                            .Parameters.AddWithValue("@CCTII_CommercialCardCode", pSalesReceipt.CCTII_CommercialCardCode)
                            k = k & ",CCTII_CommercialCardCode"
                            v = v & ",@CCTII_CommercialCardCode"
                        End If
                        If pSalesReceipt.CCTII_TransactionMode <> "" Then
                            .Parameters.AddWithValue("@CCTII_TransactionMode", pSalesReceipt.CCTII_TransactionMode)
                            k = k & ",CCTII_TransactionMode"
                            v = v & ",@CCTII_TransactionMode"
                        End If
                        If pSalesReceipt.CCTII_CreditCardTxnType <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardTxnType", pSalesReceipt.CCTII_CreditCardTxnType)
                            k = k & ",CCTII_CreditCardTxnType"
                            v = v & ",@CCTII_CreditCardTxnType"
                        End If
                        If pSalesReceipt.CCTRI_ResultCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ResultCode", Integer.Parse(pSalesReceipt.CCTRI_ResultCode))
                            k = k & ",CCTRI_ResultCode"
                            v = v & ",@CCTRI_ResultCode"
                        End If
                        If pSalesReceipt.CCTRI_ResultMessage <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ResultMessage", pSalesReceipt.CCTRI_ResultMessage)
                            k = k & ",CCTRI_ResultMessage"
                            v = v & ",@CCTRI_ResultMessage"
                        End If
                        If pSalesReceipt.CCTRI_CreditCardTransID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_CreditCardTransID", pSalesReceipt.CCTRI_CreditCardTransID)
                            k = k & ",CCTRI_CreditCardTransID"
                            v = v & ",@CCTRI_CreditCardTransID"
                        End If
                        If pSalesReceipt.CCTRI_MerchantAccountNumber <> "" Then
                            .Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", pSalesReceipt.CCTRI_MerchantAccountNumber)
                            k = k & ",CCTRI_MerchantAccountNumber"
                            v = v & ",@CCTRI_MerchantAccountNumber"
                        End If
                        If pSalesReceipt.CCTRI_AuthorizationCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AuthorizationCode", pSalesReceipt.CCTRI_AuthorizationCode)
                            k = k & ",CCTRI_AuthorizationCode"
                            v = v & ",@CCTRI_AuthorizationCode"
                        End If
                        If pSalesReceipt.CCTRI_AVSStreet <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSStreet", pSalesReceipt.CCTRI_AVSStreet)
                            k = k & ",CCTRI_AVSStreet"
                            v = v & ",@CCTRI_AVSStreet"
                        End If
                        If pSalesReceipt.CCTRI_AVSZip <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSZip", pSalesReceipt.CCTRI_AVSZip)
                            k = k & ",CCTRI_AVSZip"
                            v = v & ",@CCTRI_AVSZip"
                        End If
                        If pSalesReceipt.CCTRI_CardSecurityCodeMatch <> "" Then
                            .Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", pSalesReceipt.CCTRI_CardSecurityCodeMatch)
                            k = k & ",CCTRI_CardSecurityCodeMatch"
                            v = v & ",@CCTRI_CardSecurityCodeMatch"
                        End If
                        If pSalesReceipt.CCTRI_ReconBatchID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ReconBatchID", pSalesReceipt.CCTRI_ReconBatchID)
                            k = k & ",CCTRI_ReconBatchID"
                            v = v & ",@CCTRI_ReconBatchID"
                        End If
                        If pSalesReceipt.CCTRI_PaymentGroupingCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Integer.Parse(pSalesReceipt.CCTRI_PaymentGroupingCode))
                            k = k & ",CCTRI_PaymentGroupingCode"
                            v = v & ",@CCTRI_PaymentGroupingCode"
                        End If
                        If pSalesReceipt.CCTRI_PaymentStatus <> "" Then
                            .Parameters.AddWithValue("@CCTRI_PaymentStatus", pSalesReceipt.CCTRI_PaymentStatus)
                            k = k & ",CCTRI_PaymentStatus"
                            v = v & ",@CCTRI_PaymentStatus"
                        End If
                        If pSalesReceipt.CCTRI_TxnAuthorizationTime <> "" Then
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(pSalesReceipt.CCTRI_TxnAuthorizationTime))
                            k = k & ",CCTRI_TxnAuthorizationTime"
                            v = v & ",@CCTRI_TxnAuthorizationTime"
                        End If
                        If pSalesReceipt.CCTRI_TxnAuthorizationStamp <> "" Then
                            ' As on update, an overflowing stamp stops the whole row from being
                            ' inserted, not just this column.
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Integer.Parse(pSalesReceipt.CCTRI_TxnAuthorizationStamp))
                            k = k & ",CCTRI_TxnAuthorizationStamp"
                            v = v & ",@CCTRI_TxnAuthorizationStamp"
                        End If
                        If pSalesReceipt.CCTRI_ClientTransID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ClientTransID", pSalesReceipt.CCTRI_ClientTransID)
                            k = k & ",CCTRI_ClientTransID"
                            v = v & ",@CCTRI_ClientTransID"
                        End If
                        If pSalesReceipt.Other <> "" Then
                            ' The INSERT has no LSData column, so a new row's LSData gets whatever
                            ' default the table defines. Only the UPDATE branch sets LSData.
                            .Parameters.AddWithValue("@Other", pSalesReceipt.Other)
                            k = k & ",Other"
                            v = v & ",@Other"
                        End If
                        If pSalesReceipt.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", pSalesReceipt.ExternalGUID)
                            k = k & ",ExternalGUID"
                            v = v & ",@ExternalGUID"
                        End If
                        If pSalesReceipt.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", pSalesReceipt.CustomField1)
                            k = k & ",CustomField1"
                            v = v & ",@CustomField1"
                        End If
                        If pSalesReceipt.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", pSalesReceipt.CustomField2)
                            k = k & ",CustomField2"
                            v = v & ",@CustomField2"
                        End If
                        If pSalesReceipt.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", pSalesReceipt.CustomField3)
                            k = k & ",CustomField3"
                            v = v & ",@CustomField3"
                        End If
                        If pSalesReceipt.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", pSalesReceipt.CustomField4)
                            k = k & ",CustomField4"
                            v = v & ",@CustomField4"
                        End If
                        If pSalesReceipt.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", pSalesReceipt.CustomField5)
                            k = k & ",CustomField5"
                            v = v & ",@CustomField5"
                        End If
                        If pSalesReceipt.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", pSalesReceipt.CustomField6)
                            k = k & ",CustomField6"
                            v = v & ",@CustomField6"
                        End If
                        If pSalesReceipt.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", pSalesReceipt.CustomField7)
                            k = k & ",CustomField7"
                            v = v & ",@CustomField7"
                        End If
                        If pSalesReceipt.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", pSalesReceipt.CustomField8)
                            k = k & ",CustomField8"
                            v = v & ",@CustomField8"
                        End If
                        If pSalesReceipt.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", pSalesReceipt.CustomField9)
                            k = k & ",CustomField9"
                            v = v & ",@CustomField9"
                        End If
                        If pSalesReceipt.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", pSalesReceipt.CustomField10)
                            k = k & ",CustomField10"
                            v = v & ",@CustomField10"
                        End If
                        If pSalesReceipt.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", pSalesReceipt.CustomField11)
                            k = k & ",CustomField11"
                            v = v & ",@CustomField11"
                        End If
                        If pSalesReceipt.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", pSalesReceipt.CustomField12)
                            k = k & ",CustomField12"
                            v = v & ",@CustomField12"
                        End If
                        If pSalesReceipt.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", pSalesReceipt.CustomField13)
                            k = k & ",CustomField13"
                            v = v & ",@CustomField13"
                        End If
                        If pSalesReceipt.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", pSalesReceipt.CustomField14)
                            k = k & ",CustomField14"
                            v = v & ",@CustomField14"
                        End If
                        If pSalesReceipt.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", pSalesReceipt.CustomField15)
                            k = k & ",CustomField15"
                            v = v & ",@CustomField15"
                        End If
                        ' UserData is inserted only when non-empty. On update it is likewise
                        ' written only when present.
                        If pSalesReceipt.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", pSalesReceipt.UserData)
                            k = k & ",UserData"
                            v = v & ",@UserData"
                        End If
                        ' k and v are built in lockstep, so the Nth column name matches the Nth
                        ' parameter. Example: with only TxnID and TimeCreated present this gives
                        ' "INSERT INTO salesreceipt ( TxnID,TimeCreated ) VALUES (
                        ' @TxnID,@TimeCreated )".
                        liSql = liSql & k.TrimStart(","c) & " ) VALUES ( " & v.TrimStart(","c) & " )"

                        ' Header writes use the shared connection and are not wrapped in START
                        ' TRANSACTION. Each header statement stands on its own, unlike the line
                        ' and group writes below.
                        .Connection = oConnMySQL
                        .CommandType = CommandType.Text
                        .CommandText = liSql
                    End With
                    ' An exception from the server, such as a constraint or type error, goes to
                    ' the Catch below and leaves gRowsAdded unchanged.
                    commandMySQL.ExecuteNonQuery()
                    commandMySQL.Dispose()
                    ' Counted only after a successful insert.
                    gRowsAdded = gRowsAdded + 1
                End If

            Catch ex As Exception
                ' commandMySQL is a shared field. If ExecuteScalar failed, this disposes the
                ' existence-check command, which never reached its own Dispose.
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                ' liSql holds the SQL text with parameter names, not values, so the log shows
                ' which statement failed without the data. It is empty if the failure came from
                ' the existence check, because liSql is reset before that check.
                glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & pSalesReceipt.TxnID & ". " & liSql & " " & ex.Message, gMyName, False)
                ' The Try sits inside the For Each, so a failed receipt is recorded and the loop
                ' continues with the next one. A receipt that fails here still goes through the
                ' line and group passes below.
                NewError(TableNameQB, "Populating MySQL server db", ex.Message, "", Nothing)
            End Try
        Next

        'SalesReceiptLineRetList
        If gSupportSubTablesPopulate = True Then
            ' Lines and groups are written only when sub-table population is on, and only after
            ' every receipt header has been processed.
            For Each pSalesReceipt In _salesReceiptList
                ' A receipt with no lines gets only the delete, so line rows already stored for
                ' it are removed.
                If pSalesReceipt.salesReceiptLineRetList.Count > 0 Then
                    ' The Try also covers START TRANSACTION, so a failure to start the transaction
                    ' goes to the Catch and its rollback call. In MySQL, START TRANSACTION on a
                    ' connection that already has an open transaction first commits that
                    ' transaction.
                    Try
                        ' Checked per receipt, not per line, so a cancel takes effect only after
                        ' the current receipt's lines are done.
                        If gCancel = True Then
                            ' The cancel check comes before START TRANSACTION, so leaving here
                            ' does not leave an open transaction on the connection.
                            RaiseEvent CancelEvent()
                            ' Exit Sub also skips the whole group pass, so once a cancel is seen
                            ' here, groups are written for no receipt, including those whose lines
                            ' were already committed.
                            Exit Sub
                        End If

                        ' Clears this receipt's existing line rows before inserting, so a rerun
                        ' replaces the lines rather than adding a second copy. It runs before any
                        ' insert, in one transaction with the inserts. If an insert below fails,
                        ' the delete and the lines written before the failure are rolled back.
                        ExecMySQLTxnText("START TRANSACTION")
                        DeleteChildRecordFromDB("salesreceiptlineret", pSalesReceipt.TxnID)

                        RaiseEvent StatusEvent("Sending to database: SalesReceiptLineRet")
                        ' These counters restart for each receipt, so RecordEvent here reports
                        ' 1..total within one receipt rather than across the run.
                        Dim sequence As Int64 = 0
                        Dim total As Int64 = pSalesReceipt.salesReceiptLineRetList.Count

                        ' Lines are inserted in list order. SeqNum, when present, is what stores
                        ' each line's position in the row itself.
                        For Each pSalesReceiptLineRet In pSalesReceipt.salesReceiptLineRetList
                            sequence += 1

                            RaiseEvent RecordEvent(sequence, total)

                            ' Without this reset, a second line's INSERT would start with the
                            ' first line's columns and repeat them in the column list.
                            k = ""
                            v = ""
                            ' Each line gets its own INSERT and command, and liSql keeps the last
                            ' statement for the error log.
                            liSql = "INSERT INTO salesreceiptlineret ( "

                            ' A new command for each line gives every INSERT its own parameter
                            ' set, so one line's values never carry over to the next.
                            commandMySQL = New MySqlCommand

                            With commandMySQL
                                .Parameters.Clear()

                                ' TxnLineID is the only column without a leading comma, so it must
                                ' stay first in both lists.
                                If pSalesReceiptLineRet.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", pSalesReceiptLineRet.TxnLineID)
                                    k = k & "TxnLineID"
                                    v = v & "@TxnLineID"
                                End If
                                If pSalesReceiptLineRet.ItemRef_ListID <> "" Then
                                    ' Item reference values are copied as text. Nothing in this
                                    ' method checks that the item exists in any other table.
                                    .Parameters.AddWithValue("@ItemRef_ListID", pSalesReceiptLineRet.ItemRef_ListID)
                                    k = k & ",ItemRef_ListID"
                                    v = v & ",@ItemRef_ListID"
                                End If
                                If pSalesReceiptLineRet.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", pSalesReceiptLineRet.ItemRef_FullName)
                                    k = k & ",ItemRef_FullName"
                                    v = v & ",@ItemRef_FullName"
                                End If
                                If pSalesReceiptLineRet.Desc <> "" Then
                                    ' The Desc property is stored in a column named Description;
                                    ' DESC is a reserved word in MySQL.
                                    .Parameters.AddWithValue("@Description", pSalesReceiptLineRet.Desc)
                                    k = k & ",Description"
                                    v = v & ",@Description"
                                End If
                                If pSalesReceiptLineRet.Quantity <> "" Then
                                    ' The invariant-culture parse turns "2.5" into 2.5. The number
                                    ' style allows a leading sign, so a negative quantity such as
                                    ' "-1" is stored as -1.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(pSalesReceiptLineRet.Quantity, Globalization.CultureInfo.InvariantCulture))
                                    k = k & ",Quantity"
                                    v = v & ",@Quantity"
                                End If
                                If pSalesReceiptLineRet.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", pSalesReceiptLineRet.UnitOfMeasure)
                                    k = k & ",UnitOfMeasure"
                                    v = v & ",@UnitOfMeasure"
                                End If
                                If pSalesReceiptLineRet.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", pSalesReceiptLineRet.OverrideUOMSetRef_ListID)
                                    k = k & ",OverrideUOMSetRef_ListID"
                                    v = v & ",@OverrideUOMSetRef_ListID"
                                End If
                                If pSalesReceiptLineRet.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", pSalesReceiptLineRet.OverrideUOMSetRef_FullName)
                                    k = k & ",OverrideUOMSetRef_FullName"
                                    v = v & ",@OverrideUOMSetRef_FullName"
                                End If
                                If pSalesReceiptLineRet.Rate <> "" Then
                                    ' Rate and RatePercent are separate columns. Each is written
                                    ' only when the line carries it, so a line can fill one, both
                                    ' or neither.
                                    .Parameters.AddWithValue("@Rate", Convert.ToDecimal(pSalesReceiptLineRet.Rate, Globalization.CultureInfo.InvariantCulture))
                                    k = k & ",Rate"
                                    v = v & ",@Rate"
                                End If
                                If pSalesReceiptLineRet.RatePercent <> "" Then
                                    .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(pSalesReceiptLineRet.RatePercent, Globalization.CultureInfo.InvariantCulture))
                                    k = k & ",RatePercent"
                                    v = v & ",@RatePercent"
                                End If
                                If pSalesReceiptLineRet.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", pSalesReceiptLineRet.ClassRef_ListID)
                                    k = k & ",ClassRef_ListID"
                                    v = v & ",@ClassRef_ListID"
                                End If
                                If pSalesReceiptLineRet.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", pSalesReceiptLineRet.ClassRef_FullName)
                                    k = k & ",ClassRef_FullName"
                                    v = v & ",@ClassRef_FullName"
                                End If
                                If pSalesReceiptLineRet.Amount <> "" Then
                                    ' The line Amount is stored as given. Nothing in this method
                                    ' checks it against Quantity times Rate.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(pSalesReceiptLineRet.Amount, Globalization.CultureInfo.InvariantCulture))
                                    k = k & ",Amount"
                                    v = v & ",@Amount"
                                End If
                                If pSalesReceiptLineRet.TaxAmount <> "" Then
                                    .Parameters.AddWithValue("@TaxAmount", Convert.ToDecimal(pSalesReceiptLineRet.TaxAmount, Globalization.CultureInfo.InvariantCulture))
                                    k = k & ",TaxAmount"
                                    v = v & ",@TaxAmount"
                                End If
                                If pSalesReceiptLineRet.InvSiteRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", pSalesReceiptLineRet.InvSiteRef_ListID)
                                    k = k & ",InvSiteRef_ListID"
                                    v = v & ",@InvSiteRef_ListID"
                                End If
                                If pSalesReceiptLineRet.InvSiteRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", pSalesReceiptLineRet.InvSiteRef_FullName)
                                    k = k & ",InvSiteRef_FullName"
                                    v = v & ",@InvSiteRef_FullName"
                                End If
                                If pSalesReceiptLineRet.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", pSalesReceiptLineRet.InvSiteLocRef_ListID)
                                    k = k & ",InvSiteLocRef_ListID"
                                    v = v & ",@InvSiteLocRef_ListID"
                                End If
                                If pSalesReceiptLineRet.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", pSalesReceiptLineRet.InvSiteLocRef_FullName)
                                    k = k & ",InvSiteLocRef_FullName"
                                    v = v & ",@InvSiteLocRef_FullName"
                                End If
                                If pSalesReceiptLineRet.SerialNumber <> "" Then
                                    .Parameters.AddWithValue("@SerialNumber", pSalesReceiptLineRet.SerialNumber)
                                    k = k & ",SerialNumber"
                                    v = v & ",@SerialNumber"
                                End If
                                If pSalesReceiptLineRet.LotNumber <> "" Then
                                    .Parameters.AddWithValue("@LotNumber", pSalesReceiptLineRet.LotNumber)
                                    k = k & ",LotNumber"
                                    v = v & ",@LotNumber"
                                End If
                                If pSalesReceiptLineRet.ServiceDate <> "" Then
                                    ' A line's ServiceDate uses the current-culture date parse. A
                                    ' line can therefore fail even when the header's dates
                                    ' converted, and that failure rolls back this receipt's line
                                    ' work.
                                    .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(pSalesReceiptLineRet.ServiceDate))
                                    k = k & ",ServiceDate"
                                    v = v & ",@ServiceDate"
                                End If
                                If pSalesReceiptLineRet.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", pSalesReceiptLineRet.SalesTaxCodeRef_ListID)
                                    k = k & ",SalesTaxCodeRef_ListID"
                                    v = v & ",@SalesTaxCodeRef_ListID"
                                End If
                                If pSalesReceiptLineRet.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", pSalesReceiptLineRet.SalesTaxCodeRef_FullName)
                                    k = k & ",SalesTaxCodeRef_FullName"
                                    v = v & ",@SalesTaxCodeRef_FullName"
                                End If
                                If pSalesReceiptLineRet.Other1 <> "" Then
                                    .Parameters.AddWithValue("@Other1", pSalesReceiptLineRet.Other1)
                                    k = k & ",Other1"
                                    v = v & ",@Other1"
                                End If
                                If pSalesReceiptLineRet.Other2 <> "" Then
                                    .Parameters.AddWithValue("@Other2", pSalesReceiptLineRet.Other2)
                                    k = k & ",Other2"
                                    v = v & ",@Other2"
                                End If
                                If pSalesReceiptLineRet.CCTII_CreditCardNumber <> "" Then
                                    ' Card fields on lines follow the header's conversions: Int32
                                    ' for month, year, result code, grouping code and
                                    ' authorization stamp, the current-culture date parse for the
                                    ' authorization time, and plain text for the rest.
                                    .Parameters.AddWithValue("@CCTII_CreditCardNumber", pSalesReceiptLineRet.CCTII_CreditCardNumber)
                                    k = k & ",CCTII_CreditCardNumber"
                                    v = v & ",@CCTII_CreditCardNumber"
                                End If
                                If pSalesReceiptLineRet.CCTII_ExpirationMonth <> "" Then
                                    .Parameters.AddWithValue("@CCTII_ExpirationMonth", Integer.Parse(pSalesReceiptLineRet.CCTII_ExpirationMonth))
                                    k = k & ",CCTII_ExpirationMonth"
                                    v = v & ",@CCTII_ExpirationMonth"
                                End If
                                If pSalesReceiptLineRet.CCTII_ExpirationYear <> "" Then
                                    .Parameters.AddWithValue("@CCTII_ExpirationYear", Integer.Parse(pSalesReceiptLineRet.CCTII_ExpirationYear))
                                    k = k & ",CCTII_ExpirationYear"
                                    v = v & ",@CCTII_ExpirationYear"
                                End If
                                If pSalesReceiptLineRet.CCTII_NameOnCard <> "" Then
                                    .Parameters.AddWithValue("@CCTII_NameOnCard", pSalesReceiptLineRet.CCTII_NameOnCard)
                                    k = k & ",CCTII_NameOnCard"
                                    v = v & ",@CCTII_NameOnCard"
                                End If
                                If pSalesReceiptLineRet.CCTII_CreditCardAddress <> "" Then
                                    .Parameters.AddWithValue("@CCTII_CreditCardAddress", pSalesReceiptLineRet.CCTII_CreditCardAddress)
                                    k = k & ",CCTII_CreditCardAddress"
                                    v = v & ",@CCTII_CreditCardAddress"
                                End If
                                If pSalesReceiptLineRet.CCTII_CreditCardPostalCode <> "" Then
                                    .Parameters.AddWithValue("@CCTII_CreditCardPostalCode", pSalesReceiptLineRet.CCTII_CreditCardPostalCode)
                                    k = k & ",CCTII_CreditCardPostalCode"
                                    v = v & ",@CCTII_CreditCardPostalCode"
                                End If
                                If pSalesReceiptLineRet.CCTII_CommercialCardCode <> "" Then
                                    .Parameters.AddWithValue("@CCTII_CommercialCardCode", pSalesReceiptLineRet.CCTII_CommercialCardCode)
                                    k = k & ",CCTII_CommercialCardCode"
                                    v = v & ",@CCTII_CommercialCardCode"
                                End If
                                If pSalesReceiptLineRet.CCTII_TransactionMode <> "" Then
                                    .Parameters.AddWithValue("@CCTII_TransactionMode", pSalesReceiptLineRet.CCTII_TransactionMode)
                                    k = k & ",CCTII_TransactionMode"
                                    v = v & ",@CCTII_TransactionMode"
                                End If
                                If pSalesReceiptLineRet.CCTII_CreditCardTxnType <> "" Then
                                    .Parameters.AddWithValue("@CCTII_CreditCardTxnType", pSalesReceiptLineRet.CCTII_CreditCardTxnType)
                                    k = k & ",CCTII_CreditCardTxnType"
                                    v = v & ",@CCTII_CreditCardTxnType"
                                End If
                                If pSalesReceiptLineRet.CCTRI_ResultCode <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_ResultCode", Integer.Parse(pSalesReceiptLineRet.CCTRI_ResultCode))
                                    k = k & ",CCTRI_ResultCode"
                                    v = v & ",@CCTRI_ResultCode"
                                End If
                                If pSalesReceiptLineRet.CCTRI_ResultMessage <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_ResultMessage", pSalesReceiptLineRet.CCTRI_ResultMessage)
                                    k = k & ",CCTRI_ResultMessage"
                                    v = v & ",@CCTRI_ResultMessage"
                                End If
                                If pSalesReceiptLineRet.CCTRI_CreditCardTransID <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_CreditCardTransID", pSalesReceiptLineRet.CCTRI_CreditCardTransID)
                                    k = k & ",CCTRI_CreditCardTransID"
                                    v = v & ",@CCTRI_CreditCardTransID"
                                End If
                                If pSalesReceiptLineRet.CCTRI_MerchantAccountNumber <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", pSalesReceiptLineRet.CCTRI_MerchantAccountNumber)
                                    k = k & ",CCTRI_MerchantAccountNumber"
                                    v = v & ",@CCTRI_MerchantAccountNumber"
                                End If
                                If pSalesReceiptLineRet.CCTRI_AuthorizationCode <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_AuthorizationCode", pSalesReceiptLineRet.CCTRI_AuthorizationCode)
                                    k = k & ",CCTRI_AuthorizationCode"
                                    v = v & ",@CCTRI_AuthorizationCode"
                                End If
                                If pSalesReceiptLineRet.CCTRI_AVSStreet <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_AVSStreet", pSalesReceiptLineRet.CCTRI_AVSStreet)
                                    k = k & ",CCTRI_AVSStreet"
                                    v = v & ",@CCTRI_AVSStreet"
                                End If
                                If pSalesReceiptLineRet.CCTRI_AVSZip <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_AVSZip", pSalesReceiptLineRet.CCTRI_AVSZip)
                                    k = k & ",CCTRI_AVSZip"
                                    v = v & ",@CCTRI_AVSZip"
                                End If
                                If pSalesReceiptLineRet.CCTRI_CardSecurityCodeMatch <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", pSalesReceiptLineRet.CCTRI_CardSecurityCodeMatch)
                                    k = k & ",CCTRI_CardSecurityCodeMatch"
                                    v = v & ",@CCTRI_CardSecurityCodeMatch"
                                End If
                                If pSalesReceiptLineRet.CCTRI_ReconBatchID <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_ReconBatchID", pSalesReceiptLineRet.CCTRI_ReconBatchID)
                                    k = k & ",CCTRI_ReconBatchID"
                                    v = v & ",@CCTRI_ReconBatchID"
                                End If
                                If pSalesReceiptLineRet.CCTRI_PaymentGroupingCode <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Integer.Parse(pSalesReceiptLineRet.CCTRI_PaymentGroupingCode))
                                    k = k & ",CCTRI_PaymentGroupingCode"
                                    v = v & ",@CCTRI_PaymentGroupingCode"
                                End If
                                If pSalesReceiptLineRet.CCTRI_PaymentStatus <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_PaymentStatus", pSalesReceiptLineRet.CCTRI_PaymentStatus)
                                    k = k & ",CCTRI_PaymentStatus"
                                    v = v & ",@CCTRI_PaymentStatus"
                                End If
                                If pSalesReceiptLineRet.CCTRI_TxnAuthorizationTime <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(pSalesReceiptLineRet.CCTRI_TxnAuthorizationTime))
                                    k = k & ",CCTRI_TxnAuthorizationTime"
                                    v = v & ",@CCTRI_TxnAuthorizationTime"
                                End If
                                If pSalesReceiptLineRet.CCTRI_TxnAuthorizationStamp <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Integer.Parse(pSalesReceiptLineRet.CCTRI_TxnAuthorizationStamp))
                                    k = k & ",CCTRI_TxnAuthorizationStamp"
                                    v = v & ",@CCTRI_TxnAuthorizationStamp"
                                End If
                                If pSalesReceiptLineRet.CCTRI_ClientTransID <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_ClientTransID", pSalesReceiptLineRet.CCTRI_ClientTransID)
                                    k = k & ",CCTRI_ClientTransID"
                                    v = v & ",@CCTRI_ClientTransID"
                                End If
                                If pSalesReceiptLineRet.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", pSalesReceiptLineRet.CustomField1)
                                    k = k & ",CustomField1"
                                    v = v & ",@CustomField1"
                                End If
                                If pSalesReceiptLineRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", pSalesReceiptLineRet.CustomField2)
                                    k = k & ",CustomField2"
                                    v = v & ",@CustomField2"
                                End If
                                If pSalesReceiptLineRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", pSalesReceiptLineRet.CustomField3)
                                    k = k & ",CustomField3"
                                    v = v & ",@CustomField3"
                                End If
                                If pSalesReceiptLineRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", pSalesReceiptLineRet.CustomField4)
                                    k = k & ",CustomField4"
                                    v = v & ",@CustomField4"
                                End If
                                If pSalesReceiptLineRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", pSalesReceiptLineRet.CustomField5)
                                    k = k & ",CustomField5"
                                    v = v & ",@CustomField5"
                                End If
                                If pSalesReceiptLineRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", pSalesReceiptLineRet.CustomField6)
                                    k = k & ",CustomField6"
                                    v = v & ",@CustomField6"
                                End If
                                If pSalesReceiptLineRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", pSalesReceiptLineRet.CustomField7)
                                    k = k & ",CustomField7"
                                    v = v & ",@CustomField7"
                                End If
                                If pSalesReceiptLineRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", pSalesReceiptLineRet.CustomField8)
                                    k = k & ",CustomField8"
                                    v = v & ",@CustomField8"
                                End If
                                If pSalesReceiptLineRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", pSalesReceiptLineRet.CustomField9)
                                    k = k & ",CustomField9"
                                    v = v & ",@CustomField9"
                                End If
                                If pSalesReceiptLineRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", pSalesReceiptLineRet.CustomField10)
                                    k = k & ",CustomField10"
                                    v = v & ",@CustomField10"
                                End If
                                If pSalesReceiptLineRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", pSalesReceiptLineRet.CustomField11)
                                    k = k & ",CustomField11"
                                    v = v & ",@CustomField11"
                                End If
                                If pSalesReceiptLineRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", pSalesReceiptLineRet.CustomField12)
                                    k = k & ",CustomField12"
                                    v = v & ",@CustomField12"
                                End If
                                If pSalesReceiptLineRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", pSalesReceiptLineRet.CustomField13)
                                    k = k & ",CustomField13"
                                    v = v & ",@CustomField13"
                                End If
                                If pSalesReceiptLineRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", pSalesReceiptLineRet.CustomField14)
                                    k = k & ",CustomField14"
                                    v = v & ",@CustomField14"
                                End If
                                If pSalesReceiptLineRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", pSalesReceiptLineRet.CustomField15)
                                    k = k & ",CustomField15"
                                    v = v & ",@CustomField15"
                                End If
                                If pSalesReceiptLineRet.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY and GroupPARENT_IDKEY are copied from the line
                                    ' object as text. This method does not fill them from the
                                    ' receipt, so links between rows depend on the values already
                                    ' set on the parsed objects.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", pSalesReceiptLineRet.PARENT_IDKEY)
                                    k = k & ",PARENT_IDKEY"
                                    v = v & ",@PARENT_IDKEY"
                                End If
                                If pSalesReceiptLineRet.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", pSalesReceiptLineRet.GroupPARENT_IDKEY)
                                    k = k & ",GroupPARENT_IDKEY"
                                    v = v & ",@GroupPARENT_IDKEY"
                                End If
                                ' -1 marks SeqNum as absent, and then the column is left out. Any
                                ' other value is bound as its string form, and MySQL converts it
                                ' to the column type.
                                If pSalesReceiptLineRet.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", pSalesReceiptLineRet.SeqNum.ToString)
                                    k = k & ",SeqNum"
                                    v = v & ",@SeqNum"
                                End If

                                ' Column and value lists are built in lockstep; each present field
                                ' adds one name to k and one parameter to v.
                                liSql = liSql & k.TrimStart(","c) & " ) VALUES ( " & v.TrimStart(","c) & " )"

                                ' The line INSERT uses the same shared connection that ran START
                                ' TRANSACTION. MySQL transactions belong to a connection, so a
                                ' statement on another connection would fall outside the START
                                ' TRANSACTION and COMMIT pair.
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = liSql
                            End With

                            ' Line inserts do not change gRowsAdded or gRowsUpdated. Only header
                            ' writes are counted.
                            commandMySQL.ExecuteNonQuery()
                            commandMySQL.Dispose()
                        Next
                        ' COMMIT is reached only after every line of this receipt has been
                        ' inserted, so the delete and all of the inserts take effect together.
                        ExecMySQLTxnText("COMMIT")

                    Catch ex As Exception
                        ' Disposes whichever command was created last. When the failure came from
                        ' ExecuteNonQuery, this is the command that never reached its own Dispose.
                        If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                        ' The rollback runs before logging, so the open transaction is closed
                        ' before anything else uses the shared connection.
                        RollbackMySQLTxn()
                        ' One failure ends this receipt's remaining lines, because the Try wraps
                        ' the whole inner loop. Lines inserted before the failure and the earlier
                        ' delete are rolled back, and the outer loop moves on to the next receipt.
                        glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & pSalesReceipt.TxnID & ". " & liSql & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating MySQL server db", ex.Message, "", Nothing)
                    End Try
                Else
                    ' This delete runs with no START TRANSACTION and no Try around it. An
                    ' exception from it is not caught in this method; it ends the line and group
                    ' passes and reaches the caller.
                    DeleteChildRecordFromDB("salesreceiptlineret", pSalesReceipt.TxnID)
                End If
            Next

            'salesReceiptLineGroupRetList
            For Each pSalesReceipt In _salesReceiptList
                ' Group pass, run after every receipt's plain lines are written. As with lines, a
                ' receipt with no groups gets only the delete, which removes its stored group
                ' rows.
                If pSalesReceipt.salesReceiptLineGroupRetList.Count > 0 Then
                    Try
                        ' Checked before START TRANSACTION, as in the line pass. By this point
                        ' lines for every receipt have already been handled, so leaving here skips
                        ' only the groups of this receipt and of the receipts after it.
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' Replaces all group rows for this receipt. Each group's nested lines are
                        ' replaced separately below, inside the group loop. All of it runs in one
                        ' transaction.
                        ExecMySQLTxnText("START TRANSACTION")
                        DeleteChildRecordFromDB("salesreceiptlinegroupret", pSalesReceipt.TxnID)

                        RaiseEvent StatusEvent("Sending to database: SalesReceiptLineGroupRet")
                        Dim sequence As Int64 = 0
                        Dim total As Int64 = pSalesReceipt.salesReceiptLineGroupRetList.Count

                        ' Groups are processed in list order, each followed at once by its own
                        ' nested lines, so the writes go group, its lines, next group, its lines.
                        For Each pSalesReceiptLineGroupRet In pSalesReceipt.salesReceiptLineGroupRetList
                            sequence += 1

                            RaiseEvent RecordEvent(sequence, total)

                            k = ""
                            v = ""
                            ' Each group gets its own INSERT, and liSql keeps the last statement
                            ' for the error log.
                            liSql = "INSERT INTO salesreceiptlinegroupret ( "

                            commandMySQL = New MySqlCommand

                            With commandMySQL
                                .Parameters.Clear()
                                ' TxnLineID leads both lists without a comma, as in the other
                                ' inserts.
                                If pSalesReceiptLineGroupRet.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", pSalesReceiptLineGroupRet.TxnLineID)
                                    k = k & "TxnLineID"
                                    v = v & "@TxnLineID"
                                End If
                                If pSalesReceiptLineGroupRet.ItemGroupRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", pSalesReceiptLineGroupRet.ItemGroupRef_ListID)
                                    k = k & ",ItemGroupRef_ListID"
                                    v = v & ",@ItemGroupRef_ListID"
                                End If
                                If pSalesReceiptLineGroupRet.ItemGroupRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", pSalesReceiptLineGroupRet.ItemGroupRef_FullName)
                                    k = k & ",ItemGroupRef_FullName"
                                    v = v & ",@ItemGroupRef_FullName"
                                End If
                                If pSalesReceiptLineGroupRet.Desc <> "" Then
                                    ' A group's Desc is stored in a Description column, as for
                                    ' lines, so the group and line tables use the same column name
                                    ' for it.
                                    .Parameters.AddWithValue("@Description", pSalesReceiptLineGroupRet.Desc)
                                    k = k & ",Description"
                                    v = v & ",@Description"
                                End If
                                If pSalesReceiptLineGroupRet.Quantity <> "" Then
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(pSalesReceiptLineGroupRet.Quantity, Globalization.CultureInfo.InvariantCulture))
                                    k = k & ",Quantity"
                                    v = v & ",@Quantity"
                                End If
                                If pSalesReceiptLineGroupRet.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", pSalesReceiptLineGroupRet.UnitOfMeasure)
                                    k = k & ",UnitOfMeasure"
                                    v = v & ",@UnitOfMeasure"
                                End If
                                If pSalesReceiptLineGroupRet.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", pSalesReceiptLineGroupRet.OverrideUOMSetRef_ListID)
                                    k = k & ",OverrideUOMSetRef_ListID"
                                    v = v & ",@OverrideUOMSetRef_ListID"
                                End If
                                If pSalesReceiptLineGroupRet.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", pSalesReceiptLineGroupRet.OverrideUOMSetRef_FullName)
                                    k = k & ",OverrideUOMSetRef_FullName"
                                    v = v & ",@OverrideUOMSetRef_FullName"
                                End If
                                If pSalesReceiptLineGroupRet.IsPrintItemsInGroup <> "" Then
                                    ' Converted with Convert.ToBoolean, so "true" or "FALSE" work.
                                    ' An empty value leaves the column out of the INSERT, so the
                                    ' table default applies.
                                    .Parameters.AddWithValue("@IsPrintItemsInGroup", Convert.ToBoolean(pSalesReceiptLineGroupRet.IsPrintItemsInGroup))
                                    k = k & ",IsPrintItemsInGroup"
                                    v = v & ",@IsPrintItemsInGroup"
                                End If
                                If pSalesReceiptLineGroupRet.TotalAmount <> "" Then
                                    ' A group's TotalAmount is stored as given. Nothing here adds
                                    ' up the nested lines to check it.
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(pSalesReceiptLineGroupRet.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                                    k = k & ",TotalAmount"
                                    v = v & ",@TotalAmount"
                                End If
                                If pSalesReceiptLineGroupRet.ServiceDate <> "" Then
                                    .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(pSalesReceiptLineGroupRet.ServiceDate))
                                    k = k & ",ServiceDate"
                                    v = v & ",@ServiceDate"
                                End If
                                If pSalesReceiptLineGroupRet.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", pSalesReceiptLineGroupRet.CustomField1)
                                    k = k & ",CustomField1"
                                    v = v & ",@CustomField1"
                                End If
                                If pSalesReceiptLineGroupRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", pSalesReceiptLineGroupRet.CustomField2)
                                    k = k & ",CustomField2"
                                    v = v & ",@CustomField2"
                                End If
                                If pSalesReceiptLineGroupRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", pSalesReceiptLineGroupRet.CustomField3)
                                    k = k & ",CustomField3"
                                    v = v & ",@CustomField3"
                                End If
                                If pSalesReceiptLineGroupRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", pSalesReceiptLineGroupRet.CustomField4)
                                    k = k & ",CustomField4"
                                    v = v & ",@CustomField4"
                                End If
                                If pSalesReceiptLineGroupRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", pSalesReceiptLineGroupRet.CustomField5)
                                    k = k & ",CustomField5"
                                    v = v & ",@CustomField5"
                                End If
                                If pSalesReceiptLineGroupRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", pSalesReceiptLineGroupRet.CustomField6)
                                    k = k & ",CustomField6"
                                    v = v & ",@CustomField6"
                                End If
                                If pSalesReceiptLineGroupRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", pSalesReceiptLineGroupRet.CustomField7)
                                    k = k & ",CustomField7"
                                    v = v & ",@CustomField7"
                                End If
                                If pSalesReceiptLineGroupRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", pSalesReceiptLineGroupRet.CustomField8)
                                    k = k & ",CustomField8"
                                    v = v & ",@CustomField8"
                                End If
                                If pSalesReceiptLineGroupRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", pSalesReceiptLineGroupRet.CustomField9)
                                    k = k & ",CustomField9"
                                    v = v & ",@CustomField9"
                                End If
                                If pSalesReceiptLineGroupRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", pSalesReceiptLineGroupRet.CustomField10)
                                    k = k & ",CustomField10"
                                    v = v & ",@CustomField10"
                                End If
                                If pSalesReceiptLineGroupRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", pSalesReceiptLineGroupRet.CustomField11)
                                    k = k & ",CustomField11"
                                    v = v & ",@CustomField11"
                                End If
                                If pSalesReceiptLineGroupRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", pSalesReceiptLineGroupRet.CustomField12)
                                    k = k & ",CustomField12"
                                    v = v & ",@CustomField12"
                                End If
                                If pSalesReceiptLineGroupRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", pSalesReceiptLineGroupRet.CustomField13)
                                    k = k & ",CustomField13"
                                    v = v & ",@CustomField13"
                                End If
                                If pSalesReceiptLineGroupRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", pSalesReceiptLineGroupRet.CustomField14)
                                    k = k & ",CustomField14"
                                    v = v & ",@CustomField14"
                                End If
                                If pSalesReceiptLineGroupRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", pSalesReceiptLineGroupRet.CustomField15)
                                    k = k & ",CustomField15"
                                    v = v & ",@CustomField15"
                                End If
                                If pSalesReceiptLineGroupRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", pSalesReceiptLineGroupRet.PARENT_IDKEY)
                                    k = k & ",PARENT_IDKEY"
                                    v = v & ",@PARENT_IDKEY"
                                End If
                                If pSalesReceiptLineGroupRet.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", pSalesReceiptLineGroupRet.GroupPARENT_IDKEY)
                                    k = k & ",GroupPARENT_IDKEY"
                                    v = v & ",@GroupPARENT_IDKEY"
                                End If
                                ' Same rule as for plain lines: -1 means no SeqNum, and any other
                                ' value is sent as text.
                                If pSalesReceiptLineGroupRet.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", pSalesReceiptLineGroupRet.SeqNum.ToString)
                                    k = k & ",SeqNum"
                                    v = v & ",@SeqNum"
                                End If
                                ' Example: a group with only TxnLineID and ItemGroupRef_ListID
                                ' gives "INSERT INTO salesreceiptlinegroupret (
                                ' TxnLineID,ItemGroupRef_ListID ) VALUES (
                                ' @TxnLineID,@ItemGroupRef_ListID )".
                                liSql = liSql & k.TrimStart(","c) & " ) VALUES ( " & v.TrimStart(","c) & " )"

                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = liSql
                            End With

                            ' The group row is written before its nested lines.
                            commandMySQL.ExecuteNonQuery()
                            ' Disposed here because the field is reassigned for each nested line
                            ' just below.
                            commandMySQL.Dispose()

                            'salesReceiptLineRetList

                            DeleteChildRecordFromDB("salesreceiptlineret", pSalesReceiptLineGroupRet.TxnLineID)

                            ' The delete just above passes the group's TxnLineID, not the
                            ' receipt's TxnID, so it clears only the line rows tied to this group
                            ' before the group's own lines are inserted. These nested lines raise
                            ' no RecordEvent, so progress during this pass counts groups only.
                            For Each pSalesReceiptLineRet In pSalesReceiptLineGroupRet.salesReceiptLineRetList

                                ' These are the same k and v used by the group INSERT, which has
                                ' already run by this point, so clearing them cannot affect the
                                ' group row.
                                k = ""
                                v = ""
                                liSql = "INSERT INTO salesreceiptlineret ( "

                                commandMySQL = New MySqlCommand

                                With commandMySQL
                                    .Parameters.Clear()

                                    ' Nested lines use the same column rules as top-level lines,
                                    ' including Desc stored as Description and the -1 SeqNum rule.
                                    If pSalesReceiptLineRet.TxnLineID <> "" Then
                                        .Parameters.AddWithValue("@TxnLineID", pSalesReceiptLineRet.TxnLineID)
                                        k = k & "TxnLineID"
                                        v = v & "@TxnLineID"
                                    End If
                                    If pSalesReceiptLineRet.ItemRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_ListID", pSalesReceiptLineRet.ItemRef_ListID)
                                        k = k & ",ItemRef_ListID"
                                        v = v & ",@ItemRef_ListID"
                                    End If
                                    If pSalesReceiptLineRet.ItemRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", pSalesReceiptLineRet.ItemRef_FullName)
                                        k = k & ",ItemRef_FullName"
                                        v = v & ",@ItemRef_FullName"
                                    End If
                                    If pSalesReceiptLineRet.Desc <> "" Then
                                        .Parameters.AddWithValue("@Description", pSalesReceiptLineRet.Desc)
                                        k = k & ",Description"
                                        v = v & ",@Description"
                                    End If
                                    If pSalesReceiptLineRet.Quantity <> "" Then
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(pSalesReceiptLineRet.Quantity, Globalization.CultureInfo.InvariantCulture))
                                        k = k & ",Quantity"
                                        v = v & ",@Quantity"
                                    End If
                                    If pSalesReceiptLineRet.UnitOfMeasure <> "" Then
                                        .Parameters.AddWithValue("@UnitOfMeasure", pSalesReceiptLineRet.UnitOfMeasure)
                                        k = k & ",UnitOfMeasure"
                                        v = v & ",@UnitOfMeasure"
                                    End If
                                    If pSalesReceiptLineRet.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", pSalesReceiptLineRet.OverrideUOMSetRef_ListID)
                                        k = k & ",OverrideUOMSetRef_ListID"
                                        v = v & ",@OverrideUOMSetRef_ListID"
                                    End If
                                    If pSalesReceiptLineRet.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", pSalesReceiptLineRet.OverrideUOMSetRef_FullName)
                                        k = k & ",OverrideUOMSetRef_FullName"
                                        v = v & ",@OverrideUOMSetRef_FullName"
                                    End If
                                    If pSalesReceiptLineRet.Rate <> "" Then
                                        .Parameters.AddWithValue("@Rate", Convert.ToDecimal(pSalesReceiptLineRet.Rate, Globalization.CultureInfo.InvariantCulture))
                                        k = k & ",Rate"
                                        v = v & ",@Rate"
                                    End If
                                    If pSalesReceiptLineRet.RatePercent <> "" Then
                                        .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(pSalesReceiptLineRet.RatePercent, Globalization.CultureInfo.InvariantCulture))
                                        k = k & ",RatePercent"
                                        v = v & ",@RatePercent"
                                    End If
                                    If pSalesReceiptLineRet.ClassRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", pSalesReceiptLineRet.ClassRef_ListID)
                                        k = k & ",ClassRef_ListID"
                                        v = v & ",@ClassRef_ListID"
                                    End If
                                    If pSalesReceiptLineRet.ClassRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", pSalesReceiptLineRet.ClassRef_FullName)
                                        k = k & ",ClassRef_FullName"
                                        v = v & ",@ClassRef_FullName"
                                    End If
                                    If pSalesReceiptLineRet.Amount <> "" Then
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(pSalesReceiptLineRet.Amount, Globalization.CultureInfo.InvariantCulture))
                                        k = k & ",Amount"
                                        v = v & ",@Amount"
                                    End If
                                    If pSalesReceiptLineRet.TaxAmount <> "" Then
                                        .Parameters.AddWithValue("@TaxAmount", Convert.ToDecimal(pSalesReceiptLineRet.TaxAmount, Globalization.CultureInfo.InvariantCulture))
                                        k = k & ",TaxAmount"
                                        v = v & ",@TaxAmount"
                                    End If
                                    If pSalesReceiptLineRet.InvSiteRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_ListID", pSalesReceiptLineRet.InvSiteRef_ListID)
                                        k = k & ",InvSiteRef_ListID"
                                        v = v & ",@InvSiteRef_ListID"
                                    End If
                                    If pSalesReceiptLineRet.InvSiteRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_FullName", pSalesReceiptLineRet.InvSiteRef_FullName)
                                        k = k & ",InvSiteRef_FullName"
                                        v = v & ",@InvSiteRef_FullName"
                                    End If
                                    If pSalesReceiptLineRet.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", pSalesReceiptLineRet.InvSiteLocRef_ListID)
                                        k = k & ",InvSiteLocRef_ListID"
                                        v = v & ",@InvSiteLocRef_ListID"
                                    End If
                                    If pSalesReceiptLineRet.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", pSalesReceiptLineRet.InvSiteLocRef_FullName)
                                        k = k & ",InvSiteLocRef_FullName"
                                        v = v & ",@InvSiteLocRef_FullName"
                                    End If
                                    If pSalesReceiptLineRet.SerialNumber <> "" Then
                                        .Parameters.AddWithValue("@SerialNumber", pSalesReceiptLineRet.SerialNumber)
                                        k = k & ",SerialNumber"
                                        v = v & ",@SerialNumber"
                                    End If
                                    If pSalesReceiptLineRet.LotNumber <> "" Then
                                        .Parameters.AddWithValue("@LotNumber", pSalesReceiptLineRet.LotNumber)
                                        k = k & ",LotNumber"
                                        v = v & ",@LotNumber"
                                    End If
                                    If pSalesReceiptLineRet.ServiceDate <> "" Then
                                        .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(pSalesReceiptLineRet.ServiceDate))
                                        k = k & ",ServiceDate"
                                        v = v & ",@ServiceDate"
                                    End If
                                    If pSalesReceiptLineRet.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", pSalesReceiptLineRet.SalesTaxCodeRef_ListID)
                                        k = k & ",SalesTaxCodeRef_ListID"
                                        v = v & ",@SalesTaxCodeRef_ListID"
                                    End If
                                    If pSalesReceiptLineRet.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", pSalesReceiptLineRet.SalesTaxCodeRef_FullName)
                                        k = k & ",SalesTaxCodeRef_FullName"
                                        v = v & ",@SalesTaxCodeRef_FullName"
                                    End If
                                    If pSalesReceiptLineRet.Other1 <> "" Then
                                        .Parameters.AddWithValue("@Other1", pSalesReceiptLineRet.Other1)
                                        k = k & ",Other1"
                                        v = v & ",@Other1"
                                    End If
                                    If pSalesReceiptLineRet.Other2 <> "" Then
                                        .Parameters.AddWithValue("@Other2", pSalesReceiptLineRet.Other2)
                                        k = k & ",Other2"
                                        v = v & ",@Other2"
                                    End If
                                    If pSalesReceiptLineRet.CCTII_CreditCardNumber <> "" Then
                                        .Parameters.AddWithValue("@CCTII_CreditCardNumber", pSalesReceiptLineRet.CCTII_CreditCardNumber)
                                        k = k & ",CCTII_CreditCardNumber"
                                        v = v & ",@CCTII_CreditCardNumber"
                                    End If
                                    If pSalesReceiptLineRet.CCTII_ExpirationMonth <> "" Then
                                        .Parameters.AddWithValue("@CCTII_ExpirationMonth", Integer.Parse(pSalesReceiptLineRet.CCTII_ExpirationMonth))
                                        k = k & ",CCTII_ExpirationMonth"
                                        v = v & ",@CCTII_ExpirationMonth"
                                    End If
                                    If pSalesReceiptLineRet.CCTII_ExpirationYear <> "" Then
                                        .Parameters.AddWithValue("@CCTII_ExpirationYear", Integer.Parse(pSalesReceiptLineRet.CCTII_ExpirationYear))
                                        k = k & ",CCTII_ExpirationYear"
                                        v = v & ",@CCTII_ExpirationYear"
                                    End If
                                    If pSalesReceiptLineRet.CCTII_NameOnCard <> "" Then
                                        .Parameters.AddWithValue("@CCTII_NameOnCard", pSalesReceiptLineRet.CCTII_NameOnCard)
                                        k = k & ",CCTII_NameOnCard"
                                        v = v & ",@CCTII_NameOnCard"
                                    End If
                                    If pSalesReceiptLineRet.CCTII_CreditCardAddress <> "" Then
                                        .Parameters.AddWithValue("@CCTII_CreditCardAddress", pSalesReceiptLineRet.CCTII_CreditCardAddress)
                                        k = k & ",CCTII_CreditCardAddress"
                                        v = v & ",@CCTII_CreditCardAddress"
                                    End If
                                    If pSalesReceiptLineRet.CCTII_CreditCardPostalCode <> "" Then
                                        .Parameters.AddWithValue("@CCTII_CreditCardPostalCode", pSalesReceiptLineRet.CCTII_CreditCardPostalCode)
                                        k = k & ",CCTII_CreditCardPostalCode"
                                        v = v & ",@CCTII_CreditCardPostalCode"
                                    End If
                                    If pSalesReceiptLineRet.CCTII_CommercialCardCode <> "" Then
                                        .Parameters.AddWithValue("@CCTII_CommercialCardCode", pSalesReceiptLineRet.CCTII_CommercialCardCode)
                                        k = k & ",CCTII_CommercialCardCode"
                                        v = v & ",@CCTII_CommercialCardCode"
                                    End If
                                    If pSalesReceiptLineRet.CCTII_TransactionMode <> "" Then
                                        .Parameters.AddWithValue("@CCTII_TransactionMode", pSalesReceiptLineRet.CCTII_TransactionMode)
                                        k = k & ",CCTII_TransactionMode"
                                        v = v & ",@CCTII_TransactionMode"
                                    End If
                                    If pSalesReceiptLineRet.CCTII_CreditCardTxnType <> "" Then
                                        .Parameters.AddWithValue("@CCTII_CreditCardTxnType", pSalesReceiptLineRet.CCTII_CreditCardTxnType)
                                        k = k & ",CCTII_CreditCardTxnType"
                                        v = v & ",@CCTII_CreditCardTxnType"
                                    End If
                                    If pSalesReceiptLineRet.CCTRI_ResultCode <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_ResultCode", Integer.Parse(pSalesReceiptLineRet.CCTRI_ResultCode))
                                        k = k & ",CCTRI_ResultCode"
                                        v = v & ",@CCTRI_ResultCode"
                                    End If
                                    If pSalesReceiptLineRet.CCTRI_ResultMessage <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_ResultMessage", pSalesReceiptLineRet.CCTRI_ResultMessage)
                                        k = k & ",CCTRI_ResultMessage"
                                        v = v & ",@CCTRI_ResultMessage"
                                    End If
                                    If pSalesReceiptLineRet.CCTRI_CreditCardTransID <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_CreditCardTransID", pSalesReceiptLineRet.CCTRI_CreditCardTransID)
                                        k = k & ",CCTRI_CreditCardTransID"
                                        v = v & ",@CCTRI_CreditCardTransID"
                                    End If
                                    If pSalesReceiptLineRet.CCTRI_MerchantAccountNumber <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", pSalesReceiptLineRet.CCTRI_MerchantAccountNumber)
                                        k = k & ",CCTRI_MerchantAccountNumber"
                                        v = v & ",@CCTRI_MerchantAccountNumber"
                                    End If
                                    If pSalesReceiptLineRet.CCTRI_AuthorizationCode <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_AuthorizationCode", pSalesReceiptLineRet.CCTRI_AuthorizationCode)
                                        k = k & ",CCTRI_AuthorizationCode"
                                        v = v & ",@CCTRI_AuthorizationCode"
                                    End If
                                    If pSalesReceiptLineRet.CCTRI_AVSStreet <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_AVSStreet", pSalesReceiptLineRet.CCTRI_AVSStreet)
                                        k = k & ",CCTRI_AVSStreet"
                                        v = v & ",@CCTRI_AVSStreet"
                                    End If
                                    If pSalesReceiptLineRet.CCTRI_AVSZip <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_AVSZip", pSalesReceiptLineRet.CCTRI_AVSZip)
                                        k = k & ",CCTRI_AVSZip"
                                        v = v & ",@CCTRI_AVSZip"
                                    End If
                                    If pSalesReceiptLineRet.CCTRI_CardSecurityCodeMatch <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", pSalesReceiptLineRet.CCTRI_CardSecurityCodeMatch)
                                        k = k & ",CCTRI_CardSecurityCodeMatch"
                                        v = v & ",@CCTRI_CardSecurityCodeMatch"
                                    End If
                                    If pSalesReceiptLineRet.CCTRI_ReconBatchID <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_ReconBatchID", pSalesReceiptLineRet.CCTRI_ReconBatchID)
                                        k = k & ",CCTRI_ReconBatchID"
                                        v = v & ",@CCTRI_ReconBatchID"
                                    End If
                                    If pSalesReceiptLineRet.CCTRI_PaymentGroupingCode <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Integer.Parse(pSalesReceiptLineRet.CCTRI_PaymentGroupingCode))
                                        k = k & ",CCTRI_PaymentGroupingCode"
                                        v = v & ",@CCTRI_PaymentGroupingCode"
                                    End If
                                    If pSalesReceiptLineRet.CCTRI_PaymentStatus <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_PaymentStatus", pSalesReceiptLineRet.CCTRI_PaymentStatus)
                                        k = k & ",CCTRI_PaymentStatus"
                                        v = v & ",@CCTRI_PaymentStatus"
                                    End If
                                    If pSalesReceiptLineRet.CCTRI_TxnAuthorizationTime <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(pSalesReceiptLineRet.CCTRI_TxnAuthorizationTime))
                                        k = k & ",CCTRI_TxnAuthorizationTime"
                                        v = v & ",@CCTRI_TxnAuthorizationTime"
                                    End If
                                    If pSalesReceiptLineRet.CCTRI_TxnAuthorizationStamp <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Integer.Parse(pSalesReceiptLineRet.CCTRI_TxnAuthorizationStamp))
                                        k = k & ",CCTRI_TxnAuthorizationStamp"
                                        v = v & ",@CCTRI_TxnAuthorizationStamp"
                                    End If
                                    If pSalesReceiptLineRet.CCTRI_ClientTransID <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_ClientTransID", pSalesReceiptLineRet.CCTRI_ClientTransID)
                                        k = k & ",CCTRI_ClientTransID"
                                        v = v & ",@CCTRI_ClientTransID"
                                    End If
                                    If pSalesReceiptLineRet.CustomField1 <> "" Then
                                        .Parameters.AddWithValue("@CustomField1", pSalesReceiptLineRet.CustomField1)
                                        k = k & ",CustomField1"
                                        v = v & ",@CustomField1"
                                    End If
                                    If pSalesReceiptLineRet.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@CustomField2", pSalesReceiptLineRet.CustomField2)
                                        k = k & ",CustomField2"
                                        v = v & ",@CustomField2"
                                    End If
                                    If pSalesReceiptLineRet.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@CustomField3", pSalesReceiptLineRet.CustomField3)
                                        k = k & ",CustomField3"
                                        v = v & ",@CustomField3"
                                    End If
                                    If pSalesReceiptLineRet.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@CustomField4", pSalesReceiptLineRet.CustomField4)
                                        k = k & ",CustomField4"
                                        v = v & ",@CustomField4"
                                    End If
                                    If pSalesReceiptLineRet.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@CustomField5", pSalesReceiptLineRet.CustomField5)
                                        k = k & ",CustomField5"
                                        v = v & ",@CustomField5"
                                    End If
                                    If pSalesReceiptLineRet.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@CustomField6", pSalesReceiptLineRet.CustomField6)
                                        k = k & ",CustomField6"
                                        v = v & ",@CustomField6"
                                    End If
                                    If pSalesReceiptLineRet.CustomField7 <> "" Then
                                        .Parameters.AddWithValue("@CustomField7", pSalesReceiptLineRet.CustomField7)
                                        k = k & ",CustomField7"
                                        v = v & ",@CustomField7"
                                    End If
                                    If pSalesReceiptLineRet.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@CustomField8", pSalesReceiptLineRet.CustomField8)
                                        k = k & ",CustomField8"
                                        v = v & ",@CustomField8"
                                    End If
                                    If pSalesReceiptLineRet.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@CustomField9", pSalesReceiptLineRet.CustomField9)
                                        k = k & ",CustomField9"
                                        v = v & ",@CustomField9"
                                    End If
                                    If pSalesReceiptLineRet.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@CustomField10", pSalesReceiptLineRet.CustomField10)
                                        k = k & ",CustomField10"
                                        v = v & ",@CustomField10"
                                    End If
                                    If pSalesReceiptLineRet.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@CustomField11", pSalesReceiptLineRet.CustomField11)
                                        k = k & ",CustomField11"
                                        v = v & ",@CustomField11"
                                    End If
                                    If pSalesReceiptLineRet.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@CustomField12", pSalesReceiptLineRet.CustomField12)
                                        k = k & ",CustomField12"
                                        v = v & ",@CustomField12"
                                    End If
                                    If pSalesReceiptLineRet.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@CustomField13", pSalesReceiptLineRet.CustomField13)
                                        k = k & ",CustomField13"
                                        v = v & ",@CustomField13"
                                    End If
                                    If pSalesReceiptLineRet.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@CustomField14", pSalesReceiptLineRet.CustomField14)
                                        k = k & ",CustomField14"
                                        v = v & ",@CustomField14"
                                    End If
                                    If pSalesReceiptLineRet.CustomField15 <> "" Then
                                        .Parameters.AddWithValue("@CustomField15", pSalesReceiptLineRet.CustomField15)
                                        k = k & ",CustomField15"
                                        v = v & ",@CustomField15"
                                    End If
                                    If pSalesReceiptLineRet.PARENT_IDKEY <> "" Then
                                        ' Nested lines keep the PARENT_IDKEY and GroupPARENT_IDKEY
                                        ' values already set on the parsed objects. This loop does
                                        ' not copy them from the enclosing group.
                                        .Parameters.AddWithValue("@PARENT_IDKEY", pSalesReceiptLineRet.PARENT_IDKEY)
                                        k = k & ",PARENT_IDKEY"
                                        v = v & ",@PARENT_IDKEY"
                                    End If
                                    If pSalesReceiptLineRet.GroupPARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", pSalesReceiptLineRet.GroupPARENT_IDKEY)
                                        k = k & ",GroupPARENT_IDKEY"
                                        v = v & ",@GroupPARENT_IDKEY"
                                    End If
                                    ' Same -1 rule for nested lines.
                                    If pSalesReceiptLineRet.SeqNum <> -1 Then
                                        .Parameters.AddWithValue("@SeqNum", pSalesReceiptLineRet.SeqNum.ToString)
                                        k = k & ",SeqNum"
                                        v = v & ",@SeqNum"
                                    End If
                                    ' One INSERT per nested line. If this throws, the remaining
                                    ' nested lines and the remaining groups of this receipt are
                                    ' skipped.
                                    liSql = liSql & k.TrimStart(","c) & " ) VALUES ( " & v.TrimStart(","c) & " )"

                                    .Connection = oConnMySQL
                                    .CommandType = CommandType.Text
                                    .CommandText = liSql
                                End With

                                ' Nested line inserts run in the same transaction as the group
                                ' rows, so they are committed or rolled back together with every
                                ' group of this receipt.
                                commandMySQL.ExecuteNonQuery()
                                commandMySQL.Dispose()
                            Next
                        Next
                        ' One COMMIT per receipt covers the group delete, every group row, every
                        ' nested-line delete and every nested line.
                        ExecMySQLTxnText("COMMIT")

                    Catch ex As Exception
                        If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                        ' Rolled back before logging, as in the line pass, so the shared
                        ' connection has no open transaction when the next receipt starts.
                        RollbackMySQLTxn()
                        ' A failure in a group or in one of its nested lines ends all remaining
                        ' groups for this receipt. The deletes and the rows already written for
                        ' them are rolled back.
                        glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & pSalesReceipt.TxnID & ". " & liSql & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating MySQL server db", ex.Message, "", Nothing)
                    End Try
                Else
                    ' As in the line pass, this delete has no Try or transaction around it. It
                    ' removes only group rows; nested line rows are deleted only by group
                    ' TxnLineID, inside the branch above.
                    DeleteChildRecordFromDB("salesreceiptlinegroupret", pSalesReceipt.TxnID)
                End If
            Next
        End If
    End Sub

#End Region

End Class
