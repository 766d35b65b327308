Imports System.Data.OleDb

Partial Public Class SalesReceipts
    ''' <summary>
    ''' Writes each receipt in the list to the salesreceipt table. When sub-table population is on,
    ''' it then writes the receipt's line rows and line-group rows. All parent rows are handled in a
    ''' first pass, and the two child tables follow in later passes over the same list, so no line
    ''' row is written until every receipt has been tried. A failure on one receipt is logged,
    ''' reported through NewError, and the loop moves on to the next receipt. Nothing runs inside a
    ''' transaction, so rows written before a failure or a cancel stay in the database. An empty
    ''' list writes nothing and raises no events.
    ''' </summary>
    Private Sub AccessPopulate(ByVal _salesReceiptList As List(Of SalesReceipt))
        ' These strings are shared by every pass. The catch blocks log myInsertQuery, so at the
        ' moment of an exception it holds the text of the statement that was being built or run.
        Dim mySelectQuery As String = ""
        Dim myInsertQuery As String = ""
        ' myColumn collects the column names of an INSERT as a comma-led list. Every block except
        ' the first appends ",Name", and TrimStart later strips a leading comma when the first
        ' block was skipped.
        Dim myColumn As String = ""
        ' myParameter is built in step with myColumn, one placeholder per column in the same
        ' position. For example, columns "TxnID,RefNumber" pair with "@TxnID,@RefNumber".
        Dim myParameter As String = ""
        ' Declared as Object because ExecuteScalar returns Object. The "> 0" test below is a
        ' late-bound comparison on that value.
        Dim vNumRows As Object = 0

        ' First pass: one update or insert per receipt. Each receipt has its own Try, so one bad
        ' receipt does not stop the others.
        For Each ml As SalesReceipt In _salesReceiptList
            ' commandAccess and oConnAccess are not declared in this method; they are shared
            ' members reused by every pass. That is why the catch can dispose whichever command
            ' was created last, whether for the count, the update or the insert.
            Try
                ' Cancel is checked once per receipt, before any write for it. Exit Sub also skips
                ' both child passes, so in this call no receipt gets line rows written, including
                ' those whose parent row was already saved.
                If gCancel = True Then
                    ' CancelEvent is raised before leaving so the caller learns of the stop.
                    ' gRecordSent, gRowsAdded and gRowsUpdated are left as they stood after the
                    ' previous receipt.
                    RaiseEvent CancelEvent()
                    ' Exit Sub inside a Try leaves without entering the catch, so a cancel writes
                    ' nothing to the log and raises no NewError.
                    Exit Sub
                End If
                ' Counted before the write, so gRecordSent counts attempts, failed ones included.
                ' This method only reads gtotalRecord, never changes it.
                gRecordSent = gRecordSent + 1
                ' Cleared here so that if the count query fails, the log line carries an empty
                ' query rather than the SQL left over from the previous receipt.
                myInsertQuery = ""
                ' The status text is the same for every receipt; only RecordEvent tells the
                ' receipts apart.
                RaiseEvent StatusEvent("Sending to database: SalesReceipt")
                ' RecordEvent reports the running global count against the total. If gRecordSent
                ' was 4 on entry, the first receipt here reports 5 against gtotalRecord.
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' The existence check runs only when one of these settings holds. "Or" evaluates
                ' both sides. The vNumRows value then decides between update and insert below.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    'check if data exist
                    mySelectQuery = "SELECT COUNT(*) FROM salesreceipt WHERE TxnID = @TxnID"

                    ' OLE DB binds parameters by position, not by name. The single placeholder
                    ' here takes the single parameter added on the next line, and the "@TxnID"
                    ' name is only a label.
                    commandAccess = New OleDbCommand(mySelectQuery, oConnAccess)
                    ' AddWithValue takes its parameter type from the .NET value, so a String TxnID
                    ' is bound as text and compared as text with the TxnID column.
                    commandAccess.Parameters.AddWithValue("@TxnID", ml.TxnID)
                    ' COUNT(*) returns zero when no row has this TxnID, which sends the receipt to
                    ' the insert branch. If several rows share the TxnID, the count is above one,
                    ' the update branch runs, and its WHERE changes all of them.
                    vNumRows = commandAccess.ExecuteScalar
                    ' Disposing the command releases only the command. oConnAccess stays open and
                    ' is used again by the update or insert that follows.
                    commandAccess.Dispose()
                End If
                ' Any count above zero takes the update path. Zero takes the insert path.
                If vNumRows > 0 Then 'Update
                    ' The SET list is built one field at a time. Only fields with non-empty text
                    ' become SET items, so an empty string from the source leaves the stored
                    ' column as it was instead of clearing it.
                    myInsertQuery = "UPDATE salesreceipt Set "
                    ' A new command is used so the @TxnID parameter added for the count query does
                    ' not carry over. Because binding is positional, a leftover parameter would
                    ' shift every value one place.
                    commandAccess = New OleDbCommand()
                    ' Everything inside this With targets the new command, so the parameter list
                    ' and the SQL text built below belong to the same object.
                    With commandAccess
                        ' On a fresh command this empties nothing. The parameter list is already
                        ' empty at this point.
                        .Parameters.Clear()
                        ' TimeCreated is the only SET item written without a leading comma, so it
                        ' has to stay first. Every block below must also add its parameter in the
                        ' same place its placeholder appears in the text. With positional binding,
                        ' moving one AddWithValue without moving its placeholder would write
                        ' values into the wrong columns.
                        If ml.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture. Text it cannot
                            ' read throws FormatException; the catch below logs it and this
                            ' receipt is skipped. A string carrying a UTC offset is converted to
                            ' local time before it is stored.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(ml.TimeCreated))
                            ' When TimeCreated is empty this is skipped, and the first item
                            ' written starts with a comma, for example "UPDATE salesreceipt Set
                            ' ,TimeModified=@TimeModified". The Replace after LSData removes that
                            ' comma.
                            myInsertQuery &= "TimeCreated=@TimeCreated"
                        End If
                        If ml.TimeModified <> "" Then
                            ' Same parsing rules as TimeCreated: current culture, FormatException
                            ' on unreadable text, offsets turned into local time.
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(ml.TimeModified))
                            myInsertQuery &= ",TimeModified=@TimeModified"
                        End If
                        If ml.EditSequence <> "" Then
                            ' Stored as text without conversion, so any value passes through
                            ' unchanged.
                            .Parameters.AddWithValue("@EditSequence", ml.EditSequence)
                            myInsertQuery &= ",EditSequence=@EditSequence"
                        End If
                        ' Int32.Parse also accepts surrounding spaces, so " 42 " gives 42. A group
                        ' separator, as in "1,000", throws.
                        If ml.TxnNumber <> "" Then
                            ' Int32.Parse accepts only an optional sign and digits under the
                            ' current culture. "12.0" throws FormatException, and anything above
                            ' 2147483647 throws OverflowException. Either one sends this receipt
                            ' to the catch.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(ml.TxnNumber))
                            myInsertQuery &= ",TxnNumber=@TxnNumber"
                        End If
                        ' The ListID and FullName of each reference are separate SET items. A
                        ' source that fills only CustomerRef_FullName updates the name and keeps
                        ' whatever CustomerRef_ListID was stored before.
                        If ml.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", ml.CustomerRef_ListID)
                            myInsertQuery &= ",CustomerRef_ListID=@CustomerRef_ListID"
                        End If
                        If ml.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", ml.CustomerRef_FullName)
                            myInsertQuery &= ",CustomerRef_FullName=@CustomerRef_FullName"
                        End If
                        ' ClassRef follows the same rule: each half of the pair is updated on its
                        ' own, so one half can change while the other keeps an older value.
                        If ml.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", ml.ClassRef_ListID)
                            myInsertQuery &= ",ClassRef_ListID=@ClassRef_ListID"
                        End If
                        If ml.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", ml.ClassRef_FullName)
                            myInsertQuery &= ",ClassRef_FullName=@ClassRef_FullName"
                        End If
                        ' TemplateRef is another independent pair. An empty ListID with a filled
                        ' FullName changes only the FullName column.
                        If ml.TemplateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", ml.TemplateRef_ListID)
                            myInsertQuery &= ",TemplateRef_ListID=@TemplateRef_ListID"
                        End If
                        If ml.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", ml.TemplateRef_FullName)
                            myInsertQuery &= ",TemplateRef_FullName=@TemplateRef_FullName"
                        End If
                        If ml.TxnDate <> "" Then
                            ' TxnDate is parsed the same way as the timestamps. A value that holds
                            ' only a date comes out as midnight local time.
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(ml.TxnDate))
                            myInsertQuery &= ",TxnDate=@TxnDate"
                        End If
                        ' RefNumber is bound as text, so leading zeros and letters survive:
                        ' "00123" is stored as "00123", not as 123.
                        If ml.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", ml.RefNumber)
                            myInsertQuery &= ",RefNumber=@RefNumber"
                        End If
                        ' The address blocks from here through ShipAddress_Note all pass text
                        ' through unchanged. Each one adds its parameter directly before appending
                        ' its placeholder, which keeps the positional order intact.
                        If ml.BillAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr1", ml.BillAddress_Addr1)
                            myInsertQuery &= ",BillAddress_Addr1=@BillAddress_Addr1"
                        End If
                        If ml.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", ml.BillAddress_Addr2)
                            myInsertQuery &= ",BillAddress_Addr2=@BillAddress_Addr2"
                        End If
                        If ml.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", ml.BillAddress_Addr3)
                            myInsertQuery &= ",BillAddress_Addr3=@BillAddress_Addr3"
                        End If
                        If ml.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", ml.BillAddress_Addr4)
                            myInsertQuery &= ",BillAddress_Addr4=@BillAddress_Addr4"
                        End If
                        If ml.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", ml.BillAddress_Addr5)
                            myInsertQuery &= ",BillAddress_Addr5=@BillAddress_Addr5"
                        End If
                        If ml.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", ml.BillAddress_City)
                            myInsertQuery &= ",BillAddress_City=@BillAddress_City"
                        End If
                        If ml.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", ml.BillAddress_State)
                            myInsertQuery &= ",BillAddress_State=@BillAddress_State"
                        End If
                        If ml.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", ml.BillAddress_PostalCode)
                            myInsertQuery &= ",BillAddress_PostalCode=@BillAddress_PostalCode"
                        End If
                        If ml.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", ml.BillAddress_Country)
                            myInsertQuery &= ",BillAddress_Country=@BillAddress_Country"
                        End If
                        If ml.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", ml.BillAddress_Note)
                            myInsertQuery &= ",BillAddress_Note=@BillAddress_Note"
                        End If
                        ' The ship address block mirrors the bill address block field for field.
                        ' Every column is its own SET item, so changing one address never touches
                        ' the other.
                        If ml.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", ml.ShipAddress_Addr1)
                            myInsertQuery &= ",ShipAddress_Addr1=@ShipAddress_Addr1"
                        End If
                        If ml.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", ml.ShipAddress_Addr2)
                            myInsertQuery &= ",ShipAddress_Addr2=@ShipAddress_Addr2"
                        End If
                        If ml.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", ml.ShipAddress_Addr3)
                            myInsertQuery &= ",ShipAddress_Addr3=@ShipAddress_Addr3"
                        End If
                        If ml.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", ml.ShipAddress_Addr4)
                            myInsertQuery &= ",ShipAddress_Addr4=@ShipAddress_Addr4"
                        End If
                        If ml.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", ml.ShipAddress_Addr5)
                            myInsertQuery &= ",ShipAddress_Addr5=@ShipAddress_Addr5"
                        End If
                        If ml.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", ml.ShipAddress_City)
                            myInsertQuery &= ",ShipAddress_City=@ShipAddress_City"
                        End If
                        If ml.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", ml.ShipAddress_State)
                            myInsertQuery &= ",ShipAddress_State=@ShipAddress_State"
                        End If
                        If ml.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", ml.ShipAddress_PostalCode)
                            myInsertQuery &= ",ShipAddress_PostalCode=@ShipAddress_PostalCode"
                        End If
                        If ml.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", ml.ShipAddress_Country)
                            myInsertQuery &= ",ShipAddress_Country=@ShipAddress_Country"
                        End If
                        If ml.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", ml.ShipAddress_Note)
                            myInsertQuery &= ",ShipAddress_Note=@ShipAddress_Note"
                        End If
                        ' Convert.ToBoolean accepts only "true" or "false", in any letter case and
                        ' with surrounding spaces. "1", "0", "yes" or "no" throw FormatException,
                        ' and the whole receipt goes to the catch.
                        If ml.IsPending <> "" Then
                            ' A Boolean value makes AddWithValue bind the parameter as
                            ' OleDbType.Boolean, the type the provider uses for a Yes/No column.
                            .Parameters.AddWithValue("@IsPending", Convert.ToBoolean(ml.IsPending))
                            myInsertQuery &= ",IsPending=@IsPending"
                        End If
                        If ml.CheckNumber <> "" Then
                            ' CheckNumber is kept as text and nothing is parsed, so a value such
                            ' as "A-100" is stored unchanged.
                            .Parameters.AddWithValue("@CheckNumber", ml.CheckNumber)
                            myInsertQuery &= ",CheckNumber=@CheckNumber"
                        End If
                        If ml.PaymentMethodRef_ListID <> "" Then
                            ' PaymentMethodRef is an independent pair like the other references. A
                            ' partial source updates only the half it carries.
                            .Parameters.AddWithValue("@PaymentMethodRef_ListID", ml.PaymentMethodRef_ListID)
                            myInsertQuery &= ",PaymentMethodRef_ListID=@PaymentMethodRef_ListID"
                        End If
                        If ml.PaymentMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_FullName", ml.PaymentMethodRef_FullName)
                            myInsertQuery &= ",PaymentMethodRef_FullName=@PaymentMethodRef_FullName"
                        End If
                        If ml.DueDate <> "" Then
                            ' DueDate and the other date fields below follow the same
                            ' current-culture parsing and fail the receipt on unreadable text.
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(ml.DueDate))
                            myInsertQuery &= ",DueDate=@DueDate"
                        End If
                        If ml.SalesRepRef_ListID <> "" Then
                            ' SalesRepRef follows the pair rule. Both halves are text and neither
                            ' is checked against the other.
                            .Parameters.AddWithValue("@SalesRepRef_ListID", ml.SalesRepRef_ListID)
                            myInsertQuery &= ",SalesRepRef_ListID=@SalesRepRef_ListID"
                        End If
                        If ml.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", ml.SalesRepRef_FullName)
                            myInsertQuery &= ",SalesRepRef_FullName=@SalesRepRef_FullName"
                        End If
                        If ml.ShipDate <> "" Then
                            ' ShipDate goes through the same Convert.ToDateTime call as DueDate. A
                            ' time of day present in the text is kept, not cut to midnight.
                            .Parameters.AddWithValue("@ShipDate", Convert.ToDateTime(ml.ShipDate))
                            myInsertQuery &= ",ShipDate=@ShipDate"
                        End If
                        If ml.ShipMethodRef_ListID <> "" Then
                            ' ShipMethodRef is updated half by half, like every other reference
                            ' pair in this statement.
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", ml.ShipMethodRef_ListID)
                            myInsertQuery &= ",ShipMethodRef_ListID=@ShipMethodRef_ListID"
                        End If
                        If ml.ShipMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", ml.ShipMethodRef_FullName)
                            myInsertQuery &= ",ShipMethodRef_FullName=@ShipMethodRef_FullName"
                        End If
                        If ml.FOB <> "" Then
                            ' FOB is free text and passes through unchanged.
                            .Parameters.AddWithValue("@FOB", ml.FOB)
                            myInsertQuery &= ",FOB=@FOB"
                        End If
                        ' Convert.ToDecimal uses the invariant culture, so "." is always the
                        ' decimal mark and "1,234.50" becomes 1234.50 on any machine.
                        If ml.Subtotal <> "" Then
                            .Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(ml.Subtotal, Globalization.CultureInfo.InvariantCulture))
                            myInsertQuery &= ",Subtotal=@Subtotal"
                        End If
                        If ml.ItemSalesTaxRef_ListID <> "" Then
                            ' ItemSalesTaxRef is another independent ListID and FullName pair.
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", ml.ItemSalesTaxRef_ListID)
                            myInsertQuery &= ",ItemSalesTaxRef_ListID=@ItemSalesTaxRef_ListID"
                        End If
                        If ml.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", ml.ItemSalesTaxRef_FullName)
                            myInsertQuery &= ",ItemSalesTaxRef_FullName=@ItemSalesTaxRef_FullName"
                        End If
                        If ml.SalesTaxPercentage <> "" Then
                            ' Parsed as a plain decimal. The number is stored as given, with no
                            ' scaling between percent and fraction, so "8.25" is stored as 8.25.
                            .Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(ml.SalesTaxPercentage, Globalization.CultureInfo.InvariantCulture))
                            myInsertQuery &= ",SalesTaxPercentage=@SalesTaxPercentage"
                        End If
                        If ml.SalesTaxTotal <> "" Then
                            ' With a format provider, Convert.ToDecimal allows a sign, one decimal
                            ' point, group separators and surrounding spaces, but no exponent.
                            ' "1E3" therefore throws FormatException and fails the receipt.
                            .Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(ml.SalesTaxTotal, Globalization.CultureInfo.InvariantCulture))
                            myInsertQuery &= ",SalesTaxTotal=@SalesTaxTotal"
                        End If
                        If ml.TotalAmount <> "" Then
                            ' Both a leading and a trailing sign are accepted, so "-12.50" and
                            ' "12.50-" both give -12.50. A parenthesised "(12.50)" throws.
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(ml.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                            myInsertQuery &= ",TotalAmount=@TotalAmount"
                        End If
                        If ml.CurrencyRef_ListID <> "" Then
                            ' CurrencyRef is stored half by half. A receipt without currency data
                            ' leaves both stored columns as they were.
                            .Parameters.AddWithValue("@CurrencyRef_ListID", ml.CurrencyRef_ListID)
                            myInsertQuery &= ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If
                        If ml.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", ml.CurrencyRef_FullName)
                            myInsertQuery &= ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If
                        ' Same decimal rules as Subtotal. An unreadable rate fails the whole
                        ' receipt, not just this column.
                        If ml.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(ml.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            myInsertQuery &= ",ExchangeRate=@ExchangeRate"
                        End If
                        If ml.TotalAmountInHomeCurrency <> "" Then
                            ' The home-currency total is stored as given and not derived here. A
                            ' source with TotalAmount 100, ExchangeRate 1.5 and an empty
                            ' TotalAmountInHomeCurrency leaves that column unchanged rather than
                            ' setting it to 150.
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(ml.TotalAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            myInsertQuery &= ",TotalAmountInHomeCurrency=@TotalAmountInHomeCurrency"
                        End If
                        ' Memo is a reserved word in Access SQL, so the column name is bracketed.
                        ' The parameter has a different name from the column, which does no harm
                        ' because position, not name, binds it.
                        If ml.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", ml.Memo)
                            myInsertQuery &= ",[Memo]=@FooMemo"
                        End If
                        If ml.CustomerMsgRef_ListID <> "" Then
                            ' CustomerMsgRef follows the same independent pair rule as the other
                            ' references.
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", ml.CustomerMsgRef_ListID)
                            myInsertQuery &= ",CustomerMsgRef_ListID=@CustomerMsgRef_ListID"
                        End If
                        If ml.CustomerMsgRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", ml.CustomerMsgRef_FullName)
                            myInsertQuery &= ",CustomerMsgRef_FullName=@CustomerMsgRef_FullName"
                        End If
                        If ml.IsToBePrinted <> "" Then
                            ' These three flags follow the Convert.ToBoolean rule above: only
                            ' "true" or "false" text is accepted.
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(ml.IsToBePrinted))
                            myInsertQuery &= ",IsToBePrinted=@IsToBePrinted"
                        End If
                        If ml.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(ml.IsToBeEmailed))
                            myInsertQuery &= ",IsToBeEmailed=@IsToBeEmailed"
                        End If
                        If ml.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(ml.IsTaxIncluded))
                            myInsertQuery &= ",IsTaxIncluded=@IsTaxIncluded"
                        End If
                        If ml.CustSalesTaxCodeRef_ListID <> "" Then
                            ' CustSalesTaxCodeRef is updated one half at a time and is separate
                            ' from the ItemSalesTaxRef pair above.
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", ml.CustSalesTaxCodeRef_ListID)
                            myInsertQuery &= ",CustSalesTaxCodeRef_ListID=@CustSalesTaxCodeRef_ListID"
                        End If
                        If ml.CustSalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", ml.CustSalesTaxCodeRef_FullName)
                            myInsertQuery &= ",CustSalesTaxCodeRef_FullName=@CustSalesTaxCodeRef_FullName"
                        End If
                        If ml.DepositToAccountRef_ListID <> "" Then
                            ' DepositToAccountRef is text, like every other reference half in this
                            ' statement.
                            .Parameters.AddWithValue("@DepositToAccountRef_ListID", ml.DepositToAccountRef_ListID)
                            myInsertQuery &= ",DepositToAccountRef_ListID=@DepositToAccountRef_ListID"
                        End If
                        If ml.DepositToAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_FullName", ml.DepositToAccountRef_FullName)
                            myInsertQuery &= ",DepositToAccountRef_FullName=@DepositToAccountRef_FullName"
                        End If
                        ' Card details are copied as given, except expiration month and year,
                        ' which are parsed as integers and fail the receipt if they are not whole
                        ' numbers.
                        If ml.CCTII_CreditCardNumber <> "" Then
                            ' The card number is bound as text, so leading zeros and any spaces or
                            ' dashes in it are stored exactly as given.
                            .Parameters.AddWithValue("@CCTII_CreditCardNumber", ml.CCTII_CreditCardNumber)
                            myInsertQuery &= ",CCTII_CreditCardNumber=@CCTII_CreditCardNumber"
                        End If
                        If ml.CCTII_ExpirationMonth <> "" Then
                            ' Int32.Parse again. A month written as "03" parses to 3; "3.0"
                            ' throws.
                            .Parameters.AddWithValue("@CCTII_ExpirationMonth", Int32.Parse(ml.CCTII_ExpirationMonth))
                            myInsertQuery &= ",CCTII_ExpirationMonth=@CCTII_ExpirationMonth"
                        End If
                        If ml.CCTII_ExpirationYear <> "" Then
                            ' The year is stored as the integer the text holds. "27" stays 27 and
                            ' is not widened to four digits.
                            .Parameters.AddWithValue("@CCTII_ExpirationYear", Int32.Parse(ml.CCTII_ExpirationYear))
                            myInsertQuery &= ",CCTII_ExpirationYear=@CCTII_ExpirationYear"
                        End If
                        If ml.CCTII_NameOnCard <> "" Then
                            .Parameters.AddWithValue("@CCTII_NameOnCard", ml.CCTII_NameOnCard)
                            myInsertQuery &= ",CCTII_NameOnCard=@CCTII_NameOnCard"
                        End If
                        If ml.CCTII_CreditCardAddress <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardAddress", ml.CCTII_CreditCardAddress)
                            myInsertQuery &= ",CCTII_CreditCardAddress=@CCTII_CreditCardAddress"
                        End If
                        If ml.CCTII_CreditCardPostalCode <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardPostalCode", ml.CCTII_CreditCardPostalCode)
                            myInsertQuery &= ",CCTII_CreditCardPostalCode=@CCTII_CreditCardPostalCode"
                        End If
                        If ml.CCTII_CommercialCardCode <> "" Then
                            .Parameters.AddWithValue("@CCTII_CommercialCardCode", ml.CCTII_CommercialCardCode)
                            myInsertQuery &= ",CCTII_CommercialCardCode=@CCTII_CommercialCardCode"
                        End If
                        If ml.CCTII_TransactionMode <> "" Then
                            ' TransactionMode and CreditCardTxnType are stored as text codes,
                            ' without any check against a list of allowed values.
                            .Parameters.AddWithValue("@CCTII_TransactionMode", ml.CCTII_TransactionMode)
                            myInsertQuery &= ",CCTII_TransactionMode=@CCTII_TransactionMode"
                        End If
                        If ml.CCTII_CreditCardTxnType <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardTxnType", ml.CCTII_CreditCardTxnType)
                            myInsertQuery &= ",CCTII_CreditCardTxnType=@CCTII_CreditCardTxnType"
                        End If
                        If ml.CCTRI_ResultCode <> "" Then
                            ' The result code is an integer column. Non-numeric text fails the
                            ' receipt.
                            .Parameters.AddWithValue("@CCTRI_ResultCode", Int32.Parse(ml.CCTRI_ResultCode))
                            myInsertQuery &= ",CCTRI_ResultCode=@CCTRI_ResultCode"
                        End If
                        If ml.CCTRI_ResultMessage <> "" Then
                            ' ResultMessage is free text copied as given.
                            .Parameters.AddWithValue("@CCTRI_ResultMessage", ml.CCTRI_ResultMessage)
                            myInsertQuery &= ",CCTRI_ResultMessage=@CCTRI_ResultMessage"
                        End If
                        If ml.CCTRI_CreditCardTransID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_CreditCardTransID", ml.CCTRI_CreditCardTransID)
                            myInsertQuery &= ",CCTRI_CreditCardTransID=@CCTRI_CreditCardTransID"
                        End If
                        If ml.CCTRI_MerchantAccountNumber <> "" Then
                            .Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", ml.CCTRI_MerchantAccountNumber)
                            myInsertQuery &= ",CCTRI_MerchantAccountNumber=@CCTRI_MerchantAccountNumber"
                        End If
                        If ml.CCTRI_AuthorizationCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AuthorizationCode", ml.CCTRI_AuthorizationCode)
                            myInsertQuery &= ",CCTRI_AuthorizationCode=@CCTRI_AuthorizationCode"
                        End If
                        If ml.CCTRI_AVSStreet <> "" Then
                            ' The AVS street and zip results are stored as text codes, each only
                            ' when non-empty.
                            .Parameters.AddWithValue("@CCTRI_AVSStreet", ml.CCTRI_AVSStreet)
                            myInsertQuery &= ",CCTRI_AVSStreet=@CCTRI_AVSStreet"
                        End If
                        If ml.CCTRI_AVSZip <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSZip", ml.CCTRI_AVSZip)
                            myInsertQuery &= ",CCTRI_AVSZip=@CCTRI_AVSZip"
                        End If
                        If ml.CCTRI_CardSecurityCodeMatch <> "" Then
                            .Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", ml.CCTRI_CardSecurityCodeMatch)
                            myInsertQuery &= ",CCTRI_CardSecurityCodeMatch=@CCTRI_CardSecurityCodeMatch"
                        End If
                        If ml.CCTRI_ReconBatchID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ReconBatchID", ml.CCTRI_ReconBatchID)
                            myInsertQuery &= ",CCTRI_ReconBatchID=@CCTRI_ReconBatchID"
                        End If
                        If ml.CCTRI_PaymentGroupingCode <> "" Then
                            ' The grouping code is parsed as an integer like the result code.
                            .Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Int32.Parse(ml.CCTRI_PaymentGroupingCode))
                            myInsertQuery &= ",CCTRI_PaymentGroupingCode=@CCTRI_PaymentGroupingCode"
                        End If
                        If ml.CCTRI_PaymentStatus <> "" Then
                            ' PaymentStatus is stored as text. It is not parsed, unlike the
                            ' grouping code just above.
                            .Parameters.AddWithValue("@CCTRI_PaymentStatus", ml.CCTRI_PaymentStatus)
                            myInsertQuery &= ",CCTRI_PaymentStatus=@CCTRI_PaymentStatus"
                        End If
                        If ml.CCTRI_TxnAuthorizationTime <> "" Then
                            ' The authorization time follows the same date parsing as the
                            ' receipt's own timestamps.
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(ml.CCTRI_TxnAuthorizationTime))
                            myInsertQuery &= ",CCTRI_TxnAuthorizationTime=@CCTRI_TxnAuthorizationTime"
                        End If
                        If ml.CCTRI_TxnAuthorizationStamp <> "" Then
                            ' The authorization stamp must fit in Int32. Larger values throw
                            ' OverflowException and the receipt is not written.
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Int32.Parse(ml.CCTRI_TxnAuthorizationStamp))
                            myInsertQuery &= ",CCTRI_TxnAuthorizationStamp=@CCTRI_TxnAuthorizationStamp"
                        End If
                        If ml.CCTRI_ClientTransID <> "" Then
                            ' ClientTransID is the last card field and is stored as plain text.
                            .Parameters.AddWithValue("@CCTRI_ClientTransID", ml.CCTRI_ClientTransID)
                            myInsertQuery &= ",CCTRI_ClientTransID=@CCTRI_ClientTransID"
                        End If
                        ' Other and ExternalGUID are written only when non-empty, in both the
                        ' update and the insert branch.
                        If ml.Other <> "" Then
                            .Parameters.AddWithValue("@Other", ml.Other)
                            myInsertQuery &= ",Other=@Other"
                        End If
                        If ml.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", ml.ExternalGUID)
                            myInsertQuery &= ",ExternalGUID=@ExternalGUID"
                        End If
                        ' The fifteen custom fields are plain text copies, each written only when
                        ' non-empty.
                        If ml.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", ml.CustomField1)
                            myInsertQuery &= ",CustomField1=@CustomField1"
                        End If
                        If ml.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", ml.CustomField2)
                            myInsertQuery &= ",CustomField2=@CustomField2"
                        End If
                        If ml.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", ml.CustomField3)
                            myInsertQuery &= ",CustomField3=@CustomField3"
                        End If
                        If ml.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", ml.CustomField4)
                            myInsertQuery &= ",CustomField4=@CustomField4"
                        End If
                        If ml.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", ml.CustomField5)
                            myInsertQuery &= ",CustomField5=@CustomField5"
                        End If
                        If ml.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", ml.CustomField6)
                            myInsertQuery &= ",CustomField6=@CustomField6"
                        End If
                        If ml.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", ml.CustomField7)
                            myInsertQuery &= ",CustomField7=@CustomField7"
                        End If
                        If ml.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", ml.CustomField8)
                            myInsertQuery &= ",CustomField8=@CustomField8"
                        End If
                        If ml.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", ml.CustomField9)
                            myInsertQuery &= ",CustomField9=@CustomField9"
                        End If
                        If ml.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", ml.CustomField10)
                            myInsertQuery &= ",CustomField10=@CustomField10"
                        End If
                        If ml.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", ml.CustomField11)
                            myInsertQuery &= ",CustomField11=@CustomField11"
                        End If
                        If ml.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", ml.CustomField12)
                            myInsertQuery &= ",CustomField12=@CustomField12"
                        End If
                        If ml.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", ml.CustomField13)
                            myInsertQuery &= ",CustomField13=@CustomField13"
                        End If
                        If ml.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", ml.CustomField14)
                            myInsertQuery &= ",CustomField14=@CustomField14"
                        End If
                        If ml.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", ml.CustomField15)
                            myInsertQuery &= ",CustomField15=@CustomField15"
                        End If
                        ' LSData is part of every update and is always set to an empty string,
                        ' whatever the source holds. The insert branch never lists this column.
                        .Parameters.AddWithValue("@LSData", "")
                        myInsertQuery &= ",LSData=@LSData"
                        ' LSData has just been appended, so the SET list is never empty at this
                        ' point. The Replace only has to fix a leading comma. Example: "UPDATE
                        ' salesreceipt Set ,TimeModified=@TimeModified,LSData=@LSData" becomes
                        ' "UPDATE salesreceipt Set TimeModified=@TimeModified,LSData=@LSData".
                        myInsertQuery = myInsertQuery.Replace("UPDATE salesreceipt Set ,", "UPDATE salesreceipt Set ")
                        ' UserData is the last SET item, so it must stay directly before the WHERE
                        ' clause.
                        If ml.UserData <> "" Then
                            ' UserData is appended after the Replace, which does not matter
                            ' because LSData always precedes it, so its comma never leads the
                            ' list.
                            .Parameters.AddWithValue("@UserData", ml.UserData)
                            myInsertQuery &= ",UserData=@UserData"
                        End If
                        ' @TxnID is added last because the WHERE placeholder is the last one in
                        ' the text. Adding it any earlier would bind the receipt id to a SET
                        ' column and shift every later value.
                        .Parameters.AddWithValue("@TxnID", If(ml.TxnID, ""))
                        myInsertQuery &= " WHERE TxnID=@TxnID"
                        ' The connection is attached only after all parameters are in place.
                        ' oConnAccess must already be open, because ExecuteNonQuery on a closed
                        ' connection throws InvalidOperationException.
                        .Connection = oConnAccess
                        ' CommandType.Text tells the provider that CommandText is a SQL statement,
                        ' not a table or procedure name.
                        .CommandType = CommandType.Text
                        .CommandText = myInsertQuery
                    End With
                    ' The affected-row count returned here is ignored, so an UPDATE that matches
                    ' no row is still counted as updated.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    ' Incremented only after ExecuteNonQuery returns. A failed update jumps to the
                    ' catch and leaves the count unchanged.
                    gRowsUpdated = gRowsUpdated + 1
                Else 'Insert
                    ' Insert branch. The column list and the placeholder list grow in step with
                    ' the parameters, so the nth column, the nth placeholder and the nth parameter
                    ' always belong together.
                    myColumn = ""
                    ' Both lists are cleared for each receipt, so no column from the previous
                    ' receipt's insert carries over.
                    myParameter = ""
                    ' The opening text already ends with "( ", so the assembly step only has to
                    ' join the two lists and strip their leading commas.
                    myInsertQuery = "INSERT INTO salesreceipt ( "
                    commandAccess = New OleDbCommand()
                    With commandAccess
                        .Parameters.Clear()
                        ' TxnID is the only column appended without a leading comma, so it must
                        ' remain the first block. It is also the key that the existence check and
                        ' the child passes rely on.
                        If ml.TxnID <> "" Then
                            .Parameters.AddWithValue("@TxnID", ml.TxnID)
                            ' When TxnID is empty this block is skipped and the next column begins
                            ' with a comma. The TrimStart in the assembly removes it, turning
                            ' ",TimeCreated,RefNumber" into "TimeCreated,RefNumber".
                            myColumn &= "TxnID"
                            myParameter &= "@TxnID"
                        End If
                        If ml.TimeCreated <> "" Then
                            ' Date fields go through Convert.ToDateTime exactly as in the update
                            ' branch, and with the same failure behaviour.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(ml.TimeCreated))
                            myColumn &= ",TimeCreated"
                            myParameter &= ",@TimeCreated"
                        End If
                        If ml.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(ml.TimeModified))
                            myColumn &= ",TimeModified"
                            myParameter &= ",@TimeModified"
                        End If
                        If ml.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", ml.EditSequence)
                            myColumn &= ",EditSequence"
                            myParameter &= ",@EditSequence"
                        End If
                        If ml.TxnNumber <> "" Then
                            ' Int32.Parse rules are the same as in the update branch: digits only,
                            ' at most 2147483647.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(ml.TxnNumber))
                            myColumn &= ",TxnNumber"
                            myParameter &= ",@TxnNumber"
                        End If
                        If ml.CustomerRef_ListID <> "" Then
                            ' In the insert, each half of a reference is a separate column. A
                            ' reference with only one half filled leaves the other column to
                            ' whatever the table supplies for an unlisted column.
                            .Parameters.AddWithValue("@CustomerRef_ListID", ml.CustomerRef_ListID)
                            myColumn &= ",CustomerRef_ListID"
                            myParameter &= ",@CustomerRef_ListID"
                        End If
                        If ml.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", ml.CustomerRef_FullName)
                            myColumn &= ",CustomerRef_FullName"
                            myParameter &= ",@CustomerRef_FullName"
                        End If
                        If ml.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", ml.ClassRef_ListID)
                            myColumn &= ",ClassRef_ListID"
                            myParameter &= ",@ClassRef_ListID"
                        End If
                        If ml.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", ml.ClassRef_FullName)
                            myColumn &= ",ClassRef_FullName"
                            myParameter &= ",@ClassRef_FullName"
                        End If
                        If ml.TemplateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", ml.TemplateRef_ListID)
                            myColumn &= ",TemplateRef_ListID"
                            myParameter &= ",@TemplateRef_ListID"
                        End If
                        If ml.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", ml.TemplateRef_FullName)
                            myColumn &= ",TemplateRef_FullName"
                            myParameter &= ",@TemplateRef_FullName"
                        End If
                        If ml.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(ml.TxnDate))
                            myColumn &= ",TxnDate"
                            myParameter &= ",@TxnDate"
                        End If
                        If ml.RefNumber <> "" Then
                            ' RefNumber is inserted as text, so "00123" keeps its leading zeros
                            ' here as in the update.
                            .Parameters.AddWithValue("@RefNumber", ml.RefNumber)
                            myColumn &= ",RefNumber"
                            myParameter &= ",@RefNumber"
                        End If
                        ' The address columns are inserted as given, each one appended to both
                        ' lists before the next.
                        If ml.BillAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr1", ml.BillAddress_Addr1)
                            myColumn &= ",BillAddress_Addr1"
                            myParameter &= ",@BillAddress_Addr1"
                        End If
                        If ml.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", ml.BillAddress_Addr2)
                            myColumn &= ",BillAddress_Addr2"
                            myParameter &= ",@BillAddress_Addr2"
                        End If
                        If ml.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", ml.BillAddress_Addr3)
                            myColumn &= ",BillAddress_Addr3"
                            myParameter &= ",@BillAddress_Addr3"
                        End If
                        If ml.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", ml.BillAddress_Addr4)
                            myColumn &= ",BillAddress_Addr4"
                            myParameter &= ",@BillAddress_Addr4"
                        End If
                        If ml.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", ml.BillAddress_Addr5)
                            myColumn &= ",BillAddress_Addr5"
                            myParameter &= ",@BillAddress_Addr5"
                        End If
                        If ml.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", ml.BillAddress_City)
                            myColumn &= ",BillAddress_City"
                            myParameter &= ",@BillAddress_City"
                        End If
                        If ml.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", ml.BillAddress_State)
                            myColumn &= ",BillAddress_State"
                            myParameter &= ",@BillAddress_State"
                        End If
                        If ml.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", ml.BillAddress_PostalCode)
                            myColumn &= ",BillAddress_PostalCode"
                            myParameter &= ",@BillAddress_PostalCode"
                        End If
                        If ml.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", ml.BillAddress_Country)
                            myColumn &= ",BillAddress_Country"
                            myParameter &= ",@BillAddress_Country"
                        End If
                        If ml.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", ml.BillAddress_Note)
                            myColumn &= ",BillAddress_Note"
                            myParameter &= ",@BillAddress_Note"
                        End If
                        If ml.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", ml.ShipAddress_Addr1)
                            myColumn &= ",ShipAddress_Addr1"
                            myParameter &= ",@ShipAddress_Addr1"
                        End If
                        If ml.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", ml.ShipAddress_Addr2)
                            myColumn &= ",ShipAddress_Addr2"
                            myParameter &= ",@ShipAddress_Addr2"
                        End If
                        If ml.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", ml.ShipAddress_Addr3)
                            myColumn &= ",ShipAddress_Addr3"
                            myParameter &= ",@ShipAddress_Addr3"
                        End If
                        If ml.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", ml.ShipAddress_Addr4)
                            myColumn &= ",ShipAddress_Addr4"
                            myParameter &= ",@ShipAddress_Addr4"
                        End If
                        If ml.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", ml.ShipAddress_Addr5)
                            myColumn &= ",ShipAddress_Addr5"
                            myParameter &= ",@ShipAddress_Addr5"
                        End If
                        If ml.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", ml.ShipAddress_City)
                            myColumn &= ",ShipAddress_City"
                            myParameter &= ",@ShipAddress_City"
                        End If
                        If ml.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", ml.ShipAddress_State)
                            myColumn &= ",ShipAddress_State"
                            myParameter &= ",@ShipAddress_State"
                        End If
                        If ml.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", ml.ShipAddress_PostalCode)
                            myColumn &= ",ShipAddress_PostalCode"
                            myParameter &= ",@ShipAddress_PostalCode"
                        End If
                        If ml.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", ml.ShipAddress_Country)
                            myColumn &= ",ShipAddress_Country"
                            myParameter &= ",@ShipAddress_Country"
                        End If
                        If ml.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", ml.ShipAddress_Note)
                            myColumn &= ",ShipAddress_Note"
                            myParameter &= ",@ShipAddress_Note"
                        End If
                        If ml.IsPending <> "" Then
                            ' Convert.ToBoolean accepts "true" or "false" text only. Anything else
                            ' throws, and no row is inserted for this receipt.
                            .Parameters.AddWithValue("@IsPending", Convert.ToBoolean(ml.IsPending))
                            myColumn &= ",IsPending"
                            myParameter &= ",@IsPending"
                        End If
                        If ml.CheckNumber <> "" Then
                            ' CheckNumber is inserted as text with no parsing.
                            .Parameters.AddWithValue("@CheckNumber", ml.CheckNumber)
                            myColumn &= ",CheckNumber"
                            myParameter &= ",@CheckNumber"
                        End If
                        If ml.PaymentMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_ListID", ml.PaymentMethodRef_ListID)
                            myColumn &= ",PaymentMethodRef_ListID"
                            myParameter &= ",@PaymentMethodRef_ListID"
                        End If
                        If ml.PaymentMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@PaymentMethodRef_FullName", ml.PaymentMethodRef_FullName)
                            myColumn &= ",PaymentMethodRef_FullName"
                            myParameter &= ",@PaymentMethodRef_FullName"
                        End If
                        If ml.DueDate <> "" Then
                            ' DueDate follows the current-culture date parsing, and unreadable
                            ' text fails the whole insert.
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(ml.DueDate))
                            myColumn &= ",DueDate"
                            myParameter &= ",@DueDate"
                        End If
                        If ml.SalesRepRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", ml.SalesRepRef_ListID)
                            myColumn &= ",SalesRepRef_ListID"
                            myParameter &= ",@SalesRepRef_ListID"
                        End If
                        If ml.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", ml.SalesRepRef_FullName)
                            myColumn &= ",SalesRepRef_FullName"
                            myParameter &= ",@SalesRepRef_FullName"
                        End If
                        If ml.ShipDate <> "" Then
                            ' ShipDate is parsed the same way; any time of day in the text is
                            ' kept.
                            .Parameters.AddWithValue("@ShipDate", Convert.ToDateTime(ml.ShipDate))
                            myColumn &= ",ShipDate"
                            myParameter &= ",@ShipDate"
                        End If
                        If ml.ShipMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", ml.ShipMethodRef_ListID)
                            myColumn &= ",ShipMethodRef_ListID"
                            myParameter &= ",@ShipMethodRef_ListID"
                        End If
                        If ml.ShipMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", ml.ShipMethodRef_FullName)
                            myColumn &= ",ShipMethodRef_FullName"
                            myParameter &= ",@ShipMethodRef_FullName"
                        End If
                        If ml.FOB <> "" Then
                            ' FOB is inserted as free text.
                            .Parameters.AddWithValue("@FOB", ml.FOB)
                            myColumn &= ",FOB"
                            myParameter &= ",@FOB"
                        End If
                        If ml.Subtotal <> "" Then
                            ' Decimal columns are parsed with the invariant culture, as in the
                            ' update branch.
                            .Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(ml.Subtotal, Globalization.CultureInfo.InvariantCulture))
                            myColumn &= ",Subtotal"
                            myParameter &= ",@Subtotal"
                        End If
                        If ml.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", ml.ItemSalesTaxRef_ListID)
                            myColumn &= ",ItemSalesTaxRef_ListID"
                            myParameter &= ",@ItemSalesTaxRef_ListID"
                        End If
                        If ml.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", ml.ItemSalesTaxRef_FullName)
                            myColumn &= ",ItemSalesTaxRef_FullName"
                            myParameter &= ",@ItemSalesTaxRef_FullName"
                        End If
                        If ml.SalesTaxPercentage <> "" Then
                            .Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(ml.SalesTaxPercentage, Globalization.CultureInfo.InvariantCulture))
                            myColumn &= ",SalesTaxPercentage"
                            myParameter &= ",@SalesTaxPercentage"
                        End If
                        If ml.SalesTaxTotal <> "" Then
                            .Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(ml.SalesTaxTotal, Globalization.CultureInfo.InvariantCulture))
                            myColumn &= ",SalesTaxTotal"
                            myParameter &= ",@SalesTaxTotal"
                        End If
                        If ml.TotalAmount <> "" Then
                            ' TotalAmount accepts the same forms as in the update: a sign at
                            ' either end, group separators and a decimal point, but no exponent.
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(ml.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                            myColumn &= ",TotalAmount"
                            myParameter &= ",@TotalAmount"
                        End If
                        If ml.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", ml.CurrencyRef_ListID)
                            myColumn &= ",CurrencyRef_ListID"
                            myParameter &= ",@CurrencyRef_ListID"
                        End If
                        If ml.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", ml.CurrencyRef_FullName)
                            myColumn &= ",CurrencyRef_FullName"
                            myParameter &= ",@CurrencyRef_FullName"
                        End If
                        If ml.ExchangeRate <> "" Then
                            ' The exchange rate is parsed to a Decimal without rounding, so
                            ' "1.2345" keeps all four places.
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(ml.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            myColumn &= ",ExchangeRate"
                            myParameter &= ",@ExchangeRate"
                        End If
                        If ml.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(ml.TotalAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            myColumn &= ",TotalAmountInHomeCurrency"
                            myParameter &= ",@TotalAmountInHomeCurrency"
                        End If
                        ' The reserved word Memo is bracketed here as well. The differing
                        ' parameter name is harmless because binding is positional.
                        If ml.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", ml.Memo)
                            myColumn &= ",[Memo]"
                            myParameter &= ",@FooMemo"
                        End If
                        If ml.CustomerMsgRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", ml.CustomerMsgRef_ListID)
                            myColumn &= ",CustomerMsgRef_ListID"
                            myParameter &= ",@CustomerMsgRef_ListID"
                        End If
                        If ml.CustomerMsgRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", ml.CustomerMsgRef_FullName)
                            myColumn &= ",CustomerMsgRef_FullName"
                            myParameter &= ",@CustomerMsgRef_FullName"
                        End If
                        If ml.IsToBePrinted <> "" Then
                            ' IsToBePrinted is bound as a Boolean parameter after
                            ' Convert.ToBoolean, with the same true/false text rule as IsPending.
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(ml.IsToBePrinted))
                            myColumn &= ",IsToBePrinted"
                            myParameter &= ",@IsToBePrinted"
                        End If
                        If ml.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(ml.IsToBeEmailed))
                            myColumn &= ",IsToBeEmailed"
                            myParameter &= ",@IsToBeEmailed"
                        End If
                        If ml.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(ml.IsTaxIncluded))
                            myColumn &= ",IsTaxIncluded"
                            myParameter &= ",@IsTaxIncluded"
                        End If
                        If ml.CustSalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", ml.CustSalesTaxCodeRef_ListID)
                            myColumn &= ",CustSalesTaxCodeRef_ListID"
                            myParameter &= ",@CustSalesTaxCodeRef_ListID"
                        End If
                        If ml.CustSalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", ml.CustSalesTaxCodeRef_FullName)
                            myColumn &= ",CustSalesTaxCodeRef_FullName"
                            myParameter &= ",@CustSalesTaxCodeRef_FullName"
                        End If
                        If ml.DepositToAccountRef_ListID <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_ListID", ml.DepositToAccountRef_ListID)
                            myColumn &= ",DepositToAccountRef_ListID"
                            myParameter &= ",@DepositToAccountRef_ListID"
                        End If
                        If ml.DepositToAccountRef_FullName <> "" Then
                            .Parameters.AddWithValue("@DepositToAccountRef_FullName", ml.DepositToAccountRef_FullName)
                            myColumn &= ",DepositToAccountRef_FullName"
                            myParameter &= ",@DepositToAccountRef_FullName"
                        End If
                        ' Card fields are inserted the same way they are updated. Only the month,
                        ' year, result code, grouping code and stamp are parsed as integers.
                        If ml.CCTII_CreditCardNumber <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardNumber", ml.CCTII_CreditCardNumber)
                            myColumn &= ",CCTII_CreditCardNumber"
                            myParameter &= ",@CCTII_CreditCardNumber"
                        End If
                        If ml.CCTII_ExpirationMonth <> "" Then
                            ' Int32.Parse checks only the number form, not a month range, so "13"
                            ' is stored as 13 without complaint.
                            .Parameters.AddWithValue("@CCTII_ExpirationMonth", Int32.Parse(ml.CCTII_ExpirationMonth))
                            myColumn &= ",CCTII_ExpirationMonth"
                            myParameter &= ",@CCTII_ExpirationMonth"
                        End If
                        If ml.CCTII_ExpirationYear <> "" Then
                            ' The expiration year has no range check either; any whole number that
                            ' fits in Int32 is stored.
                            .Parameters.AddWithValue("@CCTII_ExpirationYear", Int32.Parse(ml.CCTII_ExpirationYear))
                            myColumn &= ",CCTII_ExpirationYear"
                            myParameter &= ",@CCTII_ExpirationYear"
                        End If
                        If ml.CCTII_NameOnCard <> "" Then
                            .Parameters.AddWithValue("@CCTII_NameOnCard", ml.CCTII_NameOnCard)
                            myColumn &= ",CCTII_NameOnCard"
                            myParameter &= ",@CCTII_NameOnCard"
                        End If
                        If ml.CCTII_CreditCardAddress <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardAddress", ml.CCTII_CreditCardAddress)
                            myColumn &= ",CCTII_CreditCardAddress"
                            myParameter &= ",@CCTII_CreditCardAddress"
                        End If
                        If ml.CCTII_CreditCardPostalCode <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardPostalCode", ml.CCTII_CreditCardPostalCode)
                            myColumn &= ",CCTII_CreditCardPostalCode"
                            myParameter &= ",@CCTII_CreditCardPostalCode"
                        End If
                        If ml.CCTII_CommercialCardCode <> "" Then
                            .Parameters.AddWithValue("@CCTII_CommercialCardCode", ml.CCTII_CommercialCardCode)
                            myColumn &= ",CCTII_CommercialCardCode"
                            myParameter &= ",@CCTII_CommercialCardCode"
                        End If
                        If ml.CCTII_TransactionMode <> "" Then
                            .Parameters.AddWithValue("@CCTII_TransactionMode", ml.CCTII_TransactionMode)
                            myColumn &= ",CCTII_TransactionMode"
                            myParameter &= ",@CCTII_TransactionMode"
                        End If
                        If ml.CCTII_CreditCardTxnType <> "" Then
                            .Parameters.AddWithValue("@CCTII_CreditCardTxnType", ml.CCTII_CreditCardTxnType)
                            myColumn &= ",CCTII_CreditCardTxnType"
                            myParameter &= ",@CCTII_CreditCardTxnType"
                        End If
                        If ml.CCTRI_ResultCode <> "" Then
                            ' The result code is stored as an integer; "0" becomes 0 and text such
                            ' as "OK" fails the receipt.
                            .Parameters.AddWithValue("@CCTRI_ResultCode", Int32.Parse(ml.CCTRI_ResultCode))
                            myColumn &= ",CCTRI_ResultCode"
                            myParameter &= ",@CCTRI_ResultCode"
                        End If
                        If ml.CCTRI_ResultMessage <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ResultMessage", ml.CCTRI_ResultMessage)
                            myColumn &= ",CCTRI_ResultMessage"
                            myParameter &= ",@CCTRI_ResultMessage"
                        End If
                        If ml.CCTRI_CreditCardTransID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_CreditCardTransID", ml.CCTRI_CreditCardTransID)
                            myColumn &= ",CCTRI_CreditCardTransID"
                            myParameter &= ",@CCTRI_CreditCardTransID"
                        End If
                        If ml.CCTRI_MerchantAccountNumber <> "" Then
                            .Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", ml.CCTRI_MerchantAccountNumber)
                            myColumn &= ",CCTRI_MerchantAccountNumber"
                            myParameter &= ",@CCTRI_MerchantAccountNumber"
                        End If
                        If ml.CCTRI_AuthorizationCode <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AuthorizationCode", ml.CCTRI_AuthorizationCode)
                            myColumn &= ",CCTRI_AuthorizationCode"
                            myParameter &= ",@CCTRI_AuthorizationCode"
                        End If
                        If ml.CCTRI_AVSStreet <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSStreet", ml.CCTRI_AVSStreet)
                            myColumn &= ",CCTRI_AVSStreet"
                            myParameter &= ",@CCTRI_AVSStreet"
                        End If
                        If ml.CCTRI_AVSZip <> "" Then
                            .Parameters.AddWithValue("@CCTRI_AVSZip", ml.CCTRI_AVSZip)
                            myColumn &= ",CCTRI_AVSZip"
                            myParameter &= ",@CCTRI_AVSZip"
                        End If
                        If ml.CCTRI_CardSecurityCodeMatch <> "" Then
                            .Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", ml.CCTRI_CardSecurityCodeMatch)
                            myColumn &= ",CCTRI_CardSecurityCodeMatch"
                            myParameter &= ",@CCTRI_CardSecurityCodeMatch"
                        End If
                        If ml.CCTRI_ReconBatchID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ReconBatchID", ml.CCTRI_ReconBatchID)
                            myColumn &= ",CCTRI_ReconBatchID"
                            myParameter &= ",@CCTRI_ReconBatchID"
                        End If
                        If ml.CCTRI_PaymentGroupingCode <> "" Then
                            ' The grouping code must be whole-number text, as in the update
                            ' branch.
                            .Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Int32.Parse(ml.CCTRI_PaymentGroupingCode))
                            myColumn &= ",CCTRI_PaymentGroupingCode"
                            myParameter &= ",@CCTRI_PaymentGroupingCode"
                        End If
                        If ml.CCTRI_PaymentStatus <> "" Then
                            .Parameters.AddWithValue("@CCTRI_PaymentStatus", ml.CCTRI_PaymentStatus)
                            myColumn &= ",CCTRI_PaymentStatus"
                            myParameter &= ",@CCTRI_PaymentStatus"
                        End If
                        If ml.CCTRI_TxnAuthorizationTime <> "" Then
                            ' The authorization time is parsed as a date under the current
                            ' culture.
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(ml.CCTRI_TxnAuthorizationTime))
                            myColumn &= ",CCTRI_TxnAuthorizationTime"
                            myParameter &= ",@CCTRI_TxnAuthorizationTime"
                        End If
                        If ml.CCTRI_TxnAuthorizationStamp <> "" Then
                            ' The stamp must fit in Int32, so "2147483648" throws
                            ' OverflowException and no row is inserted.
                            .Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Int32.Parse(ml.CCTRI_TxnAuthorizationStamp))
                            myColumn &= ",CCTRI_TxnAuthorizationStamp"
                            myParameter &= ",@CCTRI_TxnAuthorizationStamp"
                        End If
                        If ml.CCTRI_ClientTransID <> "" Then
                            .Parameters.AddWithValue("@CCTRI_ClientTransID", ml.CCTRI_ClientTransID)
                            myColumn &= ",CCTRI_ClientTransID"
                            myParameter &= ",@CCTRI_ClientTransID"
                        End If
                        If ml.Other <> "" Then
                            ' Other is inserted as text when non-empty.
                            .Parameters.AddWithValue("@Other", ml.Other)
                            myColumn &= ",Other"
                            myParameter &= ",@Other"
                        End If
                        If ml.ExternalGUID <> "" Then
                            ' ExternalGUID is stored as text and is not checked for GUID form
                            ' here.
                            .Parameters.AddWithValue("@ExternalGUID", ml.ExternalGUID)
                            myColumn &= ",ExternalGUID"
                            myParameter &= ",@ExternalGUID"
                        End If
                        ' Custom fields are copied as text when present. After them, the insert
                        ' lists only UserData: LSData is not listed here.
                        If ml.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", ml.CustomField1)
                            myColumn &= ",CustomField1"
                            myParameter &= ",@CustomField1"
                        End If
                        If ml.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", ml.CustomField2)
                            myColumn &= ",CustomField2"
                            myParameter &= ",@CustomField2"
                        End If
                        If ml.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", ml.CustomField3)
                            myColumn &= ",CustomField3"
                            myParameter &= ",@CustomField3"
                        End If
                        If ml.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", ml.CustomField4)
                            myColumn &= ",CustomField4"
                            myParameter &= ",@CustomField4"
                        End If
                        If ml.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", ml.CustomField5)
                            myColumn &= ",CustomField5"
                            myParameter &= ",@CustomField5"
                        End If
                        If ml.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", ml.CustomField6)
                            myColumn &= ",CustomField6"
                            myParameter &= ",@CustomField6"
                        End If
                        If ml.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", ml.CustomField7)
                            myColumn &= ",CustomField7"
                            myParameter &= ",@CustomField7"
                        End If
                        If ml.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", ml.CustomField8)
                            myColumn &= ",CustomField8"
                            myParameter &= ",@CustomField8"
                        End If
                        If ml.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", ml.CustomField9)
                            myColumn &= ",CustomField9"
                            myParameter &= ",@CustomField9"
                        End If
                        If ml.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", ml.CustomField10)
                            myColumn &= ",CustomField10"
                            myParameter &= ",@CustomField10"
                        End If
                        If ml.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", ml.CustomField11)
                            myColumn &= ",CustomField11"
                            myParameter &= ",@CustomField11"
                        End If
                        If ml.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", ml.CustomField12)
                            myColumn &= ",CustomField12"
                            myParameter &= ",@CustomField12"
                        End If
                        If ml.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", ml.CustomField13)
                            myColumn &= ",CustomField13"
                            myParameter &= ",@CustomField13"
                        End If
                        If ml.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", ml.CustomField14)
                            myColumn &= ",CustomField14"
                            myParameter &= ",@CustomField14"
                        End If
                        If ml.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", ml.CustomField15)
                            myColumn &= ",CustomField15"
                            myParameter &= ",@CustomField15"
                        End If
                        ' UserData is the last column and placeholder. Any new block added after
                        ' it must also append its own comma.
                        If ml.UserData <> "" Then
                            ' UserData goes into both lists with a leading comma; TrimStart
                            ' removes it only if every earlier block was skipped.
                            .Parameters.AddWithValue("@UserData", ml.UserData)
                            myColumn &= ",UserData"
                            myParameter &= ",@UserData"
                        End If
                        ' With only TxnID and TxnDate present, the text becomes "INSERT INTO
                        ' salesreceipt ( TxnID,TxnDate ) VALUES ( @TxnID,@TxnDate )". Only column
                        ' names and placeholders enter the SQL text; values travel only as
                        ' parameters.
                        myInsertQuery &= myColumn.TrimStart(","c) & " ) VALUES ( " & myParameter.TrimStart(","c) & " )"
                        ' The connection is attached after the parameters. They are bound in the
                        ' order they were added when ExecuteNonQuery runs.
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = myInsertQuery
                    End With
                    ' If the insert fails, the catch below runs, gRowsAdded stays unchanged, and
                    ' the loop continues with the next receipt.
                    commandAccess.ExecuteNonQuery()
                    ' Dispose runs only after a successful insert. On failure, the catch disposes
                    ' the command instead.
                    commandAccess.Dispose()
                    ' Counted only after a successful insert, which keeps gRowsAdded plus
                    ' gRowsUpdated at or below gRecordSent.
                    gRowsAdded = gRowsAdded + 1
                End If

            Catch ex As Exception
                ' The command that was being built or run is disposed, releasing its parameters.
                ' The shared connection is left open for the next receipt.
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                ' The logged query is the statement text with placeholders, not the values. The
                ' TxnID in the message is what identifies the receipt.
                glog.LogEntry(gError, "Error Populating Access db. TxnID:" & ml.TxnID & ". " & myInsertQuery & " " & ex.Message, gMyName, False)
                ' Every failure in this pass is reported under the same table name and stage text.
                ' The exception message is the only thing that tells them apart.
                NewError(TableNameQB, "Populating Access", ex.Message, "")
            End Try
        Next
        ' The child passes run after the whole parent pass, for every receipt in the list. That
        ' includes receipts whose parent row failed to write.
        If gSupportSubTablesPopulate = True Then
            ' Second pass: plain line rows, one Try per receipt.
            For Each ml As SalesReceipt In _salesReceiptList
                ' A receipt with no lines gets only the delete call, in the Else branch below.
                ' Line rows already stored for that TxnID are removed and none are inserted.
                If ml.salesReceiptLineRetList.Count > 0 Then
                    ' Each receipt's lines get their own Try, so a failed line stops only that
                    ' receipt's lines and the loop continues with the next receipt.
                    Try
                        ' Cancel is checked again for each receipt that has lines. Receipts
                        ' already handled in this pass keep the rows they were given.
                        If gCancel = True Then
                            ' CancelEvent is raised before leaving, as in the parent pass.
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        ' Runs before any insert for this receipt, so its lines are rewritten
                        ' rather than added on top of earlier copies. An exception here skips
                        ' every line of this receipt.
                        DeleteChildRecordFromDB("salesreceiptlineret", ml.TxnID)
                        ' The status is raised once per receipt that has lines, not once per line.
                        RaiseEvent StatusEvent("Sending to database: SalesReceiptLineRet")
                        ' Progress restarts for each receipt. RecordEvent reports the line number
                        ' against this receipt's own line count, not against gtotalRecord.
                        Dim i As Long = 0
                        ' vRows is this receipt's line count, so a receipt with three lines
                        ' reports (1,3), (2,3) and (3,3).
                        Dim vRows As Long = ml.salesReceiptLineRetList.Count
                        For Each ld As SalesReceiptLineRet In ml.salesReceiptLineRetList
                            ' i starts at 0 and is raised before the event, so the first line
                            ' reports 1.
                            i = i + 1
                            ' Raised before the insert, so the event for the last line fires even
                            ' if that insert then fails.
                            RaiseEvent RecordEvent(i, vRows)
                            myColumn = ""
                            myParameter = ""
                            ' Each line gets its own statement and its own lists, so columns
                            ' present on one line do not leak into the next.
                            myInsertQuery = "INSERT INTO salesreceiptlineret ( "
                            ' A new command per line, so parameters from the previous line do not
                            ' remain in the positional list.
                            commandAccess = New OleDbCommand()
                            With commandAccess
                                ' On a freshly created command the parameter list is already
                                ' empty, so this Clear has no effect.
                                .Parameters.Clear()
                                ' TxnLineID is appended without a leading comma and must stay
                                ' first in this list.
                                If ld.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", ld.TxnLineID)
                                    myColumn &= "TxnLineID"
                                    ' When TxnLineID is empty, the next column starts with a
                                    ' comma. TrimStart later turns ",ItemRef_ListID,Quantity" into
                                    ' "ItemRef_ListID,Quantity".
                                    myParameter &= "@TxnLineID"
                                End If
                                If ld.ItemRef_ListID <> "" Then
                                    ' The item reference is stored as two independent columns.
                                    ' Either half can be missing.
                                    .Parameters.AddWithValue("@ItemRef_ListID", ld.ItemRef_ListID)
                                    myColumn &= ",ItemRef_ListID"
                                    myParameter &= ",@ItemRef_ListID"
                                End If
                                If ld.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", ld.ItemRef_FullName)
                                    myColumn &= ",ItemRef_FullName"
                                    myParameter &= ",@ItemRef_FullName"
                                End If
                                ' Desc is a reserved word in Access SQL (the sort keyword), so the
                                ' column is bracketed. The parameter name is free because binding
                                ' is positional.
                                If ld.Desc <> "" Then
                                    .Parameters.AddWithValue("@FooDesc", ld.Desc)
                                    myColumn &= ",[Desc]"
                                    myParameter &= ",@FooDesc"
                                End If
                                ' Quantity, Rate, RatePercent, Amount and TaxAmount go through
                                ' Convert.ToDecimal with the invariant culture. One unreadable
                                ' number aborts the rest of this receipt's lines.
                                If ld.Quantity <> "" Then
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(ld.Quantity, Globalization.CultureInfo.InvariantCulture))
                                    myColumn &= ",Quantity"
                                    myParameter &= ",@Quantity"
                                End If
                                If ld.UnitOfMeasure <> "" Then
                                    ' UnitOfMeasure is stored as text without checking it against
                                    ' the override set.
                                    .Parameters.AddWithValue("@UnitOfMeasure", ld.UnitOfMeasure)
                                    myColumn &= ",UnitOfMeasure"
                                    myParameter &= ",@UnitOfMeasure"
                                End If
                                If ld.OverrideUOMSetRef_ListID <> "" Then
                                    ' The override set pair is stored here even though
                                    ' BuildXml_AddRq leaves it out of an add request.
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", ld.OverrideUOMSetRef_ListID)
                                    myColumn &= ",OverrideUOMSetRef_ListID"
                                    myParameter &= ",@OverrideUOMSetRef_ListID"
                                End If
                                If ld.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", ld.OverrideUOMSetRef_FullName)
                                    myColumn &= ",OverrideUOMSetRef_FullName"
                                    myParameter &= ",@OverrideUOMSetRef_FullName"
                                End If
                                ' Rate and RatePercent are written independently. Whichever is
                                ' present is stored, and both are stored when both are present.
                                If ld.Rate <> "" Then
                                    .Parameters.AddWithValue("@Rate", Convert.ToDecimal(ld.Rate, Globalization.CultureInfo.InvariantCulture))
                                    myColumn &= ",Rate"
                                    myParameter &= ",@Rate"
                                End If
                                If ld.RatePercent <> "" Then
                                    .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(ld.RatePercent, Globalization.CultureInfo.InvariantCulture))
                                    myColumn &= ",RatePercent"
                                    myParameter &= ",@RatePercent"
                                End If
                                If ld.ClassRef_ListID <> "" Then
                                    ' The class reference is stored half by half, like the item
                                    ' reference.
                                    .Parameters.AddWithValue("@ClassRef_ListID", ld.ClassRef_ListID)
                                    myColumn &= ",ClassRef_ListID"
                                    myParameter &= ",@ClassRef_ListID"
                                End If
                                If ld.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", ld.ClassRef_FullName)
                                    myColumn &= ",ClassRef_FullName"
                                    myParameter &= ",@ClassRef_FullName"
                                End If
                                If ld.Amount <> "" Then
                                    ' The amount is not checked against Quantity times Rate.
                                    ' Quantity 2, Rate 10 and Amount 25 are stored as 2, 10 and
                                    ' 25.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(ld.Amount, Globalization.CultureInfo.InvariantCulture))
                                    myColumn &= ",Amount"
                                    myParameter &= ",@Amount"
                                End If
                                If ld.TaxAmount <> "" Then
                                    ' TaxAmount is stored here although neither request builder in
                                    ' SalesReceiptLineRet sends it.
                                    .Parameters.AddWithValue("@TaxAmount", Convert.ToDecimal(ld.TaxAmount, Globalization.CultureInfo.InvariantCulture))
                                    myColumn &= ",TaxAmount"
                                    myParameter &= ",@TaxAmount"
                                End If
                                If ld.InvSiteRef_ListID <> "" Then
                                    ' The site reference is stored whatever gQBVersion and the
                                    ' multi-location preference say. Those checks apply only when
                                    ' the request is built.
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", ld.InvSiteRef_ListID)
                                    myColumn &= ",InvSiteRef_ListID"
                                    myParameter &= ",@InvSiteRef_ListID"
                                End If
                                If ld.InvSiteRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", ld.InvSiteRef_FullName)
                                    myColumn &= ",InvSiteRef_FullName"
                                    myParameter &= ",@InvSiteRef_FullName"
                                End If
                                If ld.InvSiteLocRef_ListID <> "" Then
                                    ' The site location is stored under the same terms as the
                                    ' site, and independently of it.
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", ld.InvSiteLocRef_ListID)
                                    myColumn &= ",InvSiteLocRef_ListID"
                                    myParameter &= ",@InvSiteLocRef_ListID"
                                End If
                                If ld.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", ld.InvSiteLocRef_FullName)
                                    myColumn &= ",InvSiteLocRef_FullName"
                                    myParameter &= ",@InvSiteLocRef_FullName"
                                End If
                                If ld.SerialNumber <> "" Then
                                    ' Serial and lot numbers are stored as given, each only when
                                    ' non-empty.
                                    .Parameters.AddWithValue("@SerialNumber", ld.SerialNumber)
                                    myColumn &= ",SerialNumber"
                                    myParameter &= ",@SerialNumber"
                                End If
                                If ld.LotNumber <> "" Then
                                    .Parameters.AddWithValue("@LotNumber", ld.LotNumber)
                                    myColumn &= ",LotNumber"
                                    myParameter &= ",@LotNumber"
                                End If
                                ' ServiceDate is parsed as a date under the current culture, like
                                ' the receipt dates.
                                If ld.ServiceDate <> "" Then
                                    .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(ld.ServiceDate))
                                    myColumn &= ",ServiceDate"
                                    myParameter &= ",@ServiceDate"
                                End If
                                If ld.SalesTaxCodeRef_ListID <> "" Then
                                    ' The line's tax code reference is stored as an independent
                                    ' pair.
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", ld.SalesTaxCodeRef_ListID)
                                    myColumn &= ",SalesTaxCodeRef_ListID"
                                    myParameter &= ",@SalesTaxCodeRef_ListID"
                                End If
                                If ld.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", ld.SalesTaxCodeRef_FullName)
                                    myColumn &= ",SalesTaxCodeRef_FullName"
                                    myParameter &= ",@SalesTaxCodeRef_FullName"
                                End If
                                If ld.Other1 <> "" Then
                                    ' Other1 and Other2 are stored as text.
                                    .Parameters.AddWithValue("@Other1", ld.Other1)
                                    myColumn &= ",Other1"
                                    myParameter &= ",@Other1"
                                End If
                                If ld.Other2 <> "" Then
                                    .Parameters.AddWithValue("@Other2", ld.Other2)
                                    myColumn &= ",Other2"
                                    myParameter &= ",@Other2"
                                End If
                                If ld.CCTII_CreditCardNumber <> "" Then
                                    ' The card number on a line is stored exactly as given, like
                                    ' the receipt's.
                                    .Parameters.AddWithValue("@CCTII_CreditCardNumber", ld.CCTII_CreditCardNumber)
                                    myColumn &= ",CCTII_CreditCardNumber"
                                    myParameter &= ",@CCTII_CreditCardNumber"
                                End If
                                ' Integer card fields on a line follow the same Int32.Parse rules
                                ' as on the receipt.
                                If ld.CCTII_ExpirationMonth <> "" Then
                                    .Parameters.AddWithValue("@CCTII_ExpirationMonth", Int32.Parse(ld.CCTII_ExpirationMonth))
                                    myColumn &= ",CCTII_ExpirationMonth"
                                    myParameter &= ",@CCTII_ExpirationMonth"
                                End If
                                If ld.CCTII_ExpirationYear <> "" Then
                                    ' The year is parsed with Int32.Parse and has no range check.
                                    .Parameters.AddWithValue("@CCTII_ExpirationYear", Int32.Parse(ld.CCTII_ExpirationYear))
                                    myColumn &= ",CCTII_ExpirationYear"
                                    myParameter &= ",@CCTII_ExpirationYear"
                                End If
                                If ld.CCTII_NameOnCard <> "" Then
                                    .Parameters.AddWithValue("@CCTII_NameOnCard", ld.CCTII_NameOnCard)
                                    myColumn &= ",CCTII_NameOnCard"
                                    myParameter &= ",@CCTII_NameOnCard"
                                End If
                                If ld.CCTII_CreditCardAddress <> "" Then
                                    .Parameters.AddWithValue("@CCTII_CreditCardAddress", ld.CCTII_CreditCardAddress)
                                    myColumn &= ",CCTII_CreditCardAddress"
                                    myParameter &= ",@CCTII_CreditCardAddress"
                                End If
                                If ld.CCTII_CreditCardPostalCode <> "" Then
                                    .Parameters.AddWithValue("@CCTII_CreditCardPostalCode", ld.CCTII_CreditCardPostalCode)
                                    myColumn &= ",CCTII_CreditCardPostalCode"
                                    myParameter &= ",@CCTII_CreditCardPostalCode"
                                End If
                                If ld.CCTII_CommercialCardCode <> "" Then
                                    .Parameters.AddWithValue("@CCTII_CommercialCardCode", ld.CCTII_CommercialCardCode)
                                    myColumn &= ",CCTII_CommercialCardCode"
                                    myParameter &= ",@CCTII_CommercialCardCode"
                                End If
                                If ld.CCTII_TransactionMode <> "" Then
                                    .Parameters.AddWithValue("@CCTII_TransactionMode", ld.CCTII_TransactionMode)
                                    myColumn &= ",CCTII_TransactionMode"
                                    myParameter &= ",@CCTII_TransactionMode"
                                End If
                                If ld.CCTII_CreditCardTxnType <> "" Then
                                    .Parameters.AddWithValue("@CCTII_CreditCardTxnType", ld.CCTII_CreditCardTxnType)
                                    myColumn &= ",CCTII_CreditCardTxnType"
                                    myParameter &= ",@CCTII_CreditCardTxnType"
                                End If
                                If ld.CCTRI_ResultCode <> "" Then
                                    ' The line's result code must be whole-number text, or the
                                    ' rest of the receipt's lines are skipped.
                                    .Parameters.AddWithValue("@CCTRI_ResultCode", Int32.Parse(ld.CCTRI_ResultCode))
                                    myColumn &= ",CCTRI_ResultCode"
                                    myParameter &= ",@CCTRI_ResultCode"
                                End If
                                If ld.CCTRI_ResultMessage <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_ResultMessage", ld.CCTRI_ResultMessage)
                                    myColumn &= ",CCTRI_ResultMessage"
                                    myParameter &= ",@CCTRI_ResultMessage"
                                End If
                                If ld.CCTRI_CreditCardTransID <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_CreditCardTransID", ld.CCTRI_CreditCardTransID)
                                    myColumn &= ",CCTRI_CreditCardTransID"
                                    myParameter &= ",@CCTRI_CreditCardTransID"
                                End If
                                If ld.CCTRI_MerchantAccountNumber <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", ld.CCTRI_MerchantAccountNumber)
                                    myColumn &= ",CCTRI_MerchantAccountNumber"
                                    myParameter &= ",@CCTRI_MerchantAccountNumber"
                                End If
                                If ld.CCTRI_AuthorizationCode <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_AuthorizationCode", ld.CCTRI_AuthorizationCode)
                                    myColumn &= ",CCTRI_AuthorizationCode"
                                    myParameter &= ",@CCTRI_AuthorizationCode"
                                End If
                                If ld.CCTRI_AVSStreet <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_AVSStreet", ld.CCTRI_AVSStreet)
                                    myColumn &= ",CCTRI_AVSStreet"
                                    myParameter &= ",@CCTRI_AVSStreet"
                                End If
                                If ld.CCTRI_AVSZip <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_AVSZip", ld.CCTRI_AVSZip)
                                    myColumn &= ",CCTRI_AVSZip"
                                    myParameter &= ",@CCTRI_AVSZip"
                                End If
                                If ld.CCTRI_CardSecurityCodeMatch <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", ld.CCTRI_CardSecurityCodeMatch)
                                    myColumn &= ",CCTRI_CardSecurityCodeMatch"
                                    myParameter &= ",@CCTRI_CardSecurityCodeMatch"
                                End If
                                If ld.CCTRI_ReconBatchID <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_ReconBatchID", ld.CCTRI_ReconBatchID)
                                    myColumn &= ",CCTRI_ReconBatchID"
                                    myParameter &= ",@CCTRI_ReconBatchID"
                                End If
                                If ld.CCTRI_PaymentGroupingCode <> "" Then
                                    ' The grouping code follows the same integer rule.
                                    .Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Int32.Parse(ld.CCTRI_PaymentGroupingCode))
                                    myColumn &= ",CCTRI_PaymentGroupingCode"
                                    myParameter &= ",@CCTRI_PaymentGroupingCode"
                                End If
                                If ld.CCTRI_PaymentStatus <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_PaymentStatus", ld.CCTRI_PaymentStatus)
                                    myColumn &= ",CCTRI_PaymentStatus"
                                    myParameter &= ",@CCTRI_PaymentStatus"
                                End If
                                If ld.CCTRI_TxnAuthorizationTime <> "" Then
                                    ' The authorization time is parsed as a date under the current
                                    ' culture.
                                    .Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(ld.CCTRI_TxnAuthorizationTime))
                                    myColumn &= ",CCTRI_TxnAuthorizationTime"
                                    myParameter &= ",@CCTRI_TxnAuthorizationTime"
                                End If
                                If ld.CCTRI_TxnAuthorizationStamp <> "" Then
                                    ' The stamp must fit in Int32, as on the receipt.
                                    .Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Int32.Parse(ld.CCTRI_TxnAuthorizationStamp))
                                    myColumn &= ",CCTRI_TxnAuthorizationStamp"
                                    myParameter &= ",@CCTRI_TxnAuthorizationStamp"
                                End If
                                If ld.CCTRI_ClientTransID <> "" Then
                                    .Parameters.AddWithValue("@CCTRI_ClientTransID", ld.CCTRI_ClientTransID)
                                    myColumn &= ",CCTRI_ClientTransID"
                                    myParameter &= ",@CCTRI_ClientTransID"
                                End If
                                If ld.CustomField1 <> "" Then
                                    ' All fifteen custom fields are stored, although the request
                                    ' builders never send them.
                                    .Parameters.AddWithValue("@CustomField1", ld.CustomField1)
                                    myColumn &= ",CustomField1"
                                    myParameter &= ",@CustomField1"
                                End If
                                If ld.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", ld.CustomField2)
                                    myColumn &= ",CustomField2"
                                    myParameter &= ",@CustomField2"
                                End If
                                If ld.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", ld.CustomField3)
                                    myColumn &= ",CustomField3"
                                    myParameter &= ",@CustomField3"
                                End If
                                If ld.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", ld.CustomField4)
                                    myColumn &= ",CustomField4"
                                    myParameter &= ",@CustomField4"
                                End If
                                If ld.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", ld.CustomField5)
                                    myColumn &= ",CustomField5"
                                    myParameter &= ",@CustomField5"
                                End If
                                If ld.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", ld.CustomField6)
                                    myColumn &= ",CustomField6"
                                    myParameter &= ",@CustomField6"
                                End If
                                If ld.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", ld.CustomField7)
                                    myColumn &= ",CustomField7"
                                    myParameter &= ",@CustomField7"
                                End If
                                If ld.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", ld.CustomField8)
                                    myColumn &= ",CustomField8"
                                    myParameter &= ",@CustomField8"
                                End If
                                If ld.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", ld.CustomField9)
                                    myColumn &= ",CustomField9"
                                    myParameter &= ",@CustomField9"
                                End If
                                If ld.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", ld.CustomField10)
                                    myColumn &= ",CustomField10"
                                    myParameter &= ",@CustomField10"
                                End If
                                If ld.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", ld.CustomField11)
                                    myColumn &= ",CustomField11"
                                    myParameter &= ",@CustomField11"
                                End If
                                If ld.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", ld.CustomField12)
                                    myColumn &= ",CustomField12"
                                    myParameter &= ",@CustomField12"
                                End If
                                If ld.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", ld.CustomField13)
                                    myColumn &= ",CustomField13"
                                    myParameter &= ",@CustomField13"
                                End If
                                If ld.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", ld.CustomField14)
                                    myColumn &= ",CustomField14"
                                    myParameter &= ",@CustomField14"
                                End If
                                If ld.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", ld.CustomField15)
                                    myColumn &= ",CustomField15"
                                    myParameter &= ",@CustomField15"
                                End If
                                ' The parent keys come from the line object itself. This code
                                ' never copies ml.TxnID into them, so a line with an empty
                                ' PARENT_IDKEY is stored without a parent key.
                                If ld.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", ld.PARENT_IDKEY)
                                    myColumn &= ",PARENT_IDKEY"
                                    myParameter &= ",@PARENT_IDKEY"
                                End If
                                If ld.GroupPARENT_IDKEY <> "" Then
                                    ' GroupPARENT_IDKEY is written only when the line object
                                    ' carries it. Nothing in this pass fills it in.
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", ld.GroupPARENT_IDKEY)
                                    myColumn &= ",GroupPARENT_IDKEY"
                                    myParameter &= ",@GroupPARENT_IDKEY"
                                End If
                                ' -1 marks a missing sequence number. Any other value is sent as
                                ' text, for example 3 goes as "3", and the provider converts it to
                                ' the column's type.
                                If ld.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", ld.SeqNum.ToString)
                                    myColumn &= ",SeqNum"
                                    myParameter &= ",@SeqNum"
                                End If
                                ' The statement shape matches the receipt insert: columns and
                                ' placeholders in the same order, with TxnLineID first.
                                myInsertQuery &= myColumn.TrimStart(","c) & " ) VALUES ( " & myParameter.TrimStart(","c) & " )"
                                ' All line inserts share oConnAccess, and each runs as its own
                                ' statement.
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = myInsertQuery
                            End With
                            ' Each line is a separate statement. If one fails, control jumps to
                            ' the catch: earlier lines of this receipt stay written, and later
                            ' ones are not written.
                            commandAccess.ExecuteNonQuery()
                            ' The command is disposed per line, so each iteration starts from a
                            ' fresh command.
                            commandAccess.Dispose()
                        Next
                    Catch ex As Exception
                        ' The delete for this receipt has already run. A failure therefore leaves
                        ' only the lines written before it: a receipt of five lines that fails on
                        ' the third ends with two line rows.
                        If commandAccess IsNot Nothing Then commandAccess.Dispose()
                        ' myInsertQuery holds the text for the line that failed, or for the last
                        ' line built if the failure came from the delete or the cancel check.
                        glog.LogEntry(gError, "Error Populating Access db. TxnID:" & ml.TxnID & ". " & myInsertQuery & " " & ex.Message, gMyName, False)
                        ' Line failures are reported with the same table name and stage text as
                        ' receipt failures.
                        NewError(TableNameQB, "Populating Access", ex.Message, "")
                    End Try
                Else
                    ' This delete sits outside any Try in this method. An exception from it leaves
                    ' AccessPopulate, and the remaining receipts get no line or group work in this
                    ' call.
                    DeleteChildRecordFromDB("salesreceiptlineret", ml.TxnID)
                End If
            Next
            ' Third pass: line groups, with the lines nested inside each group.
            For Each ml As SalesReceipt In _salesReceiptList
                ' As with plain lines, a receipt without groups gets only the group-row delete
                ' and no inserts in this pass.
                If ml.salesReceiptLineGroupRetList.Count > 0 Then
                    ' Each receipt's groups, and the lines nested in them, share one Try. A
                    ' failure ends that receipt's group work, and the loop moves on to the next
                    ' receipt.
                    Try
                        ' A cancel here leaves every receipt after this one without its group
                        ' rows.
                        If gCancel = True Then
                            ' CancelEvent is raised before leaving, as in the earlier passes.
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        ' Group rows are cleared by receipt TxnID before any are inserted, so a
                        ' group that no longer exists in the source does not remain.
                        DeleteChildRecordFromDB("salesreceiptlinegroupret", ml.TxnID)
                        ' The status text switches to the group table, once per receipt that has
                        ' groups.
                        RaiseEvent StatusEvent("Sending to database: SalesReceiptLineGroupRet")
                        ' Progress covers group rows only. Nested lines raise no RecordEvent, so a
                        ' group with many lines shows as a single step.
                        Dim i As Long = 0
                        ' vRows counts this receipt's groups, so two groups report (1,2) and
                        ' (2,2).
                        Dim vRows As Long = ml.salesReceiptLineGroupRetList.Count
                        For Each ld As SalesReceiptLineGroupRet In ml.salesReceiptLineGroupRetList
                            ' i is raised before the event, so the first group reports 1.
                            i = i + 1
                            RaiseEvent RecordEvent(i, vRows)
                            ' These lists are cleared per group. The nested-line loop below clears
                            ' them again for each line.
                            myColumn = ""
                            myParameter = ""
                            ' Group rows go to their own table. Their nested lines go to
                            ' salesreceiptlineret together with the plain lines.
                            myInsertQuery = "INSERT INTO salesreceiptlinegroupret ( "
                            ' A new command per group keeps parameters from the previous group, or
                            ' from its nested lines, out of the positional list.
                            commandAccess = New OleDbCommand()
                            With commandAccess
                                .Parameters.Clear()
                                ' TxnLineID is the first column without a comma. Its value is also
                                ' the key used below to clear and rewrite this group's nested
                                ' lines.
                                If ld.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", ld.TxnLineID)
                                    myColumn &= "TxnLineID"
                                    myParameter &= "@TxnLineID"
                                End If
                                If ld.ItemGroupRef_ListID <> "" Then
                                    ' The item group reference is stored as two independent
                                    ' columns.
                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", ld.ItemGroupRef_ListID)
                                    myColumn &= ",ItemGroupRef_ListID"
                                    myParameter &= ",@ItemGroupRef_ListID"
                                End If
                                If ld.ItemGroupRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", ld.ItemGroupRef_FullName)
                                    myColumn &= ",ItemGroupRef_FullName"
                                    myParameter &= ",@ItemGroupRef_FullName"
                                End If
                                ' [Desc] is bracketed for the same reserved-word reason as on
                                ' plain lines.
                                If ld.Desc <> "" Then
                                    .Parameters.AddWithValue("@FooDesc", ld.Desc)
                                    myColumn &= ",[Desc]"
                                    myParameter &= ",@FooDesc"
                                End If
                                If ld.Quantity <> "" Then
                                    ' The group quantity is parsed with the invariant culture,
                                    ' like the line quantities.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(ld.Quantity, Globalization.CultureInfo.InvariantCulture))
                                    myColumn &= ",Quantity"
                                    myParameter &= ",@Quantity"
                                End If
                                If ld.UnitOfMeasure <> "" Then
                                    ' The group's unit of measure is stored as text.
                                    .Parameters.AddWithValue("@UnitOfMeasure", ld.UnitOfMeasure)
                                    myColumn &= ",UnitOfMeasure"
                                    myParameter &= ",@UnitOfMeasure"
                                End If
                                If ld.OverrideUOMSetRef_ListID <> "" Then
                                    ' The group's override set pair is stored half by half.
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", ld.OverrideUOMSetRef_ListID)
                                    myColumn &= ",OverrideUOMSetRef_ListID"
                                    myParameter &= ",@OverrideUOMSetRef_ListID"
                                End If
                                If ld.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", ld.OverrideUOMSetRef_FullName)
                                    myColumn &= ",OverrideUOMSetRef_FullName"
                                    myParameter &= ",@OverrideUOMSetRef_FullName"
                                End If
                                ' Convert.ToBoolean accepts "true" or "false" only. Any other text
                                ' aborts this receipt's remaining groups.
                                If ld.IsPrintItemsInGroup <> "" Then
                                    .Parameters.AddWithValue("@IsPrintItemsInGroup", Convert.ToBoolean(ld.IsPrintItemsInGroup))
                                    myColumn &= ",IsPrintItemsInGroup"
                                    myParameter &= ",@IsPrintItemsInGroup"
                                End If
                                ' The group total is written as given. It is not recomputed from
                                ' the nested line amounts.
                                If ld.TotalAmount <> "" Then
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(ld.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                                    myColumn &= ",TotalAmount"
                                    myParameter &= ",@TotalAmount"
                                End If
                                If ld.ServiceDate <> "" Then
                                    ' The group's service date is parsed as a date under the
                                    ' current culture.
                                    .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(ld.ServiceDate))
                                    myColumn &= ",ServiceDate"
                                    myParameter &= ",@ServiceDate"
                                End If
                                If ld.CustomField1 <> "" Then
                                    ' The group's custom fields are stored as text, each only when
                                    ' non-empty.
                                    .Parameters.AddWithValue("@CustomField1", ld.CustomField1)
                                    myColumn &= ",CustomField1"
                                    myParameter &= ",@CustomField1"
                                End If
                                If ld.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", ld.CustomField2)
                                    myColumn &= ",CustomField2"
                                    myParameter &= ",@CustomField2"
                                End If
                                If ld.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", ld.CustomField3)
                                    myColumn &= ",CustomField3"
                                    myParameter &= ",@CustomField3"
                                End If
                                If ld.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", ld.CustomField4)
                                    myColumn &= ",CustomField4"
                                    myParameter &= ",@CustomField4"
                                End If
                                If ld.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", ld.CustomField5)
                                    myColumn &= ",CustomField5"
                                    myParameter &= ",@CustomField5"
                                End If
                                If ld.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", ld.CustomField6)
                                    myColumn &= ",CustomField6"
                                    myParameter &= ",@CustomField6"
                                End If
                                If ld.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", ld.CustomField7)
                                    myColumn &= ",CustomField7"
                                    myParameter &= ",@CustomField7"
                                End If
                                If ld.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", ld.CustomField8)
                                    myColumn &= ",CustomField8"
                                    myParameter &= ",@CustomField8"
                                End If
                                If ld.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", ld.CustomField9)
                                    myColumn &= ",CustomField9"
                                    myParameter &= ",@CustomField9"
                                End If
                                If ld.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", ld.CustomField10)
                                    myColumn &= ",CustomField10"
                                    myParameter &= ",@CustomField10"
                                End If
                                If ld.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", ld.CustomField11)
                                    myColumn &= ",CustomField11"
                                    myParameter &= ",@CustomField11"
                                End If
                                If ld.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", ld.CustomField12)
                                    myColumn &= ",CustomField12"
                                    myParameter &= ",@CustomField12"
                                End If
                                If ld.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", ld.CustomField13)
                                    myColumn &= ",CustomField13"
                                    myParameter &= ",@CustomField13"
                                End If
                                If ld.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", ld.CustomField14)
                                    myColumn &= ",CustomField14"
                                    myParameter &= ",@CustomField14"
                                End If
                                If ld.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", ld.CustomField15)
                                    myColumn &= ",CustomField15"
                                    myParameter &= ",@CustomField15"
                                End If
                                ' The group's parent keys come from the group object, not from
                                ' ml.TxnID.
                                If ld.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", ld.PARENT_IDKEY)
                                    myColumn &= ",PARENT_IDKEY"
                                    myParameter &= ",@PARENT_IDKEY"
                                End If
                                If ld.GroupPARENT_IDKEY <> "" Then
                                    ' The group row's GroupPARENT_IDKEY comes from the group
                                    ' object and is written only when non-empty.
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", ld.GroupPARENT_IDKEY)
                                    myColumn &= ",GroupPARENT_IDKEY"
                                    myParameter &= ",@GroupPARENT_IDKEY"
                                End If
                                ' -1 again means no sequence number, and other values are sent as
                                ' text.
                                If ld.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", ld.SeqNum.ToString)
                                    myColumn &= ",SeqNum"
                                    myParameter &= ",@SeqNum"
                                End If
                                ' For example, a group with only TxnLineID and
                                ' ItemGroupRef_FullName gives "INSERT INTO
                                ' salesreceiptlinegroupret ( TxnLineID,ItemGroupRef_FullName )
                                ' VALUES ( @TxnLineID,@ItemGroupRef_FullName )".
                                myInsertQuery &= myColumn.TrimStart(","c) & " ) VALUES ( " & myParameter.TrimStart(","c) & " )"
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = myInsertQuery
                            End With
                            ' The group row is inserted before its nested lines. A failure here
                            ' skips the lines of this group and all groups after it in the same
                            ' receipt.
                            commandAccess.ExecuteNonQuery()
                            ' The group command is disposed before the nested lines are built, and
                            ' commandAccess is then reused for them.
                            commandAccess.Dispose()
                            'start sub level of a txn
                            DeleteChildRecordFromDB("salesreceiptlineret", ld.TxnLineID)
                            ' The delete just above this loop uses the group's TxnLineID, not the
                            ' receipt's TxnID, and it runs even when the group has no nested
                            ' lines. Nested lines are written right after their group, inside the
                            ' same Try.
                            For Each lm As SalesReceiptLineRet In ld.salesReceiptLineRetList
                                ' The lists are cleared for each nested line, so columns from the
                                ' group row or from an earlier line are not carried over.
                                myColumn = ""
                                myParameter = ""
                                ' A fresh statement and fresh lists for each nested line, built
                                ' exactly like a plain line row.
                                myInsertQuery = "INSERT INTO salesreceiptlineret ( "
                                ' From here on, commandAccess refers to the nested-line command,
                                ' so the catch disposes this one if a nested insert fails.
                                commandAccess = New OleDbCommand()
                                With commandAccess
                                    .Parameters.Clear()
                                    ' TxnLineID stays first and carries no comma here as well.
                                    If lm.TxnLineID <> "" Then
                                        ' The nested line's TxnLineID leads the column list, and
                                        ' TrimStart covers the case where it is empty.
                                        .Parameters.AddWithValue("@TxnLineID", lm.TxnLineID)
                                        myColumn &= "TxnLineID"
                                        myParameter &= "@TxnLineID"
                                    End If
                                    If lm.ItemRef_ListID <> "" Then
                                        ' The nested item reference is stored as two independent
                                        ' columns.
                                        .Parameters.AddWithValue("@ItemRef_ListID", lm.ItemRef_ListID)
                                        myColumn &= ",ItemRef_ListID"
                                        myParameter &= ",@ItemRef_ListID"
                                    End If
                                    If lm.ItemRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", lm.ItemRef_FullName)
                                        myColumn &= ",ItemRef_FullName"
                                        myParameter &= ",@ItemRef_FullName"
                                    End If
                                    ' The bracketed [Desc] and the positional binding work exactly
                                    ' as in the plain line pass.
                                    If lm.Desc <> "" Then
                                        .Parameters.AddWithValue("@FooDesc", lm.Desc)
                                        myColumn &= ",[Desc]"
                                        myParameter &= ",@FooDesc"
                                    End If
                                    ' Decimal fields on nested lines use the same invariant-culture
                                    ' parsing as plain lines.
                                    If lm.Quantity <> "" Then
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(lm.Quantity, Globalization.CultureInfo.InvariantCulture))
                                        myColumn &= ",Quantity"
                                        myParameter &= ",@Quantity"
                                    End If
                                    If lm.UnitOfMeasure <> "" Then
                                        ' The nested unit of measure is stored as text.
                                        .Parameters.AddWithValue("@UnitOfMeasure", lm.UnitOfMeasure)
                                        myColumn &= ",UnitOfMeasure"
                                        myParameter &= ",@UnitOfMeasure"
                                    End If
                                    If lm.OverrideUOMSetRef_ListID <> "" Then
                                        ' The nested override set pair is stored as given.
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", lm.OverrideUOMSetRef_ListID)
                                        myColumn &= ",OverrideUOMSetRef_ListID"
                                        myParameter &= ",@OverrideUOMSetRef_ListID"
                                    End If
                                    If lm.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", lm.OverrideUOMSetRef_FullName)
                                        myColumn &= ",OverrideUOMSetRef_FullName"
                                        myParameter &= ",@OverrideUOMSetRef_FullName"
                                    End If
                                    If lm.Rate <> "" Then
                                        ' The nested rate is parsed with the invariant culture and
                                        ' is independent of RatePercent.
                                        .Parameters.AddWithValue("@Rate", Convert.ToDecimal(lm.Rate, Globalization.CultureInfo.InvariantCulture))
                                        myColumn &= ",Rate"
                                        myParameter &= ",@Rate"
                                    End If
                                    If lm.RatePercent <> "" Then
                                        .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(lm.RatePercent, Globalization.CultureInfo.InvariantCulture))
                                        myColumn &= ",RatePercent"
                                        myParameter &= ",@RatePercent"
                                    End If
                                    If lm.ClassRef_ListID <> "" Then
                                        ' The nested class reference is stored half by half.
                                        .Parameters.AddWithValue("@ClassRef_ListID", lm.ClassRef_ListID)
                                        myColumn &= ",ClassRef_ListID"
                                        myParameter &= ",@ClassRef_ListID"
                                    End If
                                    If lm.ClassRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", lm.ClassRef_FullName)
                                        myColumn &= ",ClassRef_FullName"
                                        myParameter &= ",@ClassRef_FullName"
                                    End If
                                    If lm.Amount <> "" Then
                                        ' The nested amount is stored as given, not recomputed
                                        ' from quantity and rate.
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(lm.Amount, Globalization.CultureInfo.InvariantCulture))
                                        myColumn &= ",Amount"
                                        myParameter &= ",@Amount"
                                    End If
                                    If lm.TaxAmount <> "" Then
                                        ' The nested tax amount is stored under the same decimal
                                        ' rules.
                                        .Parameters.AddWithValue("@TaxAmount", Convert.ToDecimal(lm.TaxAmount, Globalization.CultureInfo.InvariantCulture))
                                        myColumn &= ",TaxAmount"
                                        myParameter &= ",@TaxAmount"
                                    End If
                                    If lm.InvSiteRef_ListID <> "" Then
                                        ' The nested site reference is stored regardless of the
                                        ' request-side version check.
                                        .Parameters.AddWithValue("@InvSiteRef_ListID", lm.InvSiteRef_ListID)
                                        myColumn &= ",InvSiteRef_ListID"
                                        myParameter &= ",@InvSiteRef_ListID"
                                    End If
                                    If lm.InvSiteRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_FullName", lm.InvSiteRef_FullName)
                                        myColumn &= ",InvSiteRef_FullName"
                                        myParameter &= ",@InvSiteRef_FullName"
                                    End If
                                    If lm.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", lm.InvSiteLocRef_ListID)
                                        myColumn &= ",InvSiteLocRef_ListID"
                                        myParameter &= ",@InvSiteLocRef_ListID"
                                    End If
                                    If lm.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", lm.InvSiteLocRef_FullName)
                                        myColumn &= ",InvSiteLocRef_FullName"
                                        myParameter &= ",@InvSiteLocRef_FullName"
                                    End If
                                    If lm.SerialNumber <> "" Then
                                        ' Serial and lot numbers on nested lines are stored as
                                        ' text.
                                        .Parameters.AddWithValue("@SerialNumber", lm.SerialNumber)
                                        myColumn &= ",SerialNumber"
                                        myParameter &= ",@SerialNumber"
                                    End If
                                    If lm.LotNumber <> "" Then
                                        .Parameters.AddWithValue("@LotNumber", lm.LotNumber)
                                        myColumn &= ",LotNumber"
                                        myParameter &= ",@LotNumber"
                                    End If
                                    If lm.ServiceDate <> "" Then
                                        ' The nested service date is parsed under the current
                                        ' culture.
                                        .Parameters.AddWithValue("@ServiceDate", Convert.ToDateTime(lm.ServiceDate))
                                        myColumn &= ",ServiceDate"
                                        myParameter &= ",@ServiceDate"
                                    End If
                                    If lm.SalesTaxCodeRef_ListID <> "" Then
                                        ' The nested tax code reference is stored half by half.
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", lm.SalesTaxCodeRef_ListID)
                                        myColumn &= ",SalesTaxCodeRef_ListID"
                                        myParameter &= ",@SalesTaxCodeRef_ListID"
                                    End If
                                    If lm.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", lm.SalesTaxCodeRef_FullName)
                                        myColumn &= ",SalesTaxCodeRef_FullName"
                                        myParameter &= ",@SalesTaxCodeRef_FullName"
                                    End If
                                    If lm.Other1 <> "" Then
                                        ' Other1 and Other2 on nested lines are stored as text.
                                        .Parameters.AddWithValue("@Other1", lm.Other1)
                                        myColumn &= ",Other1"
                                        myParameter &= ",@Other1"
                                    End If
                                    If lm.Other2 <> "" Then
                                        .Parameters.AddWithValue("@Other2", lm.Other2)
                                        myColumn &= ",Other2"
                                        myParameter &= ",@Other2"
                                    End If
                                    If lm.CCTII_CreditCardNumber <> "" Then
                                        ' The nested card number is stored exactly as given.
                                        .Parameters.AddWithValue("@CCTII_CreditCardNumber", lm.CCTII_CreditCardNumber)
                                        myColumn &= ",CCTII_CreditCardNumber"
                                        myParameter &= ",@CCTII_CreditCardNumber"
                                    End If
                                    If lm.CCTII_ExpirationMonth <> "" Then
                                        ' The nested expiration month uses Int32.Parse and has no
                                        ' range check.
                                        .Parameters.AddWithValue("@CCTII_ExpirationMonth", Int32.Parse(lm.CCTII_ExpirationMonth))
                                        myColumn &= ",CCTII_ExpirationMonth"
                                        myParameter &= ",@CCTII_ExpirationMonth"
                                    End If
                                    If lm.CCTII_ExpirationYear <> "" Then
                                        .Parameters.AddWithValue("@CCTII_ExpirationYear", Int32.Parse(lm.CCTII_ExpirationYear))
                                        myColumn &= ",CCTII_ExpirationYear"
                                        myParameter &= ",@CCTII_ExpirationYear"
                                    End If
                                    If lm.CCTII_NameOnCard <> "" Then
                                        .Parameters.AddWithValue("@CCTII_NameOnCard", lm.CCTII_NameOnCard)
                                        myColumn &= ",CCTII_NameOnCard"
                                        myParameter &= ",@CCTII_NameOnCard"
                                    End If
                                    If lm.CCTII_CreditCardAddress <> "" Then
                                        .Parameters.AddWithValue("@CCTII_CreditCardAddress", lm.CCTII_CreditCardAddress)
                                        myColumn &= ",CCTII_CreditCardAddress"
                                        myParameter &= ",@CCTII_CreditCardAddress"
                                    End If
                                    If lm.CCTII_CreditCardPostalCode <> "" Then
                                        .Parameters.AddWithValue("@CCTII_CreditCardPostalCode", lm.CCTII_CreditCardPostalCode)
                                        myColumn &= ",CCTII_CreditCardPostalCode"
                                        myParameter &= ",@CCTII_CreditCardPostalCode"
                                    End If
                                    If lm.CCTII_CommercialCardCode <> "" Then
                                        .Parameters.AddWithValue("@CCTII_CommercialCardCode", lm.CCTII_CommercialCardCode)
                                        myColumn &= ",CCTII_CommercialCardCode"
                                        myParameter &= ",@CCTII_CommercialCardCode"
                                    End If
                                    If lm.CCTII_TransactionMode <> "" Then
                                        .Parameters.AddWithValue("@CCTII_TransactionMode", lm.CCTII_TransactionMode)
                                        myColumn &= ",CCTII_TransactionMode"
                                        myParameter &= ",@CCTII_TransactionMode"
                                    End If
                                    If lm.CCTII_CreditCardTxnType <> "" Then
                                        .Parameters.AddWithValue("@CCTII_CreditCardTxnType", lm.CCTII_CreditCardTxnType)
                                        myColumn &= ",CCTII_CreditCardTxnType"
                                        myParameter &= ",@CCTII_CreditCardTxnType"
                                    End If
                                    If lm.CCTRI_ResultCode <> "" Then
                                        ' The nested result code must be whole-number text.
                                        .Parameters.AddWithValue("@CCTRI_ResultCode", Int32.Parse(lm.CCTRI_ResultCode))
                                        myColumn &= ",CCTRI_ResultCode"
                                        myParameter &= ",@CCTRI_ResultCode"
                                    End If
                                    If lm.CCTRI_ResultMessage <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_ResultMessage", lm.CCTRI_ResultMessage)
                                        myColumn &= ",CCTRI_ResultMessage"
                                        myParameter &= ",@CCTRI_ResultMessage"
                                    End If
                                    If lm.CCTRI_CreditCardTransID <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_CreditCardTransID", lm.CCTRI_CreditCardTransID)
                                        myColumn &= ",CCTRI_CreditCardTransID"
                                        myParameter &= ",@CCTRI_CreditCardTransID"
                                    End If
                                    If lm.CCTRI_MerchantAccountNumber <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_MerchantAccountNumber", lm.CCTRI_MerchantAccountNumber)
                                        myColumn &= ",CCTRI_MerchantAccountNumber"
                                        myParameter &= ",@CCTRI_MerchantAccountNumber"
                                    End If
                                    If lm.CCTRI_AuthorizationCode <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_AuthorizationCode", lm.CCTRI_AuthorizationCode)
                                        myColumn &= ",CCTRI_AuthorizationCode"
                                        myParameter &= ",@CCTRI_AuthorizationCode"
                                    End If
                                    If lm.CCTRI_AVSStreet <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_AVSStreet", lm.CCTRI_AVSStreet)
                                        myColumn &= ",CCTRI_AVSStreet"
                                        myParameter &= ",@CCTRI_AVSStreet"
                                    End If
                                    If lm.CCTRI_AVSZip <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_AVSZip", lm.CCTRI_AVSZip)
                                        myColumn &= ",CCTRI_AVSZip"
                                        myParameter &= ",@CCTRI_AVSZip"
                                    End If
                                    If lm.CCTRI_CardSecurityCodeMatch <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_CardSecurityCodeMatch", lm.CCTRI_CardSecurityCodeMatch)
                                        myColumn &= ",CCTRI_CardSecurityCodeMatch"
                                        myParameter &= ",@CCTRI_CardSecurityCodeMatch"
                                    End If
                                    If lm.CCTRI_ReconBatchID <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_ReconBatchID", lm.CCTRI_ReconBatchID)
                                        myColumn &= ",CCTRI_ReconBatchID"
                                        myParameter &= ",@CCTRI_ReconBatchID"
                                    End If
                                    If lm.CCTRI_PaymentGroupingCode <> "" Then
                                        ' The nested grouping code follows the same integer rule.
                                        .Parameters.AddWithValue("@CCTRI_PaymentGroupingCode", Int32.Parse(lm.CCTRI_PaymentGroupingCode))
                                        myColumn &= ",CCTRI_PaymentGroupingCode"
                                        myParameter &= ",@CCTRI_PaymentGroupingCode"
                                    End If
                                    If lm.CCTRI_PaymentStatus <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_PaymentStatus", lm.CCTRI_PaymentStatus)
                                        myColumn &= ",CCTRI_PaymentStatus"
                                        myParameter &= ",@CCTRI_PaymentStatus"
                                    End If
                                    If lm.CCTRI_TxnAuthorizationTime <> "" Then
                                        ' The nested authorization time is parsed as a date.
                                        .Parameters.AddWithValue("@CCTRI_TxnAuthorizationTime", Convert.ToDateTime(lm.CCTRI_TxnAuthorizationTime))
                                        myColumn &= ",CCTRI_TxnAuthorizationTime"
                                        myParameter &= ",@CCTRI_TxnAuthorizationTime"
                                    End If
                                    If lm.CCTRI_TxnAuthorizationStamp <> "" Then
                                        ' The nested stamp must fit in Int32.
                                        .Parameters.AddWithValue("@CCTRI_TxnAuthorizationStamp", Int32.Parse(lm.CCTRI_TxnAuthorizationStamp))
                                        myColumn &= ",CCTRI_TxnAuthorizationStamp"
                                        myParameter &= ",@CCTRI_TxnAuthorizationStamp"
                                    End If
                                    If lm.CCTRI_ClientTransID <> "" Then
                                        .Parameters.AddWithValue("@CCTRI_ClientTransID", lm.CCTRI_ClientTransID)
                                        myColumn &= ",CCTRI_ClientTransID"
                                        myParameter &= ",@CCTRI_ClientTransID"
                                    End If
                                    If lm.CustomField1 <> "" Then
                                        ' The nested custom fields are stored as text, each only
                                        ' when non-empty.
                                        .Parameters.AddWithValue("@CustomField1", lm.CustomField1)
                                        myColumn &= ",CustomField1"
                                        myParameter &= ",@CustomField1"
                                    End If
                                    If lm.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@CustomField2", lm.CustomField2)
                                        myColumn &= ",CustomField2"
                                        myParameter &= ",@CustomField2"
                                    End If
                                    If lm.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@CustomField3", lm.CustomField3)
                                        myColumn &= ",CustomField3"
                                        myParameter &= ",@CustomField3"
                                    End If
                                    If lm.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@CustomField4", lm.CustomField4)
                                        myColumn &= ",CustomField4"
                                        myParameter &= ",@CustomField4"
                                    End If
                                    If lm.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@CustomField5", lm.CustomField5)
                                        myColumn &= ",CustomField5"
                                        myParameter &= ",@CustomField5"
                                    End If
                                    If lm.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@CustomField6", lm.CustomField6)
                                        myColumn &= ",CustomField6"
                                        myParameter &= ",@CustomField6"
                                    End If
                                    If lm.CustomField7 <> "" Then
                                        .Parameters.AddWithValue("@CustomField7", lm.CustomField7)
                                        myColumn &= ",CustomField7"
                                        myParameter &= ",@CustomField7"
                                    End If
                                    If lm.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@CustomField8", lm.CustomField8)
                                        myColumn &= ",CustomField8"
                                        myParameter &= ",@CustomField8"
                                    End If
                                    If lm.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@CustomField9", lm.CustomField9)
                                        myColumn &= ",CustomField9"
                                        myParameter &= ",@CustomField9"
                                    End If
                                    If lm.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@CustomField10", lm.CustomField10)
                                        myColumn &= ",CustomField10"
                                        myParameter &= ",@CustomField10"
                                    End If
                                    If lm.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@CustomField11", lm.CustomField11)
                                        myColumn &= ",CustomField11"
                                        myParameter &= ",@CustomField11"
                                    End If
                                    If lm.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@CustomField12", lm.CustomField12)
                                        myColumn &= ",CustomField12"
                                        myParameter &= ",@CustomField12"
                                    End If
                                    If lm.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@CustomField13", lm.CustomField13)
                                        myColumn &= ",CustomField13"
                                        myParameter &= ",@CustomField13"
                                    End If
                                    If lm.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@CustomField14", lm.CustomField14)
                                        myColumn &= ",CustomField14"
                                        myParameter &= ",@CustomField14"
                                    End If
                                    If lm.CustomField15 <> "" Then
                                        .Parameters.AddWithValue("@CustomField15", lm.CustomField15)
                                        myColumn &= ",CustomField15"
                                        myParameter &= ",@CustomField15"
                                    End If
                                    ' The parent keys come from the nested line itself. Whatever
                                    ' it holds, including an empty string, decides whether the key
                                    ' columns are written at all.
                                    If lm.PARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", lm.PARENT_IDKEY)
                                        myColumn &= ",PARENT_IDKEY"
                                        myParameter &= ",@PARENT_IDKEY"
                                    End If
                                    If lm.GroupPARENT_IDKEY <> "" Then
                                        ' Nothing here copies the group's TxnLineID into the
                                        ' nested line's GroupPARENT_IDKEY. The column holds
                                        ' whatever the line object carries.
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", lm.GroupPARENT_IDKEY)
                                        myColumn &= ",GroupPARENT_IDKEY"
                                        myParameter &= ",@GroupPARENT_IDKEY"
                                    End If
                                    ' The same -1 sentinel applies to nested lines.
                                    If lm.SeqNum <> -1 Then
                                        .Parameters.AddWithValue("@SeqNum", lm.SeqNum.ToString)
                                        myColumn &= ",SeqNum"
                                        myParameter &= ",@SeqNum"
                                    End If
                                    ' The nested statement is assembled exactly like a plain line
                                    ' insert, into the same table.
                                    myInsertQuery &= myColumn.TrimStart(","c) & " ) VALUES ( " & myParameter.TrimStart(","c) & " )"
                                    ' The nested insert uses the same shared connection as every
                                    ' other statement in this method.
                                    .Connection = oConnAccess
                                    .CommandType = CommandType.Text
                                    .CommandText = myInsertQuery
                                End With
                                ' A failure on a nested line stops the rest of this group's lines
                                ' and every later group of the receipt. Rows already written stay.
                                commandAccess.ExecuteNonQuery()
                                ' The nested command is disposed per line before the next one is
                                ' created.
                                commandAccess.Dispose()
                            Next

                        Next
                    Catch ex As Exception
                        ' This disposes whichever command was last assigned: the group command or
                        ' a nested-line command.
                        If commandAccess IsNot Nothing Then commandAccess.Dispose()
                        ' The same log format as the other passes. The TxnID names the receipt,
                        ' not the group or line that failed.
                        glog.LogEntry(gError, "Error Populating Access db. TxnID:" & ml.TxnID & ". " & myInsertQuery & " " & ex.Message, gMyName, False)
                        ' Group and nested-line failures share the table name and stage text used
                        ' in the other passes.
                        NewError(TableNameQB, "Populating Access", ex.Message, "")
                    End Try
                Else
                    ' This delete is also outside any Try in this method, so an exception from it
                    ' ends AccessPopulate for every remaining receipt.
                    DeleteChildRecordFromDB("salesreceiptlinegroupret", ml.TxnID)
                End If
            Next
        End If
    End Sub

End Class
