Imports System.Data.OleDb
Imports ErrorObj
Imports System.Data.SqlClient
Imports QBFC13Lib

Partial Public Class SalesOrders
#Region "Local Functions"

    ''' <summary>
    ''' Writes each order to salesorder, updating when a row with its TxnID exists and inserting
    ''' otherwise. When gSupportSubTablesPopulate is True, it then rewrites each order's linked
    ''' transactions, lines and line groups. Each order, and each order's child set, succeeds or
    ''' fails on its own: errors are logged and recorded, and the loop moves on. All statements run
    ''' on oConnSQL, which must already be open. Against a closed connection, every order fails and
    ''' is logged separately. An empty list writes nothing.
    ''' </summary>
    Private Sub SQLServerPopulate(ByVal _salesOrderList As List(Of SalesOrder))
        ' Holds the row-count query text. It is declared once for the whole method and set to the
        ' same constant each time the lookup runs, so no text from one order's lookup can reach
        ' the next order's.
        Dim select_sql As String = ""
        ' Holds whichever statement is being built: the parent UPDATE, the parent INSERT, or a
        ' child INSERT in the later passes. Every Catch in this method logs its current value.
        ' After a failure it therefore shows the statement being prepared, which may be cut short
        ' where a conversion threw.
        Dim update_sql As String = ""
        ' Comma-joined column names for the INSERT statements. It is shared by the parent insert
        ' and all three child passes. It is reset to empty before each new INSERT is assembled, so
        ' it never holds columns from two rows at once.
        Dim Sqlcolumns As String = ""
        ' Parameter names that pair, position by position, with Sqlcolumns. Every field block
        ' appends to both strings together, and they are joined only once, when the INSERT text is
        ' finished.
        Dim SqlValues As String = ""
        ' vRowCount lives outside the loop and is reassigned only when the lookup below runs. If
        ' gSupportUserDataField is False and gAppendData is not empty, no query is made, and the
        ' count left by the previous order decides update or insert for this one. Before the first
        ' order that count is 0, which means insert.
        Dim vRowCount As Object = 0
        ' Each order gets its own Try. An order that throws (an unreadable date, an unparsable
        ' number, a SQL error) is logged, and the loop moves on to the next order. The list is
        ' only read here, never changed.
        For Each pSalesOrder As SalesOrder In _salesOrderList
            ' The Try covers the existence check, the parameter conversions and the execution. If
            ' any of these steps fails, this order's parent row stays as it was before the call.
            Try
                ' Cancel is checked once per order, before any work on it. Exit Sub leaves the
                ' whole method. Orders already written keep their parent rows, and none of the
                ' child-table passes below run.
                If gCancel Then
                    ' CancelEvent is raised before leaving. gRecordSent is not advanced for the
                    ' cancelled order, so the last RecordEvent sent still describes the last order
                    ' actually attempted.
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' gRecordSent is advanced before the write, so it counts orders attempted, and a
                ' failing order still moves the progress count on.
                gRecordSent += 1
                ' update_sql is cleared per order so that an error raised before any statement is
                ' built does not log the previous order's SQL.
                update_sql = ""
                ' Every order raises the same status text. Its position in the run is reported
                ' separately by RecordEvent on the next line.
                RaiseEvent StatusEvent("Sending to database: SalesOrder")
                ' This method never sets gTotalRecord, so it is read as the caller left it. With
                ' three orders and gTotalRecord at 3, the events carry 1/3, 2/3 and 3/3, unless a
                ' cancel comes first.
                RaiseEvent RecordEvent(gRecordSent, gTotalRecord)
                ' Any condition alone enables the lookup: a True gSupportUserDataField, an empty
                ' gAppendData or a refresh.
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    ' TxnID enters only as a parameter and is never concatenated into the text, so
                    ' its content cannot change the shape of the query.
                    select_sql = "SELECT COUNT(*) FROM salesorder WHERE TxnID = @TxnID"
                    ' see if we have this record already
                    commandSQL = New SqlCommand(select_sql, oConnSQL)
                    ' The If coalesce turns a Nothing TxnID into an empty string. A parameter
                    ' whose value is Nothing is not sent to the server, and the command fails with
                    ' a missing-parameter error. With the coalesce, the lookup runs and counts
                    ' rows whose TxnID is empty.
                    commandSQL.Parameters.AddWithValue("@TxnID", If(pSalesOrder.TxnID, ""))
                    ' COUNT(*) always returns exactly one row, so ExecuteScalar yields an Integer
                    ' here and never Nothing. A zero count sends the order to the insert branch.
                    vRowCount = commandSQL.ExecuteScalar()
                    ' commandSQL is not declared in this method. Every statement below reuses the
                    ' same variable, so each use creates a new command first and disposes it
                    ' afterwards.
                    commandSQL.Dispose()
                End If
                ' vRowCount is typed Object, so this comparison is resolved at run time against
                ' the boxed Integer that ExecuteScalar returned. Any count above zero takes the
                ' update path. The UPDATE then rewrites every row carrying this TxnID, so a count
                ' of 2 changes both rows.
                If vRowCount > 0 Then
                    ' The Replace further down searches for this exact text, including the casing
                    ' of Set and the single space after it. If this literal changes and the
                    ' Replace does not, a stray comma stays in front of the first clause whenever
                    ' TimeCreated is empty.
                    update_sql = "UPDATE salesorder Set "
                    ' A fresh command per order means no parameter from the lookup or from a
                    ' previous order carries over.
                    commandSQL = New SqlCommand()
                    ' All of this order's SET parameters go on this one command. Its text is
                    ' assigned only once the whole SET list is known.
                    With commandSQL
                        'Add parameters.
                        .Parameters.Clear()
                        ' Each field is written only when its string is not empty. Visual Basic's
                        ' <> "" also treats Nothing as empty, so a Nothing property is skipped as
                        ' well. An empty or Nothing field leaves the stored column unchanged, so
                        ' this update never blanks a column.
                        If pSalesOrder.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture. A string it
                            ' cannot read throws FormatException, which lands in the Catch below.
                            ' The statement for this order is never executed, so nothing partial
                            ' is sent.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(pSalesOrder.TimeCreated))
                            ' TimeCreated is the only clause added without a leading comma, and
                            ' every later clause starts with one. It must stay first in the SET
                            ' list if fields are added or reordered.
                            update_sql = update_sql & "TimeCreated=@TimeCreated"
                        End If
                        ' TimeModified is converted and written separately from TimeCreated. The
                        ' two values are never compared, so a modified time earlier than the
                        ' created time is stored as given.
                        If pSalesOrder.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(pSalesOrder.TimeModified))
                            update_sql = update_sql & ",TimeModified=@TimeModified"
                        End If
                        ' EditSequence is passed through as text with no conversion, so any string
                        ' reaches the column unchanged.
                        If pSalesOrder.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", pSalesOrder.EditSequence)
                            update_sql = update_sql & ",EditSequence=@EditSequence"
                        End If
                        If pSalesOrder.TxnNumber <> "" Then
                            ' Int32.Parse with its default style accepts only an optional sign,
                            ' digits and surrounding white space, within Int32 range (at most
                            ' 2,147,483,647). "1,024", "12.0" or a larger number throws, and the
                            ' order is skipped.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(pSalesOrder.TxnNumber))
                            ' The parsed Int32 is stored, not the original text. A value such as "
                            ' 42 " with surrounding spaces arrives in the column as 42.
                            update_sql = update_sql & ",TxnNumber=@TxnNumber"
                        End If
                        ' Each ListID and FullName pair is updated field by field, not as a unit.
                        ' If the incoming order has CustomerRef_FullName but an empty
                        ' CustomerRef_ListID, the stored ListID stays beside the new FullName. The
                        ' same holds for every other Ref pair in this SET list.
                        If pSalesOrder.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", pSalesOrder.CustomerRef_ListID)
                            update_sql = update_sql & ",CustomerRef_ListID=@CustomerRef_ListID"
                        End If
                        If pSalesOrder.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", pSalesOrder.CustomerRef_FullName)
                            update_sql = update_sql & ",CustomerRef_FullName=@CustomerRef_FullName"
                        End If
                        If pSalesOrder.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", pSalesOrder.ClassRef_ListID)
                            update_sql = update_sql & ",ClassRef_ListID=@ClassRef_ListID"
                        End If
                        If pSalesOrder.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", pSalesOrder.ClassRef_FullName)
                            update_sql = update_sql & ",ClassRef_FullName=@ClassRef_FullName"
                        End If
                        If pSalesOrder.TemplateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", pSalesOrder.TemplateRef_ListID)
                            update_sql = update_sql & ",TemplateRef_ListID=@TemplateRef_ListID"
                        End If
                        If pSalesOrder.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", pSalesOrder.TemplateRef_FullName)
                            update_sql = update_sql & ",TemplateRef_FullName=@TemplateRef_FullName"
                        End If
                        ' TxnDate is converted the same way as TimeCreated, so the machine's
                        ' regional settings decide how the text is read. The same string can parse
                        ' differently, or fail, on machines set up differently.
                        If pSalesOrder.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(pSalesOrder.TxnDate))
                            update_sql = update_sql & ",TxnDate=@TxnDate"
                        End If
                        ' RefNumber is stored as text exactly as received. It is not trimmed, and
                        ' nothing here checks that it is unique.
                        If pSalesOrder.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", pSalesOrder.RefNumber)
                            update_sql = update_sql & ",RefNumber=@RefNumber"
                        End If
                        ' Address lines are updated one by one. Suppose the stored row has
                        ' BillAddress_Addr3 filled and the incoming order leaves Addr3 empty. The
                        ' old Addr3 survives, so the stored address can mix lines from two
                        ' versions of the order.
                        If pSalesOrder.BillAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr1", pSalesOrder.BillAddress_Addr1)
                            update_sql = update_sql & ",BillAddress_Addr1=@BillAddress_Addr1"
                        End If
                        If pSalesOrder.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", pSalesOrder.BillAddress_Addr2)
                            update_sql = update_sql & ",BillAddress_Addr2=@BillAddress_Addr2"
                        End If
                        If pSalesOrder.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", pSalesOrder.BillAddress_Addr3)
                            update_sql = update_sql & ",BillAddress_Addr3=@BillAddress_Addr3"
                        End If
                        If pSalesOrder.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", pSalesOrder.BillAddress_Addr4)
                            update_sql = update_sql & ",BillAddress_Addr4=@BillAddress_Addr4"
                        End If
                        If pSalesOrder.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", pSalesOrder.BillAddress_Addr5)
                            update_sql = update_sql & ",BillAddress_Addr5=@BillAddress_Addr5"
                        End If
                        ' City, State, PostalCode and Country are also independent. A new city
                        ' arriving with an empty postal code keeps the postal code stored before.
                        If pSalesOrder.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", pSalesOrder.BillAddress_City)
                            update_sql = update_sql & ",BillAddress_City=@BillAddress_City"
                        End If
                        If pSalesOrder.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", pSalesOrder.BillAddress_State)
                            update_sql = update_sql & ",BillAddress_State=@BillAddress_State"
                        End If
                        If pSalesOrder.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", pSalesOrder.BillAddress_PostalCode)
                            update_sql = update_sql & ",BillAddress_PostalCode=@BillAddress_PostalCode"
                        End If
                        If pSalesOrder.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", pSalesOrder.BillAddress_Country)
                            update_sql = update_sql & ",BillAddress_Country=@BillAddress_Country"
                        End If
                        If pSalesOrder.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", pSalesOrder.BillAddress_Note)
                            update_sql = update_sql & ",BillAddress_Note=@BillAddress_Note"
                        End If
                        ' Ship address fields follow the same per-field rule as the bill address.
                        ' An incoming ship address with fewer lines than the stored one keeps the
                        ' extra stored lines.
                        If pSalesOrder.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", pSalesOrder.ShipAddress_Addr1)
                            update_sql = update_sql & ",ShipAddress_Addr1=@ShipAddress_Addr1"
                        End If
                        If pSalesOrder.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", pSalesOrder.ShipAddress_Addr2)
                            update_sql = update_sql & ",ShipAddress_Addr2=@ShipAddress_Addr2"
                        End If
                        If pSalesOrder.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", pSalesOrder.ShipAddress_Addr3)
                            update_sql = update_sql & ",ShipAddress_Addr3=@ShipAddress_Addr3"
                        End If
                        If pSalesOrder.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", pSalesOrder.ShipAddress_Addr4)
                            update_sql = update_sql & ",ShipAddress_Addr4=@ShipAddress_Addr4"
                        End If
                        If pSalesOrder.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", pSalesOrder.ShipAddress_Addr5)
                            update_sql = update_sql & ",ShipAddress_Addr5=@ShipAddress_Addr5"
                        End If
                        If pSalesOrder.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", pSalesOrder.ShipAddress_City)
                            update_sql = update_sql & ",ShipAddress_City=@ShipAddress_City"
                        End If
                        If pSalesOrder.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", pSalesOrder.ShipAddress_State)
                            update_sql = update_sql & ",ShipAddress_State=@ShipAddress_State"
                        End If
                        If pSalesOrder.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", pSalesOrder.ShipAddress_PostalCode)
                            update_sql = update_sql & ",ShipAddress_PostalCode=@ShipAddress_PostalCode"
                        End If
                        If pSalesOrder.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", pSalesOrder.ShipAddress_Country)
                            update_sql = update_sql & ",ShipAddress_Country=@ShipAddress_Country"
                        End If
                        If pSalesOrder.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", pSalesOrder.ShipAddress_Note)
                            update_sql = update_sql & ",ShipAddress_Note=@ShipAddress_Note"
                        End If
                        ' PONumber is written as plain text, and no format is enforced.
                        If pSalesOrder.PONumber <> "" Then
                            .Parameters.AddWithValue("@PONumber", pSalesOrder.PONumber)
                            update_sql = update_sql & ",PONumber=@PONumber"
                        End If
                        ' TermsRef follows the same rule as CustomerRef: ListID and FullName are
                        ' each replaced only when non-empty.
                        If pSalesOrder.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", pSalesOrder.TermsRef_ListID)
                            update_sql = update_sql & ",TermsRef_ListID=@TermsRef_ListID"
                        End If
                        If pSalesOrder.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", pSalesOrder.TermsRef_FullName)
                            update_sql = update_sql & ",TermsRef_FullName=@TermsRef_FullName"
                        End If
                        ' DueDate uses the same conversion as TxnDate. A DueDate that cannot be
                        ' read abandons the whole order's UPDATE, even when every other field is
                        ' valid.
                        If pSalesOrder.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(pSalesOrder.DueDate))
                            update_sql = update_sql & ",DueDate=@DueDate"
                        End If
                        If pSalesOrder.SalesRepRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", pSalesOrder.SalesRepRef_ListID)
                            update_sql = update_sql & ",SalesRepRef_ListID=@SalesRepRef_ListID"
                        End If
                        If pSalesOrder.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", pSalesOrder.SalesRepRef_FullName)
                            update_sql = update_sql & ",SalesRepRef_FullName=@SalesRepRef_FullName"
                        End If
                        If pSalesOrder.FOB <> "" Then
                            .Parameters.AddWithValue("@FOB", pSalesOrder.FOB)
                            update_sql = update_sql & ",FOB=@FOB"
                        End If
                        ' ShipDate, like DueDate, is not compared with TxnDate. Any readable date
                        ' is accepted in any order relative to the others.
                        If pSalesOrder.ShipDate <> "" Then
                            .Parameters.AddWithValue("@ShipDate", Convert.ToDateTime(pSalesOrder.ShipDate))
                            update_sql = update_sql & ",ShipDate=@ShipDate"
                        End If
                        If pSalesOrder.ShipMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", pSalesOrder.ShipMethodRef_ListID)
                            update_sql = update_sql & ",ShipMethodRef_ListID=@ShipMethodRef_ListID"
                        End If
                        If pSalesOrder.ShipMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", pSalesOrder.ShipMethodRef_FullName)
                            update_sql = update_sql & ",ShipMethodRef_FullName=@ShipMethodRef_FullName"
                        End If
                        ' Subtotal, tax and total figures are stored as given. Nothing here checks
                        ' that they add up.
                        If pSalesOrder.Subtotal <> "" Then
                            ' Convert.ToDecimal reads the string with the invariant culture, so
                            ' "12.50" is read as 12.5 on any machine. The same holds for every
                            ' decimal field in this method.
                            .Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(pSalesOrder.Subtotal, Globalization.CultureInfo.InvariantCulture))
                            ' Convert.ToDecimal with a format provider parses with number style
                            ' Number, which allows group separators and a leading sign. "1,250.00"
                            ' is therefore accepted and stored as 1250, while TxnNumber's
                            ' Int32.Parse rejects a comma outright.
                            update_sql = update_sql & ",Subtotal=@Subtotal"
                        End If
                        If pSalesOrder.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", pSalesOrder.ItemSalesTaxRef_ListID)
                            update_sql = update_sql & ",ItemSalesTaxRef_ListID=@ItemSalesTaxRef_ListID"
                        End If
                        If pSalesOrder.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", pSalesOrder.ItemSalesTaxRef_FullName)
                            update_sql = update_sql & ",ItemSalesTaxRef_FullName=@ItemSalesTaxRef_FullName"
                        End If
                        ' The percentage is stored as the number given and is not divided by 100:
                        ' "7.25" becomes 7.25, not 0.0725.
                        If pSalesOrder.SalesTaxPercentage <> "" Then
                            .Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(pSalesOrder.SalesTaxPercentage, Globalization.CultureInfo.InvariantCulture))
                            update_sql = update_sql & ",SalesTaxPercentage=@SalesTaxPercentage"
                        End If
                        If pSalesOrder.SalesTaxTotal <> "" Then
                            .Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(pSalesOrder.SalesTaxTotal, Globalization.CultureInfo.InvariantCulture))
                            update_sql = update_sql & ",SalesTaxTotal=@SalesTaxTotal"
                        End If
                        If pSalesOrder.TotalAmount <> "" Then
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(pSalesOrder.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                            update_sql = update_sql & ",TotalAmount=@TotalAmount"
                        End If
                        ' CurrencyRef follows the same independent ListID and FullName rule as the
                        ' other Ref pairs.
                        If pSalesOrder.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", pSalesOrder.CurrencyRef_ListID)
                            update_sql = update_sql & ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If
                        If pSalesOrder.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", pSalesOrder.CurrencyRef_FullName)
                            update_sql = update_sql & ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If
                        ' The invariant culture treats the comma as a group separator. "1.2345" is
                        ' therefore read as 1.2345, while a comma-decimal string such as "1,2345"
                        ' is read as 12345 rather than failing.
                        If pSalesOrder.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(pSalesOrder.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            update_sql = update_sql & ",ExchangeRate=@ExchangeRate"
                        End If
                        ' The home-currency amount is taken as given and is not derived from
                        ' TotalAmount and ExchangeRate here. With TotalAmount 100 and ExchangeRate
                        ' 1.5, the column receives whatever the order carried, which need not be
                        ' 150.
                        If pSalesOrder.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(pSalesOrder.TotalAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            update_sql = update_sql & ",TotalAmountInHomeCurrency=@TotalAmountInHomeCurrency"
                        End If
                        If pSalesOrder.IsManuallyClosed <> "" Then
                            ' Convert.ToBoolean on a string accepts only "True" or "False", in any
                            ' letter case and with surrounding white space. "1", "0" or "yes"
                            ' throw FormatException. The Catch below then skips the whole order
                            ' before any statement for it is sent.
                            .Parameters.AddWithValue("@IsManuallyClosed", Convert.ToBoolean(pSalesOrder.IsManuallyClosed))
                            update_sql = update_sql & ",IsManuallyClosed=@IsManuallyClosed"
                        End If
                        ' Because an empty value is skipped, a stored True stays True when the
                        ' incoming IsFullyInvoiced is empty. A flag can be set by this update but
                        ' never cleared to empty.
                        If pSalesOrder.IsFullyInvoiced <> "" Then
                            .Parameters.AddWithValue("@IsFullyInvoiced", Convert.ToBoolean(pSalesOrder.IsFullyInvoiced))
                            update_sql = update_sql & ",IsFullyInvoiced=@IsFullyInvoiced"
                        End If
                        If pSalesOrder.Memo <> "" Then
                            ' The column is bracketed and the parameter is named differently from
                            ' it. Only the SET text and the parameter collection must agree on
                            ' @FooMemo, and the insert branch uses the same pair.
                            .Parameters.AddWithValue("@FooMemo", pSalesOrder.Memo)
                            update_sql = update_sql & ",[Memo]=@FooMemo"
                        End If
                        ' CustomerMsgRef follows the same independent ListID and FullName rule.
                        If pSalesOrder.CustomerMsgRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", pSalesOrder.CustomerMsgRef_ListID)
                            update_sql = update_sql & ",CustomerMsgRef_ListID=@CustomerMsgRef_ListID"
                        End If
                        If pSalesOrder.CustomerMsgRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", pSalesOrder.CustomerMsgRef_FullName)
                            update_sql = update_sql & ",CustomerMsgRef_FullName=@CustomerMsgRef_FullName"
                        End If
                        ' IsToBePrinted, IsToBeEmailed and IsTaxIncluded use the same strict
                        ' Boolean parsing. A single unreadable flag abandons this order's whole
                        ' UPDATE.
                        If pSalesOrder.IsToBePrinted <> "" Then
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(pSalesOrder.IsToBePrinted))
                            update_sql = update_sql & ",IsToBePrinted=@IsToBePrinted"
                        End If
                        If pSalesOrder.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(pSalesOrder.IsToBeEmailed))
                            update_sql = update_sql & ",IsToBeEmailed=@IsToBeEmailed"
                        End If
                        If pSalesOrder.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(pSalesOrder.IsTaxIncluded))
                            update_sql = update_sql & ",IsTaxIncluded=@IsTaxIncluded"
                        End If
                        ' CustSalesTaxCodeRef follows the same independent ListID and FullName
                        ' rule.
                        If pSalesOrder.CustSalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", pSalesOrder.CustSalesTaxCodeRef_ListID)
                            update_sql = update_sql & ",CustSalesTaxCodeRef_ListID=@CustSalesTaxCodeRef_ListID"
                        End If
                        If pSalesOrder.CustSalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", pSalesOrder.CustSalesTaxCodeRef_FullName)
                            update_sql = update_sql & ",CustSalesTaxCodeRef_FullName=@CustSalesTaxCodeRef_FullName"
                        End If
                        ' Other is plain text with no conversion.
                        If pSalesOrder.Other <> "" Then
                            .Parameters.AddWithValue("@Other", pSalesOrder.Other)
                            update_sql = update_sql & ",Other=@Other"
                        End If
                        ' ExternalGUID is sent as text and is not parsed or checked as a GUID
                        ' here.
                        If pSalesOrder.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", pSalesOrder.ExternalGUID)
                            update_sql = update_sql & ",ExternalGUID=@ExternalGUID"
                        End If
                        ' Custom fields 1 to 15 are plain strings written only when non-empty. An
                        ' empty incoming value leaves the stored custom field as it was.
                        If pSalesOrder.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", pSalesOrder.CustomField1)
                            update_sql = update_sql & ",CustomField1=@CustomField1"
                        End If
                        If pSalesOrder.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", pSalesOrder.CustomField2)
                            update_sql = update_sql & ",CustomField2=@CustomField2"
                        End If
                        If pSalesOrder.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", pSalesOrder.CustomField3)
                            update_sql = update_sql & ",CustomField3=@CustomField3"
                        End If
                        If pSalesOrder.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", pSalesOrder.CustomField4)
                            update_sql = update_sql & ",CustomField4=@CustomField4"
                        End If
                        If pSalesOrder.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", pSalesOrder.CustomField5)
                            update_sql = update_sql & ",CustomField5=@CustomField5"
                        End If
                        If pSalesOrder.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", pSalesOrder.CustomField6)
                            update_sql = update_sql & ",CustomField6=@CustomField6"
                        End If
                        If pSalesOrder.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", pSalesOrder.CustomField7)
                            update_sql = update_sql & ",CustomField7=@CustomField7"
                        End If
                        If pSalesOrder.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", pSalesOrder.CustomField8)
                            update_sql = update_sql & ",CustomField8=@CustomField8"
                        End If
                        If pSalesOrder.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", pSalesOrder.CustomField9)
                            update_sql = update_sql & ",CustomField9=@CustomField9"
                        End If
                        If pSalesOrder.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", pSalesOrder.CustomField10)
                            update_sql = update_sql & ",CustomField10=@CustomField10"
                        End If
                        If pSalesOrder.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", pSalesOrder.CustomField11)
                            update_sql = update_sql & ",CustomField11=@CustomField11"
                        End If
                        If pSalesOrder.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", pSalesOrder.CustomField12)
                            update_sql = update_sql & ",CustomField12=@CustomField12"
                        End If
                        If pSalesOrder.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", pSalesOrder.CustomField13)
                            update_sql = update_sql & ",CustomField13=@CustomField13"
                        End If
                        If pSalesOrder.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", pSalesOrder.CustomField14)
                            update_sql = update_sql & ",CustomField14=@CustomField14"
                        End If
                        ' There is no loop over custom fields. A sixteenth would need its own
                        ' block here and a matching block in the insert branch.
                        If pSalesOrder.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", pSalesOrder.CustomField15)
                            update_sql = update_sql & ",CustomField15=@CustomField15"
                        End If
                        ' LSData is the one column written on every update regardless of what the
                        ' order holds, and it is always set to an empty string. The insert branch
                        ' never names LSData, so a new row gets whatever the table supplies for
                        ' it.
                        .Parameters.AddWithValue("@LSData", "")
                        ' The LSData clause is appended unconditionally, so the SET list is never
                        ' empty. An order whose other fields are all empty still yields a complete
                        ' statement: "UPDATE salesorder Set LSData=@LSData WHERE TxnID=@TxnID"
                        ' once the Replace below has run.
                        update_sql = update_sql & ",LSData=@LSData"
                        ' Removes the comma left before the first clause when TimeCreated was
                        ' empty. With only TimeModified set, "UPDATE salesorder Set
                        ' ,TimeModified=@TimeModified,LSData=@LSData" becomes "UPDATE salesorder
                        ' Set TimeModified=@TimeModified,LSData=@LSData". When TimeCreated is
                        ' present, there is no such comma and nothing changes.
                        update_sql = update_sql.Replace("UPDATE salesorder Set ,", "UPDATE salesorder Set ")
                        ' UserData follows the same skip-if-empty rule, so a stored UserData value
                        ' survives an update when the order carries none.
                        If pSalesOrder.UserData <> "" Then
                            ' This block runs after the Replace. Because the LSData clause is
                            ' already in place, the comma added here always separates UserData
                            ' from an earlier clause and never starts the list.
                            .Parameters.AddWithValue("@UserData", pSalesOrder.UserData)
                            update_sql = update_sql & ",UserData=@UserData"
                        End If
                        ' The row is matched on TxnID, the same value the count lookup used.
                        ' @TxnID is added after all SET parameters, which does not matter because
                        ' SqlClient binds parameters by name, not position.
                        .Parameters.AddWithValue("@TxnID", If(pSalesOrder.TxnID, ""))
                        ' The WHERE clause is appended last so that it follows every SET clause,
                        ' UserData included.
                        update_sql = update_sql & " WHERE TxnID=@TxnID"
                        ' No transaction is assigned to this command. The parent write and the
                        ' later child writes are separate statements and are not undone together
                        ' when a later step fails.
                        .Connection = oConnSQL
                        ' Text is also SqlCommand's default command type. Setting it here makes
                        ' explicit that CommandText is a statement, not a procedure name.
                        .CommandType = CommandType.Text
                        ' For example, with only TimeCreated, RefNumber and TxnID set, this text
                        ' is "UPDATE salesorder Set
                        ' TimeCreated=@TimeCreated,RefNumber=@RefNumber,LSData=@LSData WHERE
                        ' TxnID=@TxnID".
                        .CommandText = update_sql
                    End With
                    ' The affected-row count from ExecuteNonQuery is not read. gRowsUpdated
                    ' therefore counts statements, not rows: two rows sharing a TxnID still add 1.
                    commandSQL.ExecuteNonQuery()
                    ' The command is disposed right after it runs. If ExecuteNonQuery throws, this
                    ' line is skipped and the Catch disposes the command instead.
                    commandSQL.Dispose()
                    ' This counter is not reached when the statement throws, so failed orders are
                    ' counted neither here nor in gRowsAdded.
                    gRowsUpdated = gRowsUpdated + 1
                Else
                    ' Sqlcolumns and SqlValues are shared across iterations and branches. Clearing
                    ' them keeps the previous order's column list out of this INSERT.
                    Sqlcolumns = ""
                    ' Cleared together with Sqlcolumns, so both lists start empty for this order.
                    SqlValues = ""
                    ' Construct the SQL INSERT statement.
                    update_sql = "INSERT INTO salesorder ( "
                    ' A fresh command, so no parameter from the lookup or from the previous
                    ' order's statement is present.
                    commandSQL = New SqlCommand()
                    With commandSQL
                        ' Add parameters.
                        .Parameters.Clear()
                        ' In the insert branch, empty fields are left out of the column list
                        ' entirely, so the table supplies their value.
                        If pSalesOrder.TxnID <> "" Then
                            ' Unlike the UPDATE's WHERE clause, the insert does not coalesce
                            ' TxnID. A Nothing or empty TxnID simply leaves the TxnID column out
                            ' of the statement.
                            .Parameters.AddWithValue("@TxnID", pSalesOrder.TxnID)
                            ' TxnID is the only column added without a leading comma, so it must
                            ' stay first in both lists.
                            Sqlcolumns = Sqlcolumns & "TxnID"
                            ' With TxnID empty, the first entry appended comes from a later field,
                            ' such as ",TimeCreated". The TrimStart applied when the lists are
                            ' joined removes that leading comma from both strings.
                            SqlValues = SqlValues & "@TxnID"
                        End If
                        If pSalesOrder.TimeCreated <> "" Then
                            ' In the insert branch, an empty field leaves its column out of the
                            ' statement. There is no old value to keep, so the table's default
                            ' fills the column.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(pSalesOrder.TimeCreated))
                            Sqlcolumns = Sqlcolumns & ",TimeCreated"
                            SqlValues = SqlValues & ",@TimeCreated"
                        End If
                        If pSalesOrder.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(pSalesOrder.TimeModified))
                            Sqlcolumns = Sqlcolumns & ",TimeModified"
                            SqlValues = SqlValues & ",@TimeModified"
                        End If
                        If pSalesOrder.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", pSalesOrder.EditSequence)
                            Sqlcolumns = Sqlcolumns & ",EditSequence"
                            SqlValues = SqlValues & ",@EditSequence"
                        End If
                        If pSalesOrder.TxnNumber <> "" Then
                            ' The same Int32.Parse as in the update branch. A TxnNumber outside
                            ' Int32 range throws before the INSERT is sent, so no salesorder row
                            ' is created for this order.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(pSalesOrder.TxnNumber))
                            Sqlcolumns = Sqlcolumns & ",TxnNumber"
                            SqlValues = SqlValues & ",@TxnNumber"
                        End If
                        ' CustomerRef ListID and FullName are added independently, so a new row
                        ' can hold one without the other.
                        If pSalesOrder.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", pSalesOrder.CustomerRef_ListID)
                            Sqlcolumns = Sqlcolumns & ",CustomerRef_ListID"
                            SqlValues = SqlValues & ",@CustomerRef_ListID"
                        End If
                        If pSalesOrder.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", pSalesOrder.CustomerRef_FullName)
                            Sqlcolumns = Sqlcolumns & ",CustomerRef_FullName"
                            SqlValues = SqlValues & ",@CustomerRef_FullName"
                        End If
                        If pSalesOrder.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", pSalesOrder.ClassRef_ListID)
                            Sqlcolumns = Sqlcolumns & ",ClassRef_ListID"
                            SqlValues = SqlValues & ",@ClassRef_ListID"
                        End If
                        If pSalesOrder.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", pSalesOrder.ClassRef_FullName)
                            Sqlcolumns = Sqlcolumns & ",ClassRef_FullName"
                            SqlValues = SqlValues & ",@ClassRef_FullName"
                        End If
                        If pSalesOrder.TemplateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", pSalesOrder.TemplateRef_ListID)
                            Sqlcolumns = Sqlcolumns & ",TemplateRef_ListID"
                            SqlValues = SqlValues & ",@TemplateRef_ListID"
                        End If
                        If pSalesOrder.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", pSalesOrder.TemplateRef_FullName)
                            Sqlcolumns = Sqlcolumns & ",TemplateRef_FullName"
                            SqlValues = SqlValues & ",@TemplateRef_FullName"
                        End If
                        If pSalesOrder.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(pSalesOrder.TxnDate))
                            Sqlcolumns = Sqlcolumns & ",TxnDate"
                            SqlValues = SqlValues & ",@TxnDate"
                        End If
                        ' RefNumber is inserted as received, with no trimming and no uniqueness
                        ' check here.
                        If pSalesOrder.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", pSalesOrder.RefNumber)
                            Sqlcolumns = Sqlcolumns & ",RefNumber"
                            SqlValues = SqlValues & ",@RefNumber"
                        End If
                        ' Only the address lines that are present are named. A three-line address
                        ' produces columns for Addr1 to Addr3, and Addr4 and Addr5 take the table
                        ' default.
                        If pSalesOrder.BillAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr1", pSalesOrder.BillAddress_Addr1)
                            Sqlcolumns = Sqlcolumns & ",BillAddress_Addr1"
                            SqlValues = SqlValues & ",@BillAddress_Addr1"
                        End If
                        If pSalesOrder.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", pSalesOrder.BillAddress_Addr2)
                            Sqlcolumns = Sqlcolumns & ",BillAddress_Addr2"
                            SqlValues = SqlValues & ",@BillAddress_Addr2"
                        End If
                        If pSalesOrder.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", pSalesOrder.BillAddress_Addr3)
                            Sqlcolumns = Sqlcolumns & ",BillAddress_Addr3"
                            SqlValues = SqlValues & ",@BillAddress_Addr3"
                        End If
                        If pSalesOrder.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", pSalesOrder.BillAddress_Addr4)
                            Sqlcolumns = Sqlcolumns & ",BillAddress_Addr4"
                            SqlValues = SqlValues & ",@BillAddress_Addr4"
                        End If
                        If pSalesOrder.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", pSalesOrder.BillAddress_Addr5)
                            Sqlcolumns = Sqlcolumns & ",BillAddress_Addr5"
                            SqlValues = SqlValues & ",@BillAddress_Addr5"
                        End If
                        If pSalesOrder.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", pSalesOrder.BillAddress_City)
                            Sqlcolumns = Sqlcolumns & ",BillAddress_City"
                            SqlValues = SqlValues & ",@BillAddress_City"
                        End If
                        If pSalesOrder.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", pSalesOrder.BillAddress_State)
                            Sqlcolumns = Sqlcolumns & ",BillAddress_State"
                            SqlValues = SqlValues & ",@BillAddress_State"
                        End If
                        If pSalesOrder.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", pSalesOrder.BillAddress_PostalCode)
                            Sqlcolumns = Sqlcolumns & ",BillAddress_PostalCode"
                            SqlValues = SqlValues & ",@BillAddress_PostalCode"
                        End If
                        If pSalesOrder.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", pSalesOrder.BillAddress_Country)
                            Sqlcolumns = Sqlcolumns & ",BillAddress_Country"
                            SqlValues = SqlValues & ",@BillAddress_Country"
                        End If
                        If pSalesOrder.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", pSalesOrder.BillAddress_Note)
                            Sqlcolumns = Sqlcolumns & ",BillAddress_Note"
                            SqlValues = SqlValues & ",@BillAddress_Note"
                        End If
                        If pSalesOrder.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", pSalesOrder.ShipAddress_Addr1)
                            Sqlcolumns = Sqlcolumns & ",ShipAddress_Addr1"
                            SqlValues = SqlValues & ",@ShipAddress_Addr1"
                        End If
                        If pSalesOrder.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", pSalesOrder.ShipAddress_Addr2)
                            Sqlcolumns = Sqlcolumns & ",ShipAddress_Addr2"
                            SqlValues = SqlValues & ",@ShipAddress_Addr2"
                        End If
                        If pSalesOrder.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", pSalesOrder.ShipAddress_Addr3)
                            Sqlcolumns = Sqlcolumns & ",ShipAddress_Addr3"
                            SqlValues = SqlValues & ",@ShipAddress_Addr3"
                        End If
                        If pSalesOrder.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", pSalesOrder.ShipAddress_Addr4)
                            Sqlcolumns = Sqlcolumns & ",ShipAddress_Addr4"
                            SqlValues = SqlValues & ",@ShipAddress_Addr4"
                        End If
                        If pSalesOrder.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", pSalesOrder.ShipAddress_Addr5)
                            Sqlcolumns = Sqlcolumns & ",ShipAddress_Addr5"
                            SqlValues = SqlValues & ",@ShipAddress_Addr5"
                        End If
                        If pSalesOrder.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", pSalesOrder.ShipAddress_City)
                            Sqlcolumns = Sqlcolumns & ",ShipAddress_City"
                            SqlValues = SqlValues & ",@ShipAddress_City"
                        End If
                        If pSalesOrder.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", pSalesOrder.ShipAddress_State)
                            Sqlcolumns = Sqlcolumns & ",ShipAddress_State"
                            SqlValues = SqlValues & ",@ShipAddress_State"
                        End If
                        If pSalesOrder.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", pSalesOrder.ShipAddress_PostalCode)
                            Sqlcolumns = Sqlcolumns & ",ShipAddress_PostalCode"
                            SqlValues = SqlValues & ",@ShipAddress_PostalCode"
                        End If
                        If pSalesOrder.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", pSalesOrder.ShipAddress_Country)
                            Sqlcolumns = Sqlcolumns & ",ShipAddress_Country"
                            SqlValues = SqlValues & ",@ShipAddress_Country"
                        End If
                        If pSalesOrder.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", pSalesOrder.ShipAddress_Note)
                            Sqlcolumns = Sqlcolumns & ",ShipAddress_Note"
                            SqlValues = SqlValues & ",@ShipAddress_Note"
                        End If
                        If pSalesOrder.PONumber <> "" Then
                            .Parameters.AddWithValue("@PONumber", pSalesOrder.PONumber)
                            Sqlcolumns = Sqlcolumns & ",PONumber"
                            SqlValues = SqlValues & ",@PONumber"
                        End If
                        If pSalesOrder.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", pSalesOrder.TermsRef_ListID)
                            Sqlcolumns = Sqlcolumns & ",TermsRef_ListID"
                            SqlValues = SqlValues & ",@TermsRef_ListID"
                        End If
                        If pSalesOrder.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", pSalesOrder.TermsRef_FullName)
                            Sqlcolumns = Sqlcolumns & ",TermsRef_FullName"
                            SqlValues = SqlValues & ",@TermsRef_FullName"
                        End If
                        If pSalesOrder.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(pSalesOrder.DueDate))
                            Sqlcolumns = Sqlcolumns & ",DueDate"
                            SqlValues = SqlValues & ",@DueDate"
                        End If
                        If pSalesOrder.SalesRepRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", pSalesOrder.SalesRepRef_ListID)
                            Sqlcolumns = Sqlcolumns & ",SalesRepRef_ListID"
                            SqlValues = SqlValues & ",@SalesRepRef_ListID"
                        End If
                        If pSalesOrder.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", pSalesOrder.SalesRepRef_FullName)
                            Sqlcolumns = Sqlcolumns & ",SalesRepRef_FullName"
                            SqlValues = SqlValues & ",@SalesRepRef_FullName"
                        End If
                        If pSalesOrder.FOB <> "" Then
                            .Parameters.AddWithValue("@FOB", pSalesOrder.FOB)
                            Sqlcolumns = Sqlcolumns & ",FOB"
                            SqlValues = SqlValues & ",@FOB"
                        End If
                        If pSalesOrder.ShipDate <> "" Then
                            .Parameters.AddWithValue("@ShipDate", Convert.ToDateTime(pSalesOrder.ShipDate))
                            Sqlcolumns = Sqlcolumns & ",ShipDate"
                            SqlValues = SqlValues & ",@ShipDate"
                        End If
                        If pSalesOrder.ShipMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", pSalesOrder.ShipMethodRef_ListID)
                            Sqlcolumns = Sqlcolumns & ",ShipMethodRef_ListID"
                            SqlValues = SqlValues & ",@ShipMethodRef_ListID"
                        End If
                        If pSalesOrder.ShipMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", pSalesOrder.ShipMethodRef_FullName)
                            Sqlcolumns = Sqlcolumns & ",ShipMethodRef_FullName"
                            SqlValues = SqlValues & ",@ShipMethodRef_FullName"
                        End If
                        ' The decimal fields use the same invariant-culture conversion as the
                        ' update branch, so both branches store the same number for the same input
                        ' text.
                        If pSalesOrder.Subtotal <> "" Then
                            .Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(pSalesOrder.Subtotal, Globalization.CultureInfo.InvariantCulture))
                            Sqlcolumns = Sqlcolumns & ",Subtotal"
                            SqlValues = SqlValues & ",@Subtotal"
                        End If
                        If pSalesOrder.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", pSalesOrder.ItemSalesTaxRef_ListID)
                            Sqlcolumns = Sqlcolumns & ",ItemSalesTaxRef_ListID"
                            SqlValues = SqlValues & ",@ItemSalesTaxRef_ListID"
                        End If
                        If pSalesOrder.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", pSalesOrder.ItemSalesTaxRef_FullName)
                            Sqlcolumns = Sqlcolumns & ",ItemSalesTaxRef_FullName"
                            SqlValues = SqlValues & ",@ItemSalesTaxRef_FullName"
                        End If
                        If pSalesOrder.SalesTaxPercentage <> "" Then
                            .Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(pSalesOrder.SalesTaxPercentage, Globalization.CultureInfo.InvariantCulture))
                            Sqlcolumns = Sqlcolumns & ",SalesTaxPercentage"
                            SqlValues = SqlValues & ",@SalesTaxPercentage"
                        End If
                        If pSalesOrder.SalesTaxTotal <> "" Then
                            .Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(pSalesOrder.SalesTaxTotal, Globalization.CultureInfo.InvariantCulture))
                            Sqlcolumns = Sqlcolumns & ",SalesTaxTotal"
                            SqlValues = SqlValues & ",@SalesTaxTotal"
                        End If
                        If pSalesOrder.TotalAmount <> "" Then
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(pSalesOrder.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                            Sqlcolumns = Sqlcolumns & ",TotalAmount"
                            SqlValues = SqlValues & ",@TotalAmount"
                        End If
                        If pSalesOrder.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", pSalesOrder.CurrencyRef_ListID)
                            Sqlcolumns = Sqlcolumns & ",CurrencyRef_ListID"
                            SqlValues = SqlValues & ",@CurrencyRef_ListID"
                        End If
                        If pSalesOrder.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", pSalesOrder.CurrencyRef_FullName)
                            Sqlcolumns = Sqlcolumns & ",CurrencyRef_FullName"
                            SqlValues = SqlValues & ",@CurrencyRef_FullName"
                        End If
                        If pSalesOrder.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(pSalesOrder.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            Sqlcolumns = Sqlcolumns & ",ExchangeRate"
                            SqlValues = SqlValues & ",@ExchangeRate"
                        End If
                        If pSalesOrder.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(pSalesOrder.TotalAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            Sqlcolumns = Sqlcolumns & ",TotalAmountInHomeCurrency"
                            SqlValues = SqlValues & ",@TotalAmountInHomeCurrency"
                        End If
                        ' The Boolean fields follow the same strict rule. An unreadable flag means
                        ' this order gets no salesorder row at all.
                        If pSalesOrder.IsManuallyClosed <> "" Then
                            .Parameters.AddWithValue("@IsManuallyClosed", Convert.ToBoolean(pSalesOrder.IsManuallyClosed))
                            Sqlcolumns = Sqlcolumns & ",IsManuallyClosed"
                            SqlValues = SqlValues & ",@IsManuallyClosed"
                        End If
                        If pSalesOrder.IsFullyInvoiced <> "" Then
                            .Parameters.AddWithValue("@IsFullyInvoiced", Convert.ToBoolean(pSalesOrder.IsFullyInvoiced))
                            Sqlcolumns = Sqlcolumns & ",IsFullyInvoiced"
                            SqlValues = SqlValues & ",@IsFullyInvoiced"
                        End If
                        ' The same @FooMemo parameter and bracketed column as the update branch,
                        ' so the two branches stay aligned for this field.
                        If pSalesOrder.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", pSalesOrder.Memo)
                            Sqlcolumns = Sqlcolumns & ",[Memo]"
                            SqlValues = SqlValues & ",@FooMemo"
                        End If
                        If pSalesOrder.CustomerMsgRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", pSalesOrder.CustomerMsgRef_ListID)
                            Sqlcolumns = Sqlcolumns & ",CustomerMsgRef_ListID"
                            SqlValues = SqlValues & ",@CustomerMsgRef_ListID"
                        End If
                        If pSalesOrder.CustomerMsgRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", pSalesOrder.CustomerMsgRef_FullName)
                            Sqlcolumns = Sqlcolumns & ",CustomerMsgRef_FullName"
                            SqlValues = SqlValues & ",@CustomerMsgRef_FullName"
                        End If
                        If pSalesOrder.IsToBePrinted <> "" Then
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(pSalesOrder.IsToBePrinted))
                            Sqlcolumns = Sqlcolumns & ",IsToBePrinted"
                            SqlValues = SqlValues & ",@IsToBePrinted"
                        End If
                        If pSalesOrder.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(pSalesOrder.IsToBeEmailed))
                            Sqlcolumns = Sqlcolumns & ",IsToBeEmailed"
                            SqlValues = SqlValues & ",@IsToBeEmailed"
                        End If
                        If pSalesOrder.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(pSalesOrder.IsTaxIncluded))
                            Sqlcolumns = Sqlcolumns & ",IsTaxIncluded"
                            SqlValues = SqlValues & ",@IsTaxIncluded"
                        End If
                        If pSalesOrder.CustSalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", pSalesOrder.CustSalesTaxCodeRef_ListID)
                            Sqlcolumns = Sqlcolumns & ",CustSalesTaxCodeRef_ListID"
                            SqlValues = SqlValues & ",@CustSalesTaxCodeRef_ListID"
                        End If
                        If pSalesOrder.CustSalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", pSalesOrder.CustSalesTaxCodeRef_FullName)
                            Sqlcolumns = Sqlcolumns & ",CustSalesTaxCodeRef_FullName"
                            SqlValues = SqlValues & ",@CustSalesTaxCodeRef_FullName"
                        End If
                        If pSalesOrder.Other <> "" Then
                            .Parameters.AddWithValue("@Other", pSalesOrder.Other)
                            Sqlcolumns = Sqlcolumns & ",Other"
                            SqlValues = SqlValues & ",@Other"
                        End If
                        If pSalesOrder.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", pSalesOrder.ExternalGUID)
                            Sqlcolumns = Sqlcolumns & ",ExternalGUID"
                            SqlValues = SqlValues & ",@ExternalGUID"
                        End If
                        If pSalesOrder.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", pSalesOrder.CustomField1)
                            Sqlcolumns = Sqlcolumns & ",CustomField1"
                            SqlValues = SqlValues & ",@CustomField1"
                        End If
                        If pSalesOrder.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", pSalesOrder.CustomField2)
                            Sqlcolumns = Sqlcolumns & ",CustomField2"
                            SqlValues = SqlValues & ",@CustomField2"
                        End If
                        If pSalesOrder.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", pSalesOrder.CustomField3)
                            Sqlcolumns = Sqlcolumns & ",CustomField3"
                            SqlValues = SqlValues & ",@CustomField3"
                        End If
                        If pSalesOrder.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", pSalesOrder.CustomField4)
                            Sqlcolumns = Sqlcolumns & ",CustomField4"
                            SqlValues = SqlValues & ",@CustomField4"
                        End If
                        If pSalesOrder.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", pSalesOrder.CustomField5)
                            Sqlcolumns = Sqlcolumns & ",CustomField5"
                            SqlValues = SqlValues & ",@CustomField5"
                        End If
                        If pSalesOrder.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", pSalesOrder.CustomField6)
                            Sqlcolumns = Sqlcolumns & ",CustomField6"
                            SqlValues = SqlValues & ",@CustomField6"
                        End If
                        If pSalesOrder.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", pSalesOrder.CustomField7)
                            Sqlcolumns = Sqlcolumns & ",CustomField7"
                            SqlValues = SqlValues & ",@CustomField7"
                        End If
                        If pSalesOrder.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", pSalesOrder.CustomField8)
                            Sqlcolumns = Sqlcolumns & ",CustomField8"
                            SqlValues = SqlValues & ",@CustomField8"
                        End If
                        If pSalesOrder.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", pSalesOrder.CustomField9)
                            Sqlcolumns = Sqlcolumns & ",CustomField9"
                            SqlValues = SqlValues & ",@CustomField9"
                        End If
                        If pSalesOrder.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", pSalesOrder.CustomField10)
                            Sqlcolumns = Sqlcolumns & ",CustomField10"
                            SqlValues = SqlValues & ",@CustomField10"
                        End If
                        If pSalesOrder.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", pSalesOrder.CustomField11)
                            Sqlcolumns = Sqlcolumns & ",CustomField11"
                            SqlValues = SqlValues & ",@CustomField11"
                        End If
                        If pSalesOrder.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", pSalesOrder.CustomField12)
                            Sqlcolumns = Sqlcolumns & ",CustomField12"
                            SqlValues = SqlValues & ",@CustomField12"
                        End If
                        If pSalesOrder.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", pSalesOrder.CustomField13)
                            Sqlcolumns = Sqlcolumns & ",CustomField13"
                            SqlValues = SqlValues & ",@CustomField13"
                        End If
                        If pSalesOrder.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", pSalesOrder.CustomField14)
                            Sqlcolumns = Sqlcolumns & ",CustomField14"
                            SqlValues = SqlValues & ",@CustomField14"
                        End If
                        If pSalesOrder.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", pSalesOrder.CustomField15)
                            Sqlcolumns = Sqlcolumns & ",CustomField15"
                            SqlValues = SqlValues & ",@CustomField15"
                        End If
                        ' UserData is the last pair in both lists. A field added after it must
                        ' extend both lists at the same point to keep columns and values paired.
                        If pSalesOrder.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", pSalesOrder.UserData)
                            Sqlcolumns = Sqlcolumns & ",UserData"
                            SqlValues = SqlValues & ",@UserData"
                        End If
                        ' Both lists grow in step, field by field, so the nth column always pairs
                        ' with the nth value. A field added to one list must be added to the other
                        ' at the same point. For example, with only TxnID and TxnDate set, the
                        ' result is "INSERT INTO salesorder ( TxnID,TxnDate ) VALUES (
                        ' @TxnID,@TxnDate )".
                        update_sql = update_sql + Sqlcolumns.TrimStart(","c) + " ) VALUES ( " + SqlValues.TrimStart(","c) + " )"
                        ' If every field of the order is empty, both lists are empty and the text
                        ' is "INSERT INTO salesorder (  ) VALUES (  )". SQL Server rejects that
                        ' statement, the Catch logs it, and no row is added.
                        .Connection = oConnSQL
                        .CommandType = CommandType.Text
                        .CommandText = update_sql
                    End With
                    ' Any error the server reports here goes straight to the Catch, and gRowsAdded
                    ' is not advanced for this order.
                    commandSQL.ExecuteNonQuery()
                    commandSQL.Dispose()
                    ' One per executed INSERT; the TxnID lookup result decided this branch, not a
                    ' check of the insert's outcome.
                    gRowsAdded = gRowsAdded + 1
                End If
            Catch ex As Exception
                ' The log shows whatever update_sql held when the error was raised. A failed
                ' lookup logs an empty string, since update_sql is cleared at the top of each
                ' order. A conversion error in the update branch logs the SET list built so far,
                ' so the failing field comes after the last clause shown. In the insert branch,
                ' only "INSERT INTO salesorder ( " is assigned until the lists are joined.
                ' Parameter values never appear here, only their names. The loop then goes on to
                ' the next order.
                If commandSQL IsNot Nothing Then commandSQL.Dispose()
                ' Visual Basic's & treats a Nothing TxnID as an empty string, so the log message
                ' is still built for an order that has no TxnID.
                glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & pSalesOrder.TxnID & ". " & update_sql & " " & ex.Message, gMyName, False)
                ' Only ex.Message reaches this record. The TxnID and the SQL text appear only in
                ' the log entry above.
                NewError(TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)
            End Try
        Next
        ' Child tables are written only after every parent row has been handled. This happens in
        ' three separate passes over the whole list: linked transactions, then lines, then line
        ' groups with their nested lines. Each pass visits every order again, including orders
        ' whose parent write failed above.
        If gSupportSubTablesPopulate = True Then

            ' Each pass checks cancel per order. A cancel during a later pass leaves the rows
            ' written by earlier passes in place.
            For Each vSalesOrder As SalesOrder In _salesOrderList
                ' An order with no linked transactions gets only the delete, in the Else branch
                ' below, so any linkedtxnret rows already stored for it are removed.
                If vSalesOrder.linkedTxnList.Count > 0 Then
                    ' Each order's linked-transaction work has its own Try, so a failure for one
                    ' order does not stop this pass for the others.
                    Try
                        ' The cancel check comes before BEGIN TRANSACTION, so leaving here never
                        ' leaves this order's transaction open.
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' The delete runs once per order, keyed on the order's TxnID, before the
                        ' first insert. The delete and the inserts run in one transaction, so if an
                        ' insert below fails, the rows removed here are restored.
                        ExecSQLServerTxnText("BEGIN TRANSACTION")
                        ' The key is the parent order's TxnID. An order whose TxnID is empty
                        ' passes an empty key.
                        DeleteChildRecordFromDB("linkedtxnret", vSalesOrder.TxnID)
                        ' This status text is raised once per order that has linked transactions,
                        ' not once per row.
                        RaiseEvent StatusEvent("Sending to database: LinkedTxn")
                        ' This SeqNum is a local counter used only for RecordEvent progress. The
                        ' SeqNum stored in linkedtxnret comes from each LinkedTxn object, and the
                        ' two values are unrelated.
                        Dim SeqNum As Long = 0
                        ' The total is fixed when this order's pass starts, so the progress runs
                        ' from 1 to the number of linked transactions.
                        Dim TotalCount As Long = vSalesOrder.linkedTxnList.Count
                        ' Rows are inserted in list order. The stored SeqNum comes from each
                        ' object, so insertion order and the SeqNum column need not agree.
                        For Each vLinkedTxn As LinkedTxn In vSalesOrder.linkedTxnList
                            ' With four linked transactions, the events carry 1/4 through 4/4,
                            ' then start again at 1 for the next order.
                            SeqNum = SeqNum + 1
                            ' RecordEvent now reports progress within one order. It replaces the
                            ' overall gRecordSent/gTotalRecord figures sent during the parent
                            ' loop, and the count restarts at 1 for each order.
                            RaiseEvent RecordEvent(SeqNum, TotalCount)

                            ' Reset per child row so no column or value from the previous row
                            ' reaches this INSERT.
                            Sqlcolumns = ""
                            SqlValues = ""
                            ' One INSERT statement per linked transaction, each with its own
                            ' command and column list.
                            update_sql = "INSERT INTO linkedtxnret ( "
                            ' A new command for each row, so parameters from the previous linked
                            ' transaction are never present.
                            commandSQL = New SqlCommand()
                            With commandSQL
                                .Parameters.Clear()
                                ' This is the linked transaction's own TxnID field. The order's
                                ' TxnID is used in this pass only for the delete and the log.
                                If vLinkedTxn.TxnID <> "" Then
                                    ' A linked transaction with no TxnID leaves this column out.
                                    ' The next field's leading comma is trimmed when the lists are
                                    ' joined.
                                    .Parameters.AddWithValue("@TxnID", vLinkedTxn.TxnID)
                                    Sqlcolumns = Sqlcolumns & "TxnID"
                                    SqlValues = SqlValues & "@TxnID"
                                End If
                                ' TxnType and LinkType are stored as text as received, with no
                                ' mapping applied here.
                                If vLinkedTxn.TxnType <> "" Then
                                    .Parameters.AddWithValue("@TxnType", vLinkedTxn.TxnType)
                                    Sqlcolumns = Sqlcolumns & ",TxnType"
                                    SqlValues = SqlValues & ",@TxnType"
                                End If
                                If vLinkedTxn.TxnDate <> "" Then
                                    ' Same current-culture date rule as the parent fields. A bad
                                    ' date abandons the rest of this order's linked transactions.
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(vLinkedTxn.TxnDate))
                                    Sqlcolumns = Sqlcolumns & ",TxnDate"
                                    SqlValues = SqlValues & ",@TxnDate"
                                End If
                                If vLinkedTxn.RefNumber <> "" Then
                                    .Parameters.AddWithValue("@RefNumber", vLinkedTxn.RefNumber)
                                    Sqlcolumns = Sqlcolumns & ",RefNumber"
                                    SqlValues = SqlValues & ",@RefNumber"
                                End If
                                If vLinkedTxn.LinkType <> "" Then
                                    .Parameters.AddWithValue("@LinkType", vLinkedTxn.LinkType)
                                    Sqlcolumns = Sqlcolumns & ",LinkType"
                                    SqlValues = SqlValues & ",@LinkType"
                                End If
                                ' NumberStyles.Number allows a leading sign, so "-25.00" is stored
                                ' as -25.
                                If vLinkedTxn.Amount <> "" Then
                                    ' Same invariant-culture decimal rule as the parent amounts.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(vLinkedTxn.Amount, Globalization.CultureInfo.InvariantCulture))
                                    Sqlcolumns = Sqlcolumns & ",Amount"
                                    SqlValues = SqlValues & ",@Amount"
                                End If
                                ' PARENT_IDKEY is copied from the LinkedTxn object as it is.
                                ' Nothing here sets it from the order being processed.
                                If vLinkedTxn.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", vLinkedTxn.PARENT_IDKEY)
                                    Sqlcolumns = Sqlcolumns & ",PARENT_IDKEY"
                                    SqlValues = SqlValues & ",@PARENT_IDKEY"
                                End If
                                ' -1 marks an unset SeqNum, and any other value, including 0, is
                                ' written. ToString sends it as a string parameter. A numeric
                                ' column receives it through SQL Server's implicit conversion.
                                If vLinkedTxn.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", vLinkedTxn.SeqNum.ToString)
                                    Sqlcolumns = Sqlcolumns & ",SeqNum"
                                    SqlValues = SqlValues & ",@SeqNum"
                                End If
                                ' Same pairing rule as the salesorder INSERT. TxnID must stay
                                ' first because it is the only column without a leading comma.
                                update_sql = update_sql + Sqlcolumns.TrimStart(","c) + " ) VALUES ( " + SqlValues.TrimStart(","c) + " )"
                                ' Every child insert runs on oConnSQL, the same connection the
                                ' parent loop used.
                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = update_sql
                            End With
                            ' An error from the server lands in the Catch below, and the COMMIT
                            ' after the loop is not reached for this order.
                            commandSQL.ExecuteNonQuery()
                            commandSQL.Dispose()
                        Next
                        ' Reached only when every linked-transaction INSERT for this order has
                        ' succeeded.
                        ExecSQLServerTxnText("COMMIT TRANSACTION")
                    Catch ex As Exception
                        ' A failure abandons the rest of this order's linked transactions. The
                        ' delete and the rows inserted before it are rolled back, so the stored
                        ' rows stay as they were. The pass then continues with the next order.
                        If commandSQL IsNot Nothing Then commandSQL.Dispose()
                        RollbackSQLServerTxn()
                        ' The log names the parent order's TxnID, not the linked transaction's.
                        ' update_sql holds the failing INSERT, or only "INSERT INTO linkedtxnret (
                        ' " if a conversion threw before the lists were joined.
                        glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & vSalesOrder.TxnID & ". " & update_sql & " " & ex.Message, gMyName, False)
                        ' The recorded error carries only the exception message. Which order and
                        ' which child row failed appears only in the log entry above.
                        NewError(TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)
                    End Try
                Else
                    ' Any exception that escapes this delete is not caught in this method. It
                    ' leaves SQLServerPopulate, so the line and group passes do not run. Orders
                    ' taking this branch are also not checked for cancel.
                    DeleteChildRecordFromDB("linkedtxnret", vSalesOrder.TxnID)
                End If
            Next

            ' This pass starts only after the linked-transaction pass has handled every order in
            ' the list.
            For Each vSalesOrder As SalesOrder In _salesOrderList
                ' Same rule: an order with no lines gets only the delete, so the salesorderlineret
                ' rows stored under its TxnID are removed.
                If vSalesOrder.salesOrderLineRetList.Count > 0 Then
                    ' Each order's direct lines get their own Try, so one order's failure does not
                    ' stop the pass.
                    Try
                        ' Checked before BEGIN TRANSACTION, so a cancel here leaves no open
                        ' transaction for this order.
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        ' Clears this order's direct lines by the order's TxnID before reinserting
                        ' them. Lines belonging to a group are cleared separately in the group
                        ' pass. The delete and the inserts run in one transaction.
                        ExecSQLServerTxnText("BEGIN TRANSACTION")
                        ' Keyed on the order's TxnID. An empty TxnID passes an empty key.
                        DeleteChildRecordFromDB("salesorderlineret", vSalesOrder.TxnID)
                        ' Raised once per order that has direct lines.
                        RaiseEvent StatusEvent("Sending to database: SalesOrderLineRet")
                        ' A local progress count only. The row's SeqNum column comes from
                        ' vSalesOrderLineRet.SeqNum.
                        Dim SeqNum As Long = 0
                        ' Counts direct lines only. Grouped lines sit in each group's own list and
                        ' are not part of this number.
                        Dim TotalCount As Long = vSalesOrder.salesOrderLineRetList.Count
                        ' Lines are inserted in list order, one statement per line.
                        For Each vSalesOrderLineRet As SalesOrderLineRet In vSalesOrder.salesOrderLineRetList
                            SeqNum = SeqNum + 1
                            RaiseEvent RecordEvent(SeqNum, TotalCount)

                            ' Reset per line so the previous line's columns do not carry into this
                            ' INSERT.
                            Sqlcolumns = ""
                            SqlValues = ""
                            ' One INSERT per line, each with a fresh column list.
                            update_sql = "INSERT INTO salesorderlineret ( "
                            ' A fresh command per line, so the previous line's parameters are not
                            ' present.
                            commandSQL = New SqlCommand()
                            With commandSQL
                                .Parameters.Clear()
                                ' TxnLineID is the only column without a leading comma and must
                                ' stay first.
                                If vSalesOrderLineRet.TxnLineID <> "" Then
                                    ' A line with no TxnLineID leaves the column out, and the next
                                    ' field's comma is trimmed when the lists are joined.
                                    .Parameters.AddWithValue("@TxnLineID", vSalesOrderLineRet.TxnLineID)
                                    Sqlcolumns = Sqlcolumns & "TxnLineID"
                                    SqlValues = SqlValues & "@TxnLineID"
                                End If
                                ' ItemRef ListID and FullName are copied independently. With only
                                ' FullName present, the ListID column gets the table default.
                                If vSalesOrderLineRet.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", vSalesOrderLineRet.ItemRef_ListID)
                                    Sqlcolumns = Sqlcolumns & ",ItemRef_ListID"
                                    SqlValues = SqlValues & ",@ItemRef_ListID"
                                End If
                                If vSalesOrderLineRet.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", vSalesOrderLineRet.ItemRef_FullName)
                                    Sqlcolumns = Sqlcolumns & ",ItemRef_FullName"
                                    SqlValues = SqlValues & ",@ItemRef_FullName"
                                End If
                                If vSalesOrderLineRet.Desc <> "" Then
                                    ' Desc is a T-SQL keyword, as in ORDER BY ... DESC, so the
                                    ' column must be bracketed. The parameter has a different
                                    ' name, and only the VALUES text and the parameter collection
                                    ' need to agree on it.
                                    .Parameters.AddWithValue("@FooDesc", vSalesOrderLineRet.Desc)
                                    Sqlcolumns = Sqlcolumns & ",[Desc]"
                                    SqlValues = SqlValues & ",@FooDesc"
                                End If
                                If vSalesOrderLineRet.Quantity <> "" Then
                                    ' Quantity, Rate, RatePercent, Amount and Invoiced all go
                                    ' through Convert.ToDecimal with the invariant culture. One
                                    ' unreadable value abandons the remaining lines of this order.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(vSalesOrderLineRet.Quantity, Globalization.CultureInfo.InvariantCulture))
                                    Sqlcolumns = Sqlcolumns & ",Quantity"
                                    SqlValues = SqlValues & ",@Quantity"
                                End If
                                ' UnitOfMeasure is stored as text with no conversion.
                                If vSalesOrderLineRet.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", vSalesOrderLineRet.UnitOfMeasure)
                                    Sqlcolumns = Sqlcolumns & ",UnitOfMeasure"
                                    SqlValues = SqlValues & ",@UnitOfMeasure"
                                End If
                                ' OverrideUOMSetRef ListID and FullName are each written only when
                                ' present.
                                If vSalesOrderLineRet.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", vSalesOrderLineRet.OverrideUOMSetRef_ListID)
                                    Sqlcolumns = Sqlcolumns & ",OverrideUOMSetRef_ListID"
                                    SqlValues = SqlValues & ",@OverrideUOMSetRef_ListID"
                                End If
                                If vSalesOrderLineRet.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", vSalesOrderLineRet.OverrideUOMSetRef_FullName)
                                    Sqlcolumns = Sqlcolumns & ",OverrideUOMSetRef_FullName"
                                    SqlValues = SqlValues & ",@OverrideUOMSetRef_FullName"
                                End If
                                ' "19.99" is stored as 19.99. Amount is not recomputed from
                                ' Quantity times Rate, so Quantity 3, Rate 19.99 and Amount 50 are
                                ' stored together as given.
                                If vSalesOrderLineRet.Rate <> "" Then
                                    .Parameters.AddWithValue("@Rate", Convert.ToDecimal(vSalesOrderLineRet.Rate, Globalization.CultureInfo.InvariantCulture))
                                    Sqlcolumns = Sqlcolumns & ",Rate"
                                    SqlValues = SqlValues & ",@Rate"
                                End If
                                ' RatePercent is stored as the number given: "10" becomes 10, not
                                ' 0.1.
                                If vSalesOrderLineRet.RatePercent <> "" Then
                                    .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(vSalesOrderLineRet.RatePercent, Globalization.CultureInfo.InvariantCulture))
                                    Sqlcolumns = Sqlcolumns & ",RatePercent"
                                    SqlValues = SqlValues & ",@RatePercent"
                                End If
                                If vSalesOrderLineRet.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", vSalesOrderLineRet.ClassRef_ListID)
                                    Sqlcolumns = Sqlcolumns & ",ClassRef_ListID"
                                    SqlValues = SqlValues & ",@ClassRef_ListID"
                                End If
                                If vSalesOrderLineRet.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", vSalesOrderLineRet.ClassRef_FullName)
                                    Sqlcolumns = Sqlcolumns & ",ClassRef_FullName"
                                    SqlValues = SqlValues & ",@ClassRef_FullName"
                                End If
                                If vSalesOrderLineRet.Amount <> "" Then
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(vSalesOrderLineRet.Amount, Globalization.CultureInfo.InvariantCulture))
                                    Sqlcolumns = Sqlcolumns & ",Amount"
                                    SqlValues = SqlValues & ",@Amount"
                                End If
                                ' InvSiteRef and InvSiteLocRef are two independent pairs. Each
                                ' ListID and FullName is added only when non-empty.
                                If vSalesOrderLineRet.InvSiteRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", vSalesOrderLineRet.InvSiteRef_ListID)
                                    Sqlcolumns = Sqlcolumns & ",InvSiteRef_ListID"
                                    SqlValues = SqlValues & ",@InvSiteRef_ListID"
                                End If
                                If vSalesOrderLineRet.InvSiteRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", vSalesOrderLineRet.InvSiteRef_FullName)
                                    Sqlcolumns = Sqlcolumns & ",InvSiteRef_FullName"
                                    SqlValues = SqlValues & ",@InvSiteRef_FullName"
                                End If
                                If vSalesOrderLineRet.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", vSalesOrderLineRet.InvSiteLocRef_ListID)
                                    Sqlcolumns = Sqlcolumns & ",InvSiteLocRef_ListID"
                                    SqlValues = SqlValues & ",@InvSiteLocRef_ListID"
                                End If
                                If vSalesOrderLineRet.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", vSalesOrderLineRet.InvSiteLocRef_FullName)
                                    Sqlcolumns = Sqlcolumns & ",InvSiteLocRef_FullName"
                                    SqlValues = SqlValues & ",@InvSiteLocRef_FullName"
                                End If
                                ' SerialNumber and LotNumber are both written when present.
                                ' Nothing here requires that only one of them is set.
                                If vSalesOrderLineRet.SerialNumber <> "" Then
                                    .Parameters.AddWithValue("@SerialNumber", vSalesOrderLineRet.SerialNumber)
                                    Sqlcolumns = Sqlcolumns & ",SerialNumber"
                                    SqlValues = SqlValues & ",@SerialNumber"
                                End If
                                If vSalesOrderLineRet.LotNumber <> "" Then
                                    .Parameters.AddWithValue("@LotNumber", vSalesOrderLineRet.LotNumber)
                                    Sqlcolumns = Sqlcolumns & ",LotNumber"
                                    SqlValues = SqlValues & ",@LotNumber"
                                End If
                                ' SalesTaxCodeRef ListID and FullName are each written only when
                                ' present.
                                If vSalesOrderLineRet.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", vSalesOrderLineRet.SalesTaxCodeRef_ListID)
                                    Sqlcolumns = Sqlcolumns & ",SalesTaxCodeRef_ListID"
                                    SqlValues = SqlValues & ",@SalesTaxCodeRef_ListID"
                                End If
                                If vSalesOrderLineRet.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", vSalesOrderLineRet.SalesTaxCodeRef_FullName)
                                    Sqlcolumns = Sqlcolumns & ",SalesTaxCodeRef_FullName"
                                    SqlValues = SqlValues & ",@SalesTaxCodeRef_FullName"
                                End If
                                ' Invoiced goes through the same invariant decimal conversion as
                                ' Quantity, so "2.5" is stored as 2.5.
                                If vSalesOrderLineRet.Invoiced <> "" Then
                                    .Parameters.AddWithValue("@Invoiced", Convert.ToDecimal(vSalesOrderLineRet.Invoiced, Globalization.CultureInfo.InvariantCulture))
                                    Sqlcolumns = Sqlcolumns & ",Invoiced"
                                    SqlValues = SqlValues & ",@Invoiced"
                                End If
                                If vSalesOrderLineRet.IsManuallyClosed <> "" Then
                                    ' Only "True" or "False" strings are accepted here; any other
                                    ' text abandons the remaining lines of this order.
                                    .Parameters.AddWithValue("@IsManuallyClosed", Convert.ToBoolean(vSalesOrderLineRet.IsManuallyClosed))
                                    Sqlcolumns = Sqlcolumns & ",IsManuallyClosed"
                                    SqlValues = SqlValues & ",@IsManuallyClosed"
                                End If
                                ' Other1 and Other2 are plain text with no conversion.
                                If vSalesOrderLineRet.Other1 <> "" Then
                                    .Parameters.AddWithValue("@Other1", vSalesOrderLineRet.Other1)
                                    Sqlcolumns = Sqlcolumns & ",Other1"
                                    SqlValues = SqlValues & ",@Other1"
                                End If
                                If vSalesOrderLineRet.Other2 <> "" Then
                                    .Parameters.AddWithValue("@Other2", vSalesOrderLineRet.Other2)
                                    Sqlcolumns = Sqlcolumns & ",Other2"
                                    SqlValues = SqlValues & ",@Other2"
                                End If
                                ' The old rows for this order were deleted above, so an empty
                                ' custom field here leaves the new row's column at its table
                                ' default. A value from a previous load is not kept.
                                If vSalesOrderLineRet.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", vSalesOrderLineRet.CustomField1)
                                    Sqlcolumns = Sqlcolumns & ",CustomField1"
                                    SqlValues = SqlValues & ",@CustomField1"
                                End If
                                If vSalesOrderLineRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", vSalesOrderLineRet.CustomField2)
                                    Sqlcolumns = Sqlcolumns & ",CustomField2"
                                    SqlValues = SqlValues & ",@CustomField2"
                                End If
                                If vSalesOrderLineRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", vSalesOrderLineRet.CustomField3)
                                    Sqlcolumns = Sqlcolumns & ",CustomField3"
                                    SqlValues = SqlValues & ",@CustomField3"
                                End If
                                If vSalesOrderLineRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", vSalesOrderLineRet.CustomField4)
                                    Sqlcolumns = Sqlcolumns & ",CustomField4"
                                    SqlValues = SqlValues & ",@CustomField4"
                                End If
                                If vSalesOrderLineRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", vSalesOrderLineRet.CustomField5)
                                    Sqlcolumns = Sqlcolumns & ",CustomField5"
                                    SqlValues = SqlValues & ",@CustomField5"
                                End If
                                If vSalesOrderLineRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", vSalesOrderLineRet.CustomField6)
                                    Sqlcolumns = Sqlcolumns & ",CustomField6"
                                    SqlValues = SqlValues & ",@CustomField6"
                                End If
                                If vSalesOrderLineRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", vSalesOrderLineRet.CustomField7)
                                    Sqlcolumns = Sqlcolumns & ",CustomField7"
                                    SqlValues = SqlValues & ",@CustomField7"
                                End If
                                If vSalesOrderLineRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", vSalesOrderLineRet.CustomField8)
                                    Sqlcolumns = Sqlcolumns & ",CustomField8"
                                    SqlValues = SqlValues & ",@CustomField8"
                                End If
                                If vSalesOrderLineRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", vSalesOrderLineRet.CustomField9)
                                    Sqlcolumns = Sqlcolumns & ",CustomField9"
                                    SqlValues = SqlValues & ",@CustomField9"
                                End If
                                If vSalesOrderLineRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", vSalesOrderLineRet.CustomField10)
                                    Sqlcolumns = Sqlcolumns & ",CustomField10"
                                    SqlValues = SqlValues & ",@CustomField10"
                                End If
                                If vSalesOrderLineRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", vSalesOrderLineRet.CustomField11)
                                    Sqlcolumns = Sqlcolumns & ",CustomField11"
                                    SqlValues = SqlValues & ",@CustomField11"
                                End If
                                If vSalesOrderLineRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", vSalesOrderLineRet.CustomField12)
                                    Sqlcolumns = Sqlcolumns & ",CustomField12"
                                    SqlValues = SqlValues & ",@CustomField12"
                                End If
                                If vSalesOrderLineRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", vSalesOrderLineRet.CustomField13)
                                    Sqlcolumns = Sqlcolumns & ",CustomField13"
                                    SqlValues = SqlValues & ",@CustomField13"
                                End If
                                If vSalesOrderLineRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", vSalesOrderLineRet.CustomField14)
                                    Sqlcolumns = Sqlcolumns & ",CustomField14"
                                    SqlValues = SqlValues & ",@CustomField14"
                                End If
                                If vSalesOrderLineRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", vSalesOrderLineRet.CustomField15)
                                    Sqlcolumns = Sqlcolumns & ",CustomField15"
                                    SqlValues = SqlValues & ",@CustomField15"
                                End If
                                ' PARENT_IDKEY is copied from the line object as it is.
                                If vSalesOrderLineRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", vSalesOrderLineRet.PARENT_IDKEY)
                                    Sqlcolumns = Sqlcolumns & ",PARENT_IDKEY"
                                    SqlValues = SqlValues & ",@PARENT_IDKEY"
                                End If
                                ' Both parent keys are copied from the line object as they are.
                                ' Nothing here derives them from the order or the group.
                                If vSalesOrderLineRet.GroupPARENT_IDKEY <> "" Then
                                    ' For a direct line, GroupPARENT_IDKEY is written only when
                                    ' the line object carries one. This pass does not clear or
                                    ' check it.
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", vSalesOrderLineRet.GroupPARENT_IDKEY)
                                    Sqlcolumns = Sqlcolumns & ",GroupPARENT_IDKEY"
                                    SqlValues = SqlValues & ",@GroupPARENT_IDKEY"
                                End If
                                ' Same SeqNum rule as above: -1 means unset, and the value is sent
                                ' as a string.
                                If vSalesOrderLineRet.SeqNum <> -1 Then
                                    ' Same SeqNum rule as the other child tables. A SeqNum of 0 is
                                    ' written as "0".
                                    .Parameters.AddWithValue("@SeqNum", vSalesOrderLineRet.SeqNum.ToString)
                                    Sqlcolumns = Sqlcolumns & ",SeqNum"
                                    SqlValues = SqlValues & ",@SeqNum"
                                End If
                                ' The column and value lists pair by position, with TxnLineID
                                ' first.
                                update_sql = update_sql + Sqlcolumns.TrimStart(","c) + " ) VALUES ( " + SqlValues.TrimStart(","c) + " )"
                                ' Same connection as the parent writes and the linked-transaction
                                ' pass.
                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = update_sql
                            End With
                            ' An error here sends control to the Catch, so COMMIT is not reached
                            ' for this order.
                            commandSQL.ExecuteNonQuery()
                            commandSQL.Dispose()
                        Next
                        ' Reached only when every direct line of this order was inserted.
                        ExecSQLServerTxnText("COMMIT TRANSACTION")
                    Catch ex As Exception
                        ' A failure stops the remaining lines of this order only. Earlier inserts
                        ' and the delete are rolled back, and the next order is processed.
                        If commandSQL IsNot Nothing Then commandSQL.Dispose()
                        ' Runs after a failure, once the failing command has been disposed.
                        RollbackSQLServerTxn()
                        ' The log names the order's TxnID. update_sql shows the line INSERT that
                        ' failed, or its opening text if a conversion threw first.
                        glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & vSalesOrder.TxnID & ". " & update_sql & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)
                    End Try
                Else
                    ' As with the linked-transaction delete, an exception escaping here is not
                    ' caught in this method. It leaves SQLServerPopulate, and the group pass does
                    ' not run.
                    DeleteChildRecordFromDB("salesorderlineret", vSalesOrder.TxnID)
                End If
            Next

            ' The group pass runs last, after the direct lines of every order have been handled.
            For Each vSalesOrder As SalesOrder In _salesOrderList
                ' An order with no line groups gets only the group delete and none of the
                ' nested-line handling, so its stored group rows are removed but its grouped
                ' lines stay.
                If vSalesOrder.salesOrderLineGroupRetList.Count > 0 Then
                    ' One Try per order covers all of its groups and nested lines together.
                    Try
                        ' Checked before BEGIN TRANSACTION, so leaving here opens no transaction.
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        ' Group rows are cleared by the order's TxnID. Their nested lines are
                        ' cleared per group further down, after each group row is inserted. All
                        ' of this order's group deletes and inserts run in one transaction.
                        ExecSQLServerTxnText("BEGIN TRANSACTION")
                        ' Keyed on the order's TxnID, the same key the direct-line delete used.
                        DeleteChildRecordFromDB("salesorderlinegroupret", vSalesOrder.TxnID)
                        RaiseEvent StatusEvent("Sending to database: SalesOrderLineGroupRet")
                        ' Progress counts groups only. Nested lines raise no RecordEvent.
                        Dim SeqNum As Long = 0
                        ' With two groups, the events carry 1/2 and 2/2, whatever number of nested
                        ' lines the groups hold.
                        Dim TotalCount As Long = vSalesOrder.salesOrderLineGroupRetList.Count
                        ' Groups are handled in list order. Each group's row and all of its nested
                        ' lines are finished before the next group starts.
                        For Each vSalesOrderLineGroupRet As SalesOrderLineGroupRet In vSalesOrder.salesOrderLineGroupRetList
                            SeqNum = SeqNum + 1
                            RaiseEvent RecordEvent(SeqNum, TotalCount)
                            ' Reset before the group row so no column from the previous group's
                            ' nested lines reaches this INSERT.
                            Sqlcolumns = ""
                            SqlValues = ""
                            ' One INSERT per group row.
                            update_sql = "INSERT INTO salesorderlinegroupret ( "
                            commandSQL = New SqlCommand()
                            With commandSQL
                                .Parameters.Clear()
                                ' TxnLineID is the only column without a leading comma and must
                                ' stay first. The same value later keys the delete of this group's
                                ' nested lines.
                                If vSalesOrderLineGroupRet.TxnLineID <> "" Then
                                    ' A group with no TxnLineID leaves this column out, and the
                                    ' later delete of its nested lines is keyed on an empty value.
                                    .Parameters.AddWithValue("@TxnLineID", vSalesOrderLineGroupRet.TxnLineID)
                                    Sqlcolumns = Sqlcolumns & "TxnLineID"
                                    SqlValues = SqlValues & "@TxnLineID"
                                End If
                                If vSalesOrderLineGroupRet.ItemGroupRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", vSalesOrderLineGroupRet.ItemGroupRef_ListID)
                                    Sqlcolumns = Sqlcolumns & ",ItemGroupRef_ListID"
                                    SqlValues = SqlValues & ",@ItemGroupRef_ListID"
                                End If
                                If vSalesOrderLineGroupRet.ItemGroupRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", vSalesOrderLineGroupRet.ItemGroupRef_FullName)
                                    Sqlcolumns = Sqlcolumns & ",ItemGroupRef_FullName"
                                    SqlValues = SqlValues & ",@ItemGroupRef_FullName"
                                End If
                                If vSalesOrderLineGroupRet.Desc <> "" Then
                                    ' Same bracketed [Desc] column and differently named parameter
                                    ' as in the line table.
                                    .Parameters.AddWithValue("@FooDesc", vSalesOrderLineGroupRet.Desc)
                                    Sqlcolumns = Sqlcolumns & ",[Desc]"
                                    SqlValues = SqlValues & ",@FooDesc"
                                End If
                                If vSalesOrderLineGroupRet.Quantity <> "" Then
                                    ' Group quantity uses the same invariant decimal conversion as
                                    ' the line quantities.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(vSalesOrderLineGroupRet.Quantity, Globalization.CultureInfo.InvariantCulture))
                                    Sqlcolumns = Sqlcolumns & ",Quantity"
                                    SqlValues = SqlValues & ",@Quantity"
                                End If
                                If vSalesOrderLineGroupRet.IsPrintItemsInGroup <> "" Then
                                    ' Same Convert.ToBoolean rule: only "True" or "False" strings
                                    ' are accepted.
                                    .Parameters.AddWithValue("@IsPrintItemsInGroup", Convert.ToBoolean(vSalesOrderLineGroupRet.IsPrintItemsInGroup))
                                    Sqlcolumns = Sqlcolumns & ",IsPrintItemsInGroup"
                                    SqlValues = SqlValues & ",@IsPrintItemsInGroup"
                                End If
                                If vSalesOrderLineGroupRet.TotalAmount <> "" Then
                                    ' The group total is stored as given and is not checked
                                    ' against its nested lines' amounts.
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(vSalesOrderLineGroupRet.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                                    Sqlcolumns = Sqlcolumns & ",TotalAmount"
                                    SqlValues = SqlValues & ",@TotalAmount"
                                End If
                                ' Custom fields on group rows follow the same plain-string,
                                ' skip-if-empty rule. Because the old group rows were deleted, an
                                ' empty value means the table default.
                                If vSalesOrderLineGroupRet.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", vSalesOrderLineGroupRet.CustomField1)
                                    Sqlcolumns = Sqlcolumns & ",CustomField1"
                                    SqlValues = SqlValues & ",@CustomField1"
                                End If
                                If vSalesOrderLineGroupRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", vSalesOrderLineGroupRet.CustomField2)
                                    Sqlcolumns = Sqlcolumns & ",CustomField2"
                                    SqlValues = SqlValues & ",@CustomField2"
                                End If
                                If vSalesOrderLineGroupRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", vSalesOrderLineGroupRet.CustomField3)
                                    Sqlcolumns = Sqlcolumns & ",CustomField3"
                                    SqlValues = SqlValues & ",@CustomField3"
                                End If
                                If vSalesOrderLineGroupRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", vSalesOrderLineGroupRet.CustomField4)
                                    Sqlcolumns = Sqlcolumns & ",CustomField4"
                                    SqlValues = SqlValues & ",@CustomField4"
                                End If
                                If vSalesOrderLineGroupRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", vSalesOrderLineGroupRet.CustomField5)
                                    Sqlcolumns = Sqlcolumns & ",CustomField5"
                                    SqlValues = SqlValues & ",@CustomField5"
                                End If
                                If vSalesOrderLineGroupRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", vSalesOrderLineGroupRet.CustomField6)
                                    Sqlcolumns = Sqlcolumns & ",CustomField6"
                                    SqlValues = SqlValues & ",@CustomField6"
                                End If
                                If vSalesOrderLineGroupRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", vSalesOrderLineGroupRet.CustomField7)
                                    Sqlcolumns = Sqlcolumns & ",CustomField7"
                                    SqlValues = SqlValues & ",@CustomField7"
                                End If
                                If vSalesOrderLineGroupRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", vSalesOrderLineGroupRet.CustomField8)
                                    Sqlcolumns = Sqlcolumns & ",CustomField8"
                                    SqlValues = SqlValues & ",@CustomField8"
                                End If
                                If vSalesOrderLineGroupRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", vSalesOrderLineGroupRet.CustomField9)
                                    Sqlcolumns = Sqlcolumns & ",CustomField9"
                                    SqlValues = SqlValues & ",@CustomField9"
                                End If
                                If vSalesOrderLineGroupRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", vSalesOrderLineGroupRet.CustomField10)
                                    Sqlcolumns = Sqlcolumns & ",CustomField10"
                                    SqlValues = SqlValues & ",@CustomField10"
                                End If
                                If vSalesOrderLineGroupRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", vSalesOrderLineGroupRet.CustomField11)
                                    Sqlcolumns = Sqlcolumns & ",CustomField11"
                                    SqlValues = SqlValues & ",@CustomField11"
                                End If
                                If vSalesOrderLineGroupRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", vSalesOrderLineGroupRet.CustomField12)
                                    Sqlcolumns = Sqlcolumns & ",CustomField12"
                                    SqlValues = SqlValues & ",@CustomField12"
                                End If
                                If vSalesOrderLineGroupRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", vSalesOrderLineGroupRet.CustomField13)
                                    Sqlcolumns = Sqlcolumns & ",CustomField13"
                                    SqlValues = SqlValues & ",@CustomField13"
                                End If
                                If vSalesOrderLineGroupRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", vSalesOrderLineGroupRet.CustomField14)
                                    Sqlcolumns = Sqlcolumns & ",CustomField14"
                                    SqlValues = SqlValues & ",@CustomField14"
                                End If
                                If vSalesOrderLineGroupRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", vSalesOrderLineGroupRet.CustomField15)
                                    Sqlcolumns = Sqlcolumns & ",CustomField15"
                                    SqlValues = SqlValues & ",@CustomField15"
                                End If
                                ' PARENT_IDKEY is copied from the group object as it is.
                                If vSalesOrderLineGroupRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", vSalesOrderLineGroupRet.PARENT_IDKEY)
                                    Sqlcolumns = Sqlcolumns & ",PARENT_IDKEY"
                                    SqlValues = SqlValues & ",@PARENT_IDKEY"
                                End If
                                ' The group row's own GroupPARENT_IDKEY is copied as given.
                                ' Nothing here derives it from another group.
                                If vSalesOrderLineGroupRet.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", vSalesOrderLineGroupRet.GroupPARENT_IDKEY)
                                    Sqlcolumns = Sqlcolumns & ",GroupPARENT_IDKEY"
                                    SqlValues = SqlValues & ",@GroupPARENT_IDKEY"
                                End If
                                ' Same SeqNum rule: -1 means unset, and any other value is sent as
                                ' text.
                                If vSalesOrderLineGroupRet.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", vSalesOrderLineGroupRet.SeqNum.ToString)
                                    Sqlcolumns = Sqlcolumns & ",SeqNum"
                                    SqlValues = SqlValues & ",@SeqNum"
                                End If
                                ' If every field of a group is empty, the text has empty column
                                ' and value lists. SQL Server rejects it, and this order's whole
                                ' group pass is rolled back.
                                update_sql = update_sql + Sqlcolumns.TrimStart(","c) + " ) VALUES ( " + SqlValues.TrimStart(","c) + " )"
                                .Connection = oConnSQL
                                .CommandType = CommandType.Text
                                .CommandText = update_sql
                            End With
                            ' The group row is inserted before any of its nested lines, within the
                            ' same transaction.
                            commandSQL.ExecuteNonQuery()
                            ' The group row is written before its nested lines are touched. A
                            ' failure among the nested lines rolls back the group row with the
                            ' rest of this order's group pass. If the group insert itself fails,
                            ' none of that group's lines are cleared or written.
                            commandSQL.Dispose()

                            ' Lines inside a group go into salesorderlineret, the same table as
                            ' the order's direct lines. They are cleared by the group's TxnLineID,
                            ' not by the order's TxnID. This pass runs after the line pass, so
                            ' this delete always happens after the order's direct lines have been
                            ' rewritten.
                            DeleteChildRecordFromDB("salesorderlineret", vSalesOrderLineGroupRet.TxnLineID)
                            ' Nested lines use the same column mapping as the direct lines above,
                            ' so a change to one block needs the same change in the other.
                            For Each vSalesOrderLineRet As SalesOrderLineRet In vSalesOrderLineGroupRet.salesOrderLineRetList
                                ' Reset per nested line so the group row's or the previous line's
                                ' columns do not carry over.
                                Sqlcolumns = ""
                                ' Cleared together with Sqlcolumns, so both lists start empty for
                                ' this nested line.
                                SqlValues = ""
                                update_sql = "INSERT INTO salesorderlineret ( "
                                ' A fresh command per nested line, so the group row's parameters
                                ' are not present.
                                commandSQL = New SqlCommand()
                                With commandSQL
                                    .Parameters.Clear()
                                    ' TxnLineID first, for the same leading-comma reason as the
                                    ' other INSERTs.
                                    If vSalesOrderLineRet.TxnLineID <> "" Then
                                        ' A nested line without TxnLineID leaves the column out,
                                        ' and the next field's leading comma is trimmed.
                                        .Parameters.AddWithValue("@TxnLineID", vSalesOrderLineRet.TxnLineID)
                                        Sqlcolumns = Sqlcolumns & "TxnLineID"
                                        SqlValues = SqlValues & "@TxnLineID"
                                    End If
                                    If vSalesOrderLineRet.ItemRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_ListID", vSalesOrderLineRet.ItemRef_ListID)
                                        Sqlcolumns = Sqlcolumns & ",ItemRef_ListID"
                                        SqlValues = SqlValues & ",@ItemRef_ListID"
                                    End If
                                    If vSalesOrderLineRet.ItemRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", vSalesOrderLineRet.ItemRef_FullName)
                                        Sqlcolumns = Sqlcolumns & ",ItemRef_FullName"
                                        SqlValues = SqlValues & ",@ItemRef_FullName"
                                    End If
                                    If vSalesOrderLineRet.Desc <> "" Then
                                        .Parameters.AddWithValue("@FooDesc", vSalesOrderLineRet.Desc)
                                        Sqlcolumns = Sqlcolumns & ",[Desc]"
                                        SqlValues = SqlValues & ",@FooDesc"
                                    End If
                                    If vSalesOrderLineRet.Quantity <> "" Then
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(vSalesOrderLineRet.Quantity, Globalization.CultureInfo.InvariantCulture))
                                        Sqlcolumns = Sqlcolumns & ",Quantity"
                                        SqlValues = SqlValues & ",@Quantity"
                                    End If
                                    If vSalesOrderLineRet.UnitOfMeasure <> "" Then
                                        .Parameters.AddWithValue("@UnitOfMeasure", vSalesOrderLineRet.UnitOfMeasure)
                                        Sqlcolumns = Sqlcolumns & ",UnitOfMeasure"
                                        SqlValues = SqlValues & ",@UnitOfMeasure"
                                    End If
                                    If vSalesOrderLineRet.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", vSalesOrderLineRet.OverrideUOMSetRef_ListID)
                                        Sqlcolumns = Sqlcolumns & ",OverrideUOMSetRef_ListID"
                                        SqlValues = SqlValues & ",@OverrideUOMSetRef_ListID"
                                    End If
                                    If vSalesOrderLineRet.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", vSalesOrderLineRet.OverrideUOMSetRef_FullName)
                                        Sqlcolumns = Sqlcolumns & ",OverrideUOMSetRef_FullName"
                                        SqlValues = SqlValues & ",@OverrideUOMSetRef_FullName"
                                    End If
                                    If vSalesOrderLineRet.Rate <> "" Then
                                        .Parameters.AddWithValue("@Rate", Convert.ToDecimal(vSalesOrderLineRet.Rate, Globalization.CultureInfo.InvariantCulture))
                                        Sqlcolumns = Sqlcolumns & ",Rate"
                                        SqlValues = SqlValues & ",@Rate"
                                    End If
                                    If vSalesOrderLineRet.RatePercent <> "" Then
                                        .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(vSalesOrderLineRet.RatePercent, Globalization.CultureInfo.InvariantCulture))
                                        Sqlcolumns = Sqlcolumns & ",RatePercent"
                                        SqlValues = SqlValues & ",@RatePercent"
                                    End If
                                    If vSalesOrderLineRet.ClassRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", vSalesOrderLineRet.ClassRef_ListID)
                                        Sqlcolumns = Sqlcolumns & ",ClassRef_ListID"
                                        SqlValues = SqlValues & ",@ClassRef_ListID"
                                    End If
                                    If vSalesOrderLineRet.ClassRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", vSalesOrderLineRet.ClassRef_FullName)
                                        Sqlcolumns = Sqlcolumns & ",ClassRef_FullName"
                                        SqlValues = SqlValues & ",@ClassRef_FullName"
                                    End If
                                    ' Amount is stored as given and not checked against Quantity
                                    ' and Rate or against the group's TotalAmount.
                                    If vSalesOrderLineRet.Amount <> "" Then
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(vSalesOrderLineRet.Amount, Globalization.CultureInfo.InvariantCulture))
                                        Sqlcolumns = Sqlcolumns & ",Amount"
                                        SqlValues = SqlValues & ",@Amount"
                                    End If
                                    If vSalesOrderLineRet.InvSiteRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_ListID", vSalesOrderLineRet.InvSiteRef_ListID)
                                        Sqlcolumns = Sqlcolumns & ",InvSiteRef_ListID"
                                        SqlValues = SqlValues & ",@InvSiteRef_ListID"
                                    End If
                                    If vSalesOrderLineRet.InvSiteRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_FullName", vSalesOrderLineRet.InvSiteRef_FullName)
                                        Sqlcolumns = Sqlcolumns & ",InvSiteRef_FullName"
                                        SqlValues = SqlValues & ",@InvSiteRef_FullName"
                                    End If
                                    If vSalesOrderLineRet.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", vSalesOrderLineRet.InvSiteLocRef_ListID)
                                        Sqlcolumns = Sqlcolumns & ",InvSiteLocRef_ListID"
                                        SqlValues = SqlValues & ",@InvSiteLocRef_ListID"
                                    End If
                                    If vSalesOrderLineRet.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", vSalesOrderLineRet.InvSiteLocRef_FullName)
                                        Sqlcolumns = Sqlcolumns & ",InvSiteLocRef_FullName"
                                        SqlValues = SqlValues & ",@InvSiteLocRef_FullName"
                                    End If
                                    If vSalesOrderLineRet.SerialNumber <> "" Then
                                        .Parameters.AddWithValue("@SerialNumber", vSalesOrderLineRet.SerialNumber)
                                        Sqlcolumns = Sqlcolumns & ",SerialNumber"
                                        SqlValues = SqlValues & ",@SerialNumber"
                                    End If
                                    If vSalesOrderLineRet.LotNumber <> "" Then
                                        .Parameters.AddWithValue("@LotNumber", vSalesOrderLineRet.LotNumber)
                                        Sqlcolumns = Sqlcolumns & ",LotNumber"
                                        SqlValues = SqlValues & ",@LotNumber"
                                    End If
                                    If vSalesOrderLineRet.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", vSalesOrderLineRet.SalesTaxCodeRef_ListID)
                                        Sqlcolumns = Sqlcolumns & ",SalesTaxCodeRef_ListID"
                                        SqlValues = SqlValues & ",@SalesTaxCodeRef_ListID"
                                    End If
                                    If vSalesOrderLineRet.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", vSalesOrderLineRet.SalesTaxCodeRef_FullName)
                                        Sqlcolumns = Sqlcolumns & ",SalesTaxCodeRef_FullName"
                                        SqlValues = SqlValues & ",@SalesTaxCodeRef_FullName"
                                    End If
                                    If vSalesOrderLineRet.Invoiced <> "" Then
                                        .Parameters.AddWithValue("@Invoiced", Convert.ToDecimal(vSalesOrderLineRet.Invoiced, Globalization.CultureInfo.InvariantCulture))
                                        Sqlcolumns = Sqlcolumns & ",Invoiced"
                                        SqlValues = SqlValues & ",@Invoiced"
                                    End If
                                    ' One unreadable flag in any nested line rolls back this
                                    ' order's whole group pass, including groups already written.
                                    If vSalesOrderLineRet.IsManuallyClosed <> "" Then
                                        .Parameters.AddWithValue("@IsManuallyClosed", Convert.ToBoolean(vSalesOrderLineRet.IsManuallyClosed))
                                        Sqlcolumns = Sqlcolumns & ",IsManuallyClosed"
                                        SqlValues = SqlValues & ",@IsManuallyClosed"
                                    End If
                                    If vSalesOrderLineRet.Other1 <> "" Then
                                        .Parameters.AddWithValue("@Other1", vSalesOrderLineRet.Other1)
                                        Sqlcolumns = Sqlcolumns & ",Other1"
                                        SqlValues = SqlValues & ",@Other1"
                                    End If
                                    If vSalesOrderLineRet.Other2 <> "" Then
                                        .Parameters.AddWithValue("@Other2", vSalesOrderLineRet.Other2)
                                        Sqlcolumns = Sqlcolumns & ",Other2"
                                        SqlValues = SqlValues & ",@Other2"
                                    End If
                                    If vSalesOrderLineRet.CustomField1 <> "" Then
                                        .Parameters.AddWithValue("@CustomField1", vSalesOrderLineRet.CustomField1)
                                        Sqlcolumns = Sqlcolumns & ",CustomField1"
                                        SqlValues = SqlValues & ",@CustomField1"
                                    End If
                                    If vSalesOrderLineRet.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@CustomField2", vSalesOrderLineRet.CustomField2)
                                        Sqlcolumns = Sqlcolumns & ",CustomField2"
                                        SqlValues = SqlValues & ",@CustomField2"
                                    End If
                                    If vSalesOrderLineRet.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@CustomField3", vSalesOrderLineRet.CustomField3)
                                        Sqlcolumns = Sqlcolumns & ",CustomField3"
                                        SqlValues = SqlValues & ",@CustomField3"
                                    End If
                                    If vSalesOrderLineRet.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@CustomField4", vSalesOrderLineRet.CustomField4)
                                        Sqlcolumns = Sqlcolumns & ",CustomField4"
                                        SqlValues = SqlValues & ",@CustomField4"
                                    End If
                                    If vSalesOrderLineRet.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@CustomField5", vSalesOrderLineRet.CustomField5)
                                        Sqlcolumns = Sqlcolumns & ",CustomField5"
                                        SqlValues = SqlValues & ",@CustomField5"
                                    End If
                                    If vSalesOrderLineRet.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@CustomField6", vSalesOrderLineRet.CustomField6)
                                        Sqlcolumns = Sqlcolumns & ",CustomField6"
                                        SqlValues = SqlValues & ",@CustomField6"
                                    End If
                                    If vSalesOrderLineRet.CustomField7 <> "" Then
                                        .Parameters.AddWithValue("@CustomField7", vSalesOrderLineRet.CustomField7)
                                        Sqlcolumns = Sqlcolumns & ",CustomField7"
                                        SqlValues = SqlValues & ",@CustomField7"
                                    End If
                                    If vSalesOrderLineRet.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@CustomField8", vSalesOrderLineRet.CustomField8)
                                        Sqlcolumns = Sqlcolumns & ",CustomField8"
                                        SqlValues = SqlValues & ",@CustomField8"
                                    End If
                                    If vSalesOrderLineRet.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@CustomField9", vSalesOrderLineRet.CustomField9)
                                        Sqlcolumns = Sqlcolumns & ",CustomField9"
                                        SqlValues = SqlValues & ",@CustomField9"
                                    End If
                                    If vSalesOrderLineRet.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@CustomField10", vSalesOrderLineRet.CustomField10)
                                        Sqlcolumns = Sqlcolumns & ",CustomField10"
                                        SqlValues = SqlValues & ",@CustomField10"
                                    End If
                                    If vSalesOrderLineRet.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@CustomField11", vSalesOrderLineRet.CustomField11)
                                        Sqlcolumns = Sqlcolumns & ",CustomField11"
                                        SqlValues = SqlValues & ",@CustomField11"
                                    End If
                                    If vSalesOrderLineRet.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@CustomField12", vSalesOrderLineRet.CustomField12)
                                        Sqlcolumns = Sqlcolumns & ",CustomField12"
                                        SqlValues = SqlValues & ",@CustomField12"
                                    End If
                                    If vSalesOrderLineRet.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@CustomField13", vSalesOrderLineRet.CustomField13)
                                        Sqlcolumns = Sqlcolumns & ",CustomField13"
                                        SqlValues = SqlValues & ",@CustomField13"
                                    End If
                                    If vSalesOrderLineRet.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@CustomField14", vSalesOrderLineRet.CustomField14)
                                        Sqlcolumns = Sqlcolumns & ",CustomField14"
                                        SqlValues = SqlValues & ",@CustomField14"
                                    End If
                                    If vSalesOrderLineRet.CustomField15 <> "" Then
                                        .Parameters.AddWithValue("@CustomField15", vSalesOrderLineRet.CustomField15)
                                        Sqlcolumns = Sqlcolumns & ",CustomField15"
                                        SqlValues = SqlValues & ",@CustomField15"
                                    End If
                                    ' PARENT_IDKEY is copied from the nested line object as it is.
                                    If vSalesOrderLineRet.PARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", vSalesOrderLineRet.PARENT_IDKEY)
                                        Sqlcolumns = Sqlcolumns & ",PARENT_IDKEY"
                                        SqlValues = SqlValues & ",@PARENT_IDKEY"
                                    End If
                                    ' Copied from the nested line object. This code does not set
                                    ' it from the enclosing group's TxnLineID.
                                    If vSalesOrderLineRet.GroupPARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", vSalesOrderLineRet.GroupPARENT_IDKEY)
                                        Sqlcolumns = Sqlcolumns & ",GroupPARENT_IDKEY"
                                        SqlValues = SqlValues & ",@GroupPARENT_IDKEY"
                                    End If
                                    ' Written as stored on the nested line object. The group's own
                                    ' SeqNum plays no part.
                                    If vSalesOrderLineRet.SeqNum <> -1 Then
                                        .Parameters.AddWithValue("@SeqNum", vSalesOrderLineRet.SeqNum.ToString)
                                        Sqlcolumns = Sqlcolumns & ",SeqNum"
                                        SqlValues = SqlValues & ",@SeqNum"
                                    End If
                                    ' The same pairing rule applies: columns and values are joined
                                    ' in step, by position.
                                    update_sql = update_sql + Sqlcolumns.TrimStart(","c) + " ) VALUES ( " + SqlValues.TrimStart(","c) + " )"
                                    .Connection = oConnSQL
                                    .CommandType = CommandType.Text
                                    .CommandText = update_sql
                                End With
                                ' An error here ends this order's group pass, and control moves to
                                ' the Catch.
                                commandSQL.ExecuteNonQuery()
                                ' Disposed before the next nested line creates its own command.
                                commandSQL.Dispose()
                            Next

                        Next
                        ' Reached only when every group of this order and all their nested lines
                        ' were inserted.
                        ExecSQLServerTxnText("COMMIT TRANSACTION")
                    Catch ex As Exception
                        ' Any failure in a group or in its nested lines abandons the remaining
                        ' groups of this order, and this order's group deletes and inserts are
                        ' rolled back. The log names the order's TxnID, not the group's
                        ' TxnLineID. The pass then continues with the next order.
                        If commandSQL IsNot Nothing Then commandSQL.Dispose()
                        ' Undoes this order's group deletes and inserts, including the per-group
                        ' line deletes made inside the loop.
                        RollbackSQLServerTxn()
                        ' update_sql holds either a group INSERT or a nested-line INSERT,
                        ' whichever was being built when the error was raised.
                        glog.LogEntry(gError, "Error Populating Sql server db. TxnID:" & vSalesOrder.TxnID & ". " & update_sql & " " & ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Sql server db", ex.Message, "", Nothing)
                    End Try
                Else
                    ' An exception escaping this delete is not caught in this method. Because this
                    ' is the last pass, only the remaining orders' group handling is lost.
                    DeleteChildRecordFromDB("salesorderlinegroupret", vSalesOrder.TxnID)
                End If
            Next
        End If
    End Sub

#End Region

End Class
