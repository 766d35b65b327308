Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client

Partial Public Class SalesOrders

#Region "Populate Database"

    ''' <summary>
    ''' Writes each sales order header to salesorder, choosing UPDATE or INSERT from a count by
    ''' TxnID. When gSupportSubTablesPopulate is set, three more passes over the same list replace
    ''' linkedtxnret, salesorderlineret and salesorderlinegroupret rows. Values are always bound as
    ''' parameters; only the fixed column names are joined into the SQL text. A failure is logged
    ''' and the loop moves on; cancelling returns from the method at once.
    ''' </summary>
    Private Sub MySQLServerPopulate(ByVal _salesOrderList As List(Of SalesOrder))

        ' _sql holds only the existence query, and its text is the same for every order. Only the
        ' bound @TxnID changes from one check to the next, so each check builds a new command from
        ' this one string. The failure log never prints _sql, so a failing check is reported with
        ' the emptied sql variable and the order's TxnID.
        Dim _sql As String = ""
        ' sql holds the statement most recently built and is written into the error log by every
        ' Catch below. It is cleared at the start of each header iteration, so a failure in the
        ' existence check logs an empty statement rather than the previous order's text.
        Dim sql As String = ""

        ' field1 collects column names and field2 the matching @placeholders. Both grow in the
        ' same order with the same separators, so the Nth column always lines up with the Nth
        ' placeholder. Adding a column means appending to both inside the same If block.
        Dim field1 As String = ""
        ' Every column after the first adds its comma in front, so neither list can end with a
        ' comma. The only stray comma can be at the start, and TrimStart removes it. Example:
        ' TxnID empty and TimeCreated set gives ",TimeCreated" and ",@TimeCreated", which trim to
        ' "TimeCreated" and "@TimeCreated". The UPDATE branch does not use field1 or field2. It
        ' appends to sql directly and uses its own Replace to remove a leading comma.
        Dim field2 As String = ""

        ' Declared As Object because it holds the boxed result of ExecuteScalar. It starts at 0,
        ' so when the existence check is skipped for the first order, that order takes the INSERT
        ' branch. It is declared once for the whole loop and only assigned where the check runs.
        Dim rows As Object = 0

        '
        'can you insert data into the table
        '
        Dim _repo As SalesOrder
        ' All headers are written before any child pass starts, so an order's child rows are
        ' written after every header in the list, not right after its own.
        For Each _repo In _salesOrderList
            '
            'see if order is there
            '
            Try

                '
                'check for cancel button
                '
                If gCancel = True Then
                    ' Cancel is checked once per order, before any of its statements run.
                    ' CancelEvent is raised before returning; this method does not undo rows it
                    ' has already written, and none of the child passes run.
                    RaiseEvent CancelEvent()
                    ' Exit Sub leaves from inside the Try without passing through the Catch. No
                    ' error is logged or recorded for a cancel, and gRecordSent has not yet been
                    ' raised for the order that was about to start.
                    Exit Sub
                End If

                '
                'update record counter
                '
                gRecordSent += 1

                '
                'update the form
                '
                sql = ""
                ' RaiseEvent calls the handlers synchronously inside this Try. An exception thrown
                ' by a handler is therefore caught below and logged as a database error for this
                ' order, and the order's header is not written.
                RaiseEvent StatusEvent("Sending to database: SalesOrder")
                ' gRecordSent was raised before any statement runs, so this figure counts orders
                ' attempted, including those that later fail. It is reported against gtotalRecord,
                ' which this method never changes.
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                '
                'if appenddata checked, check if id already exists. if it does update record else insert it
                '
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then
                    ' The TxnID is bound as a parameter, not joined into the text, so quotes or
                    ' other characters in it are passed as data. A count above zero selects the
                    ' UPDATE branch; if several rows share the TxnID, the UPDATE below changes all
                    ' of them.
                    _sql = "SELECT COUNT(*) FROM salesorder WHERE TxnID = @TxnID"
                    ' The count uses _sql, so sql stays free for the UPDATE or INSERT text that
                    ' the Catch logs.
                    commandMySQL = New MySqlCommand(_sql, oConnMySQL)
                    ' The @TxnID name here matches the placeholder in _sql. Because the TxnID is
                    ' bound as a value and not joined into the text, the same query text is reused
                    ' for every order.
                    commandMySQL.Parameters.AddWithValue("@TxnID", _repo.TxnID)
                    ' COUNT(*) without GROUP BY always yields exactly one row, so a successful
                    ' call returns a number. A connection or SQL error throws and is handled by
                    ' the Catch, skipping this order.
                    rows = commandMySQL.ExecuteScalar()
                    ' Disposing the command does not close oConnMySQL, which the UPDATE or INSERT
                    ' below reuses on the same connection. The count was copied into rows before
                    ' the dispose. The rows > 0 test after this block compares the boxed value at
                    ' run time: a count of 2 selects the UPDATE branch and 0 selects the INSERT
                    ' branch.
                    commandMySQL.Dispose()
                End If

                '
                'if the record already exists updatedb
                '
                If rows > 0 Then
                    ' The SET list has no comma before TimeCreated and a comma before every later
                    ' column, so the text assumes TimeCreated is present. Columns whose source
                    ' value is empty are left out of the statement, so an empty value never clears
                    ' a stored one: the existing column keeps what it already held.
                    sql = "UPDATE salesorder Set "
                    ' A new command for each order. It has no connection until .Connection is set
                    ' below, and Clear has nothing to remove on a fresh command. Every @name added
                    ' must appear in sql, and each name is added at most once per statement.
                    commandMySQL = New MySqlCommand
                    ' Inside this With block, each leading-dot call acts on the command just
                    ' created. The SET text grows in sql while the matching parameters are added
                    ' to the command. The two are joined only when CommandText is assigned at the
                    ' end of the block.
                    With commandMySQL
                        '
                        'clear command parameters
                        '
                        .Parameters.Clear()

                        ' VB string comparison treats Nothing as equal to "", so a property that
                        ' is Nothing is skipped the same way as an empty one. This holds for every
                        ' <> "" test in the method.
                        If _repo.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture, so the same text
                            ' can yield different dates on machines with different regional
                            ' settings. Text it cannot parse throws FormatException; the Catch
                            ' logs it and this order's header is not written.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_repo.TimeCreated))
                            ' Here TimeCreated is written without a comma. With TimeCreated set,
                            ' the text reads "UPDATE salesorder Set TimeCreated=@TimeCreated", and
                            ' every later column adds ",Name=@Name" after it.
                            sql &= "TimeCreated=@TimeCreated"
                        End If

                        ' TimeModified and every later column are appended with a leading comma.
                        ' When TimeCreated is empty, that comma is removed once the list is built.
                        If _repo.TimeModified <> "" Then
                            ' The value is converted before sql is extended, so a text that cannot
                            ' be parsed throws while TimeModified is still absent from sql. The
                            ' Catch then logs a SET list that stops at the last column added
                            ' before it, which shows how far the build got.
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_repo.TimeModified))
                            ' Example with both timestamps set: sql becomes "UPDATE salesorder Set
                            ' TimeCreated=@TimeCreated,TimeModified=@TimeModified".
                            sql &= ",TimeModified=@TimeModified"
                        End If

                        If _repo.EditSequence <> "" Then
                            ' EditSequence is bound as text and is never parsed, so any non-empty
                            ' value is written as it stands and cannot throw here.
                            .Parameters.AddWithValue("@EditSequence", _repo.EditSequence)
                            sql &= ",EditSequence=@EditSequence"
                        End If

                        ' The <> "" test runs before Integer.Parse, so an empty or Nothing
                        ' TxnNumber never reaches the parse. The column is left out of the SET
                        ' list instead.
                        If _repo.TxnNumber <> "" Then
                            ' Integer.Parse accepts an optional sign and surrounding white space
                            ' but no group separators: "1234" binds 1234, "1,234" throws
                            ' FormatException, and anything above 2147483647 throws
                            ' OverflowException. Either exception skips this order's header.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(_repo.TxnNumber))
                            sql &= ",TxnNumber=@TxnNumber"
                        End If

                        ' The ListID and FullName of each reference are tested on their own. A
                        ' record can therefore update one half and leave the other half as it was
                        ' stored. Example: ListID set and FullName empty changes only
                        ' CustomerRef_ListID. The same holds for the Class, Template, Terms,
                        ' SalesRep, ShipMethod, ItemSalesTax, Currency, CustomerMsg and
                        ' CustSalesTaxCode pairs below.
                        If _repo.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", _repo.CustomerRef_ListID)
                            sql &= ",CustomerRef_ListID=@CustomerRef_ListID"
                        End If

                        If _repo.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", _repo.CustomerRef_FullName)
                            sql &= ",CustomerRef_FullName=@CustomerRef_FullName"
                        End If

                        If _repo.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", _repo.ClassRef_ListID)
                            sql &= ",ClassRef_ListID=@ClassRef_ListID"
                        End If

                        If _repo.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", _repo.ClassRef_FullName)
                            sql &= ",ClassRef_FullName=@ClassRef_FullName"
                        End If

                        If _repo.TemplateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", _repo.TemplateRef_ListID)
                            sql &= ",TemplateRef_ListID=@TemplateRef_ListID"
                        End If

                        If _repo.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", _repo.TemplateRef_FullName)
                            sql &= ",TemplateRef_FullName=@TemplateRef_FullName"
                        End If

                        ' TxnDate goes through the same current-culture Convert.ToDateTime as the
                        ' timestamps. A date-only text binds as midnight of that day, and a text
                        ' that cannot be parsed skips this order's header.
                        If _repo.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_repo.TxnDate))
                            sql &= ",TxnDate=@TxnDate"
                        End If

                        If _repo.RefNumber <> "" Then
                            ' RefNumber is copied as text and never parsed, so a value such as
                            ' "00123" keeps its leading zeros here.
                            .Parameters.AddWithValue("@RefNumber", _repo.RefNumber)
                            sql &= ",RefNumber=@RefNumber"
                        End If

                        ' The billing and shipping address fields are plain text copies, each
                        ' tested on its own. On update, an empty BillAddress_City keeps the stored
                        ' city while a non-empty BillAddress_Addr1 beside it is replaced. Neither
                        ' address group affects the other.
                        If _repo.BillAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr1", _repo.BillAddress_Addr1)
                            sql &= ",BillAddress_Addr1=@BillAddress_Addr1"
                        End If

                        If _repo.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", _repo.BillAddress_Addr2)
                            sql &= ",BillAddress_Addr2=@BillAddress_Addr2"
                        End If

                        If _repo.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", _repo.BillAddress_Addr3)
                            sql &= ",BillAddress_Addr3=@BillAddress_Addr3"
                        End If

                        If _repo.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", _repo.BillAddress_Addr4)
                            sql &= ",BillAddress_Addr4=@BillAddress_Addr4"
                        End If

                        If _repo.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", _repo.BillAddress_Addr5)
                            sql &= ",BillAddress_Addr5=@BillAddress_Addr5"
                        End If

                        If _repo.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", _repo.BillAddress_City)
                            sql &= ",BillAddress_City=@BillAddress_City"
                        End If

                        If _repo.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", _repo.BillAddress_State)
                            sql &= ",BillAddress_State=@BillAddress_State"
                        End If

                        If _repo.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", _repo.BillAddress_PostalCode)
                            sql &= ",BillAddress_PostalCode=@BillAddress_PostalCode"
                        End If

                        If _repo.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", _repo.BillAddress_Country)
                            sql &= ",BillAddress_Country=@BillAddress_Country"
                        End If

                        If _repo.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", _repo.BillAddress_Note)
                            sql &= ",BillAddress_Note=@BillAddress_Note"
                        End If

                        ' The ship-to block repeats the bill-to block column for column. A column
                        ' added to one group has to be added to the other by hand if both should
                        ' carry it.
                        If _repo.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", _repo.ShipAddress_Addr1)
                            sql &= ",ShipAddress_Addr1=@ShipAddress_Addr1"
                        End If

                        If _repo.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", _repo.ShipAddress_Addr2)
                            sql &= ",ShipAddress_Addr2=@ShipAddress_Addr2"
                        End If

                        If _repo.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", _repo.ShipAddress_Addr3)
                            sql &= ",ShipAddress_Addr3=@ShipAddress_Addr3"
                        End If

                        If _repo.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", _repo.ShipAddress_Addr4)
                            sql &= ",ShipAddress_Addr4=@ShipAddress_Addr4"
                        End If

                        If _repo.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", _repo.ShipAddress_Addr5)
                            sql &= ",ShipAddress_Addr5=@ShipAddress_Addr5"
                        End If

                        If _repo.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", _repo.ShipAddress_City)
                            sql &= ",ShipAddress_City=@ShipAddress_City"
                        End If

                        If _repo.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", _repo.ShipAddress_State)
                            sql &= ",ShipAddress_State=@ShipAddress_State"
                        End If

                        If _repo.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", _repo.ShipAddress_PostalCode)
                            sql &= ",ShipAddress_PostalCode=@ShipAddress_PostalCode"
                        End If

                        If _repo.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", _repo.ShipAddress_Country)
                            sql &= ",ShipAddress_Country=@ShipAddress_Country"
                        End If

                        If _repo.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", _repo.ShipAddress_Note)
                            sql &= ",ShipAddress_Note=@ShipAddress_Note"
                        End If

                        ' PONumber is bound as text, like RefNumber, so values with leading zeros
                        ' or letters are stored unchanged.
                        If _repo.PONumber <> "" Then
                            .Parameters.AddWithValue("@PONumber", _repo.PONumber)
                            sql &= ",PONumber=@PONumber"
                        End If

                        If _repo.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", _repo.TermsRef_ListID)
                            sql &= ",TermsRef_ListID=@TermsRef_ListID"
                        End If

                        If _repo.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", _repo.TermsRef_FullName)
                            sql &= ",TermsRef_FullName=@TermsRef_FullName"
                        End If

                        ' DueDate uses the same Convert.ToDateTime as TxnDate. The two dates are
                        ' not compared here, so any pair of valid dates is stored as given.
                        If _repo.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(_repo.DueDate))
                            sql &= ",DueDate=@DueDate"
                        End If

                        If _repo.SalesRepRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", _repo.SalesRepRef_ListID)
                            sql &= ",SalesRepRef_ListID=@SalesRepRef_ListID"
                        End If

                        If _repo.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", _repo.SalesRepRef_FullName)
                            sql &= ",SalesRepRef_FullName=@SalesRepRef_FullName"
                        End If

                        If _repo.FOB <> "" Then
                            .Parameters.AddWithValue("@FOB", _repo.FOB)
                            sql &= ",FOB=@FOB"
                        End If

                        ' ShipDate follows the same parsing and the same skip-on-empty rule as the
                        ' other dates. On update, an empty ShipDate leaves the stored ship date in
                        ' place.
                        If _repo.ShipDate <> "" Then
                            .Parameters.AddWithValue("@ShipDate", Convert.ToDateTime(_repo.ShipDate))
                            sql &= ",ShipDate=@ShipDate"
                        End If

                        If _repo.ShipMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", _repo.ShipMethodRef_ListID)
                            sql &= ",ShipMethodRef_ListID=@ShipMethodRef_ListID"
                        End If

                        If _repo.ShipMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", _repo.ShipMethodRef_FullName)
                            sql &= ",ShipMethodRef_FullName=@ShipMethodRef_FullName"
                        End If

                        If _repo.Subtotal <> "" Then
                            ' Convert.ToDecimal parses with the invariant culture and allows group
                            ' separators, so "1,234.50" binds 1234.50 on any machine. The same
                            ' rule applies to every Convert.ToDecimal in this method.
                            .Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(_repo.Subtotal, Globalization.CultureInfo.InvariantCulture))
                            sql &= ",Subtotal=@Subtotal"
                        End If

                        If _repo.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", _repo.ItemSalesTaxRef_ListID)
                            sql &= ",ItemSalesTaxRef_ListID=@ItemSalesTaxRef_ListID"
                        End If

                        If _repo.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", _repo.ItemSalesTaxRef_FullName)
                            sql &= ",ItemSalesTaxRef_FullName=@ItemSalesTaxRef_FullName"
                        End If

                        If _repo.SalesTaxPercentage <> "" Then
                            ' The percentage is stored as written, with no scaling: "7.5" binds
                            ' 7.5, not 0.075.
                            .Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(_repo.SalesTaxPercentage, Globalization.CultureInfo.InvariantCulture))
                            sql &= ",SalesTaxPercentage=@SalesTaxPercentage"
                        End If

                        ' SalesTaxTotal is bound as given and is not recomputed from Subtotal and
                        ' SalesTaxPercentage. Example: with Subtotal 100 and percentage 7.5, a
                        ' SalesTaxTotal text of "7.00" is stored as 7.00, not 7.50.
                        If _repo.SalesTaxTotal <> "" Then
                            .Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(_repo.SalesTaxTotal, Globalization.CultureInfo.InvariantCulture))
                            sql &= ",SalesTaxTotal=@SalesTaxTotal"
                        End If

                        ' TotalAmount is also copied as given, so it is not checked against
                        ' Subtotal plus SalesTaxTotal.
                        If _repo.TotalAmount <> "" Then
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(_repo.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                            sql &= ",TotalAmount=@TotalAmount"
                        End If

                        If _repo.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", _repo.CurrencyRef_ListID)
                            sql &= ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If

                        If _repo.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", _repo.CurrencyRef_FullName)
                            sql &= ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If

                        If _repo.ExchangeRate <> "" Then
                            ' The exchange rate and the home-currency total are copied as given;
                            ' no figure is derived from another here.
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(_repo.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            sql &= ",ExchangeRate=@ExchangeRate"
                        End If

                        If _repo.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(_repo.TotalAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            sql &= ",TotalAmountInHomeCurrency=@TotalAmountInHomeCurrency"
                        End If

                        If _repo.IsManuallyClosed <> "" Then
                            ' Convert.ToBoolean accepts only "True" or "False", in any letter case
                            ' and with surrounding white space; "1", "0" or "yes" throw
                            ' FormatException and skip this order's header. The same rule applies
                            ' to every Convert.ToBoolean below.
                            .Parameters.AddWithValue("@IsManuallyClosed", Convert.ToBoolean(_repo.IsManuallyClosed))
                            sql &= ",IsManuallyClosed=@IsManuallyClosed"
                        End If

                        ' Same Convert.ToBoolean rule as IsManuallyClosed. An empty
                        ' IsFullyInvoiced leaves the column out, so on update the stored flag
                        ' keeps its value.
                        If _repo.IsFullyInvoiced <> "" Then
                            .Parameters.AddWithValue("@IsFullyInvoiced", Convert.ToBoolean(_repo.IsFullyInvoiced))
                            sql &= ",IsFullyInvoiced=@IsFullyInvoiced"
                        End If

                        ' Memo can contain quotes, commas or semicolons, because it travels as a
                        ' bound value. Only the fixed column name is added to sql.
                        If _repo.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", _repo.Memo)
                            sql &= ",Memo=@Memo"
                        End If

                        If _repo.CustomerMsgRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", _repo.CustomerMsgRef_ListID)
                            sql &= ",CustomerMsgRef_ListID=@CustomerMsgRef_ListID"
                        End If

                        If _repo.CustomerMsgRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", _repo.CustomerMsgRef_FullName)
                            sql &= ",CustomerMsgRef_FullName=@CustomerMsgRef_FullName"
                        End If

                        ' IsToBePrinted, IsToBeEmailed and IsTaxIncluded are three independent
                        ' flags. Each is converted and written only when its own text is
                        ' non-empty.
                        If _repo.IsToBePrinted <> "" Then
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(_repo.IsToBePrinted))
                            sql &= ",IsToBePrinted=@IsToBePrinted"
                        End If

                        If _repo.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(_repo.IsToBeEmailed))
                            sql &= ",IsToBeEmailed=@IsToBeEmailed"
                        End If

                        If _repo.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(_repo.IsTaxIncluded))
                            sql &= ",IsTaxIncluded=@IsTaxIncluded"
                        End If

                        If _repo.CustSalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", _repo.CustSalesTaxCodeRef_ListID)
                            sql &= ",CustSalesTaxCodeRef_ListID=@CustSalesTaxCodeRef_ListID"
                        End If

                        If _repo.CustSalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", _repo.CustSalesTaxCodeRef_FullName)
                            sql &= ",CustSalesTaxCodeRef_FullName=@CustSalesTaxCodeRef_FullName"
                        End If

                        ' Other is a free text column copied as it stands.
                        If _repo.Other <> "" Then
                            .Parameters.AddWithValue("@Other", _repo.Other)
                            sql &= ",Other=@Other"
                        End If

                        ' ExternalGUID is bound as the string it arrives as; it is not parsed or
                        ' checked for format.
                        If _repo.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", _repo.ExternalGUID)
                            sql &= ",ExternalGUID=@ExternalGUID"
                        End If

                        ' CustomField1 through CustomField15 are copied as text, each only when
                        ' non-empty, so on update an empty field keeps its stored value.
                        If _repo.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", _repo.CustomField1)
                            sql &= ",CustomField1=@CustomField1"
                        End If

                        If _repo.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", _repo.CustomField2)
                            sql &= ",CustomField2=@CustomField2"
                        End If

                        If _repo.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", _repo.CustomField3)
                            sql &= ",CustomField3=@CustomField3"
                        End If

                        If _repo.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", _repo.CustomField4)
                            sql &= ",CustomField4=@CustomField4"
                        End If

                        If _repo.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", _repo.CustomField5)
                            sql &= ",CustomField5=@CustomField5"
                        End If

                        If _repo.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", _repo.CustomField6)
                            sql &= ",CustomField6=@CustomField6"
                        End If

                        If _repo.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", _repo.CustomField7)
                            sql &= ",CustomField7=@CustomField7"
                        End If

                        If _repo.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", _repo.CustomField8)
                            sql &= ",CustomField8=@CustomField8"
                        End If

                        If _repo.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", _repo.CustomField9)
                            sql &= ",CustomField9=@CustomField9"
                        End If

                        If _repo.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", _repo.CustomField10)
                            sql &= ",CustomField10=@CustomField10"
                        End If

                        If _repo.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", _repo.CustomField11)
                            sql &= ",CustomField11=@CustomField11"
                        End If

                        If _repo.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", _repo.CustomField12)
                            sql &= ",CustomField12=@CustomField12"
                        End If

                        If _repo.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", _repo.CustomField13)
                            sql &= ",CustomField13=@CustomField13"
                        End If

                        If _repo.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", _repo.CustomField14)
                            sql &= ",CustomField14=@CustomField14"
                        End If

                        If _repo.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", _repo.CustomField15)
                            sql &= ",CustomField15=@CustomField15"
                        End If

                        'LocalQuickBooks Data Fields
                        .Parameters.AddWithValue("@LSData", "")
                        ' Unlike every other column, LSData is set on each UPDATE no matter what
                        ' the source record holds, so every update resets it to an empty string.
                        ' The INSERT branch never names LSData, so a new row gets the column's
                        ' default there instead.
                        sql &= ",LSData=@LSData"
                        ' Example with TimeCreated empty and TimeModified set: the text starts
                        ' "UPDATE salesorder Set ,TimeModified=@TimeModified", and this Replace
                        ' turns it into "UPDATE salesorder Set TimeModified=@TimeModified". LSData
                        ' is appended unconditionally just before, so at least one column always
                        ' follows Set. The Replace runs before UserData and the WHERE clause are
                        ' added.
                        sql = sql.Replace("UPDATE salesorder Set ,", "UPDATE salesorder Set ")

                        If _repo.UserData <> "" Then
                            ' UserData is written on update and on insert whenever it is present,
                            ' whatever gSupportUserDataField holds; in this method that flag only
                            ' decides whether the existence check runs.
                            .Parameters.AddWithValue("@UserData", _repo.UserData)
                            ' UserData is appended after the Replace. LSData already holds the
                            ' first place in the list, so the leading comma here is always needed.
                            sql &= ",UserData=@UserData"
                        End If

                        ' If(_repo.TxnID, "") turns Nothing into an empty string, so @TxnID always
                        ' has a bound value. When TxnID is empty, the WHERE clause matches only
                        ' rows whose TxnID is an empty string.
                        .Parameters.AddWithValue("@TxnID", If(_repo.TxnID, ""))
                        ' Ties the UPDATE to the TxnID the existence check counted; every row
                        ' carrying that TxnID receives the same values.
                        sql &= " WHERE TxnID=@TxnID"
                        '
                        'create command object
                        '
                        .Connection = oConnMySQL
                        ' A text command: the string is sent as SQL and its @names are bound from
                        ' Parameters by name.
                        .CommandType = CommandType.Text
                        ' CommandText is assigned after every column and the WHERE clause are in
                        ' sql, so the command runs the complete statement, for example "UPDATE
                        ' salesorder Set TimeModified=@TimeModified,LSData=@LSData WHERE
                        ' TxnID=@TxnID".
                        .CommandText = sql
                    End With

                    ' The row count returned by ExecuteNonQuery is ignored, so the counter below
                    ' rises once per executed UPDATE even if no stored value changed. An exception
                    ' here goes straight to the Catch without counting.
                    commandMySQL.ExecuteNonQuery()
                    ' The command is disposed straight after it runs. If ExecuteNonQuery throws,
                    ' this line is skipped and the Catch disposes the command instead.
                    commandMySQL.Dispose()
                    ' gRowsUpdated and gRowsAdded rise only after a statement succeeds, so
                    ' together they fall short of gRecordSent by the number of orders whose header
                    ' failed.
                    GlobalVariable.gRowsUpdated += 1

                Else

                    ' field1 and field2 are declared for the whole method, so they must be emptied
                    ' before each statement. Without this, the previous order's columns would be
                    ' prefixed to this one and the column list would no longer match the
                    ' parameters bound below.
                    field1 = ""
                    field2 = ""
                    ' Columns whose source value is empty are left out of the INSERT, so they take
                    ' the table's default rather than an explicit empty string.
                    sql = "INSERT INTO salesorder ( "
                    ' Each INSERT gets its own command object. The previous order's command has
                    ' already been disposed, so only the variable is reused, not its parameters or
                    ' text.
                    commandMySQL = New MySqlCommand
                    With commandMySQL
                        '
                        'clear command parameters
                        '
                        .Parameters.Clear()
                        '
                        'insert the values here
                        '
                        If _repo.TxnID <> "" Then
                            ' TxnID opens both lists without a leading comma and every later
                            ' column adds one; the comma left in front when TxnID is empty is
                            ' trimmed.
                            .Parameters.AddWithValue("@TxnID", _repo.TxnID)
                            field1 &= "TxnID"
                            field2 &= "@TxnID"
                        End If

                        ' In the INSERT, TimeCreated carries a leading comma, unlike the UPDATE,
                        ' because TxnID opens this list. Example with both set: field1 is
                        ' "TxnID,TimeCreated".
                        If _repo.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_repo.TimeCreated))
                            field1 &= ",TimeCreated"
                            field2 &= ",@TimeCreated"
                        End If

                        If _repo.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_repo.TimeModified))
                            field1 &= ",TimeModified"
                            field2 &= ",@TimeModified"
                        End If

                        If _repo.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _repo.EditSequence)
                            field1 &= ",EditSequence"
                            field2 &= ",@EditSequence"
                        End If

                        If _repo.TxnNumber <> "" Then
                            ' Same Integer.Parse rules as in the UPDATE branch. If it throws, this
                            ' order gets no header row, but the child passes later still process
                            ' the order, because they loop over the whole list.
                            .Parameters.AddWithValue("@TxnNumber", Integer.Parse(_repo.TxnNumber))
                            field1 &= ",TxnNumber"
                            field2 &= ",@TxnNumber"
                        End If

                        If _repo.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", _repo.CustomerRef_ListID)
                            field1 &= ",CustomerRef_ListID"
                            field2 &= ",@CustomerRef_ListID"
                        End If

                        If _repo.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", _repo.CustomerRef_FullName)
                            field1 &= ",CustomerRef_FullName"
                            field2 &= ",@CustomerRef_FullName"
                        End If

                        If _repo.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", _repo.ClassRef_ListID)
                            field1 &= ",ClassRef_ListID"
                            field2 &= ",@ClassRef_ListID"
                        End If

                        If _repo.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", _repo.ClassRef_FullName)
                            field1 &= ",ClassRef_FullName"
                            field2 &= ",@ClassRef_FullName"
                        End If

                        If _repo.TemplateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", _repo.TemplateRef_ListID)
                            field1 &= ",TemplateRef_ListID"
                            field2 &= ",@TemplateRef_ListID"
                        End If

                        If _repo.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", _repo.TemplateRef_FullName)
                            field1 &= ",TemplateRef_FullName"
                            field2 &= ",@TemplateRef_FullName"
                        End If

                        If _repo.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_repo.TxnDate))
                            field1 &= ",TxnDate"
                            field2 &= ",@TxnDate"
                        End If

                        If _repo.RefNumber <> "" Then
                            ' RefNumber is inserted as text, with the same no-parse rule as on
                            ' update.
                            .Parameters.AddWithValue("@RefNumber", _repo.RefNumber)
                            field1 &= ",RefNumber"
                            field2 &= ",@RefNumber"
                        End If

                        If _repo.BillAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr1", _repo.BillAddress_Addr1)
                            field1 &= ",BillAddress_Addr1"
                            field2 &= ",@BillAddress_Addr1"
                        End If

                        If _repo.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", _repo.BillAddress_Addr2)
                            field1 &= ",BillAddress_Addr2"
                            field2 &= ",@BillAddress_Addr2"
                        End If

                        If _repo.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", _repo.BillAddress_Addr3)
                            field1 &= ",BillAddress_Addr3"
                            field2 &= ",@BillAddress_Addr3"
                        End If

                        If _repo.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", _repo.BillAddress_Addr4)
                            field1 &= ",BillAddress_Addr4"
                            field2 &= ",@BillAddress_Addr4"
                        End If

                        If _repo.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", _repo.BillAddress_Addr5)
                            field1 &= ",BillAddress_Addr5"
                            field2 &= ",@BillAddress_Addr5"
                        End If

                        If _repo.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", _repo.BillAddress_City)
                            field1 &= ",BillAddress_City"
                            field2 &= ",@BillAddress_City"
                        End If

                        If _repo.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", _repo.BillAddress_State)
                            field1 &= ",BillAddress_State"
                            field2 &= ",@BillAddress_State"
                        End If

                        If _repo.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", _repo.BillAddress_PostalCode)
                            field1 &= ",BillAddress_PostalCode"
                            field2 &= ",@BillAddress_PostalCode"
                        End If

                        If _repo.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", _repo.BillAddress_Country)
                            field1 &= ",BillAddress_Country"
                            field2 &= ",@BillAddress_Country"
                        End If

                        If _repo.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", _repo.BillAddress_Note)
                            field1 &= ",BillAddress_Note"
                            field2 &= ",@BillAddress_Note"
                        End If

                        If _repo.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", _repo.ShipAddress_Addr1)
                            field1 &= ",ShipAddress_Addr1"
                            field2 &= ",@ShipAddress_Addr1"
                        End If

                        If _repo.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", _repo.ShipAddress_Addr2)
                            field1 &= ",ShipAddress_Addr2"
                            field2 &= ",@ShipAddress_Addr2"
                        End If

                        If _repo.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", _repo.ShipAddress_Addr3)
                            field1 &= ",ShipAddress_Addr3"
                            field2 &= ",@ShipAddress_Addr3"
                        End If

                        If _repo.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", _repo.ShipAddress_Addr4)
                            field1 &= ",ShipAddress_Addr4"
                            field2 &= ",@ShipAddress_Addr4"
                        End If

                        If _repo.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", _repo.ShipAddress_Addr5)
                            field1 &= ",ShipAddress_Addr5"
                            field2 &= ",@ShipAddress_Addr5"
                        End If

                        If _repo.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", _repo.ShipAddress_City)
                            field1 &= ",ShipAddress_City"
                            field2 &= ",@ShipAddress_City"
                        End If

                        If _repo.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", _repo.ShipAddress_State)
                            field1 &= ",ShipAddress_State"
                            field2 &= ",@ShipAddress_State"
                        End If

                        If _repo.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", _repo.ShipAddress_PostalCode)
                            field1 &= ",ShipAddress_PostalCode"
                            field2 &= ",@ShipAddress_PostalCode"
                        End If

                        If _repo.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", _repo.ShipAddress_Country)
                            field1 &= ",ShipAddress_Country"
                            field2 &= ",@ShipAddress_Country"
                        End If

                        If _repo.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", _repo.ShipAddress_Note)
                            field1 &= ",ShipAddress_Note"
                            field2 &= ",@ShipAddress_Note"
                        End If

                        If _repo.PONumber <> "" Then
                            .Parameters.AddWithValue("@PONumber", _repo.PONumber)
                            field1 &= ",PONumber"
                            field2 &= ",@PONumber"
                        End If

                        If _repo.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", _repo.TermsRef_ListID)
                            field1 &= ",TermsRef_ListID"
                            field2 &= ",@TermsRef_ListID"
                        End If

                        If _repo.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", _repo.TermsRef_FullName)
                            field1 &= ",TermsRef_FullName"
                            field2 &= ",@TermsRef_FullName"
                        End If

                        If _repo.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(_repo.DueDate))
                            field1 &= ",DueDate"
                            field2 &= ",@DueDate"
                        End If

                        If _repo.SalesRepRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", _repo.SalesRepRef_ListID)
                            field1 &= ",SalesRepRef_ListID"
                            field2 &= ",@SalesRepRef_ListID"
                        End If

                        If _repo.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", _repo.SalesRepRef_FullName)
                            field1 &= ",SalesRepRef_FullName"
                            field2 &= ",@SalesRepRef_FullName"
                        End If

                        If _repo.FOB <> "" Then
                            .Parameters.AddWithValue("@FOB", _repo.FOB)
                            field1 &= ",FOB"
                            field2 &= ",@FOB"
                        End If

                        If _repo.ShipDate <> "" Then
                            .Parameters.AddWithValue("@ShipDate", Convert.ToDateTime(_repo.ShipDate))
                            field1 &= ",ShipDate"
                            field2 &= ",@ShipDate"
                        End If

                        If _repo.ShipMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", _repo.ShipMethodRef_ListID)
                            field1 &= ",ShipMethodRef_ListID"
                            field2 &= ",@ShipMethodRef_ListID"
                        End If

                        If _repo.ShipMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", _repo.ShipMethodRef_FullName)
                            field1 &= ",ShipMethodRef_FullName"
                            field2 &= ",@ShipMethodRef_FullName"
                        End If

                        If _repo.Subtotal <> "" Then
                            ' Amounts use the same invariant-culture Convert.ToDecimal as in the
                            ' UPDATE branch. Example: "1,234.50" inserts 1234.50, while "12,5"
                            ' inserts 125 because the comma is taken as a group separator.
                            .Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(_repo.Subtotal, Globalization.CultureInfo.InvariantCulture))
                            field1 &= ",Subtotal"
                            field2 &= ",@Subtotal"
                        End If

                        If _repo.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", _repo.ItemSalesTaxRef_ListID)
                            field1 &= ",ItemSalesTaxRef_ListID"
                            field2 &= ",@ItemSalesTaxRef_ListID"
                        End If

                        If _repo.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", _repo.ItemSalesTaxRef_FullName)
                            field1 &= ",ItemSalesTaxRef_FullName"
                            field2 &= ",@ItemSalesTaxRef_FullName"
                        End If

                        If _repo.SalesTaxPercentage <> "" Then
                            .Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(_repo.SalesTaxPercentage, Globalization.CultureInfo.InvariantCulture))
                            field1 &= ",SalesTaxPercentage"
                            field2 &= ",@SalesTaxPercentage"
                        End If

                        If _repo.SalesTaxTotal <> "" Then
                            .Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(_repo.SalesTaxTotal, Globalization.CultureInfo.InvariantCulture))
                            field1 &= ",SalesTaxTotal"
                            field2 &= ",@SalesTaxTotal"
                        End If

                        If _repo.TotalAmount <> "" Then
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(_repo.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                            field1 &= ",TotalAmount"
                            field2 &= ",@TotalAmount"
                        End If

                        If _repo.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", _repo.CurrencyRef_ListID)
                            field1 &= ",CurrencyRef_ListID"
                            field2 &= ",@CurrencyRef_ListID"
                        End If

                        If _repo.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", _repo.CurrencyRef_FullName)
                            field1 &= ",CurrencyRef_FullName"
                            field2 &= ",@CurrencyRef_FullName"
                        End If

                        If _repo.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(_repo.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            field1 &= ",ExchangeRate"
                            field2 &= ",@ExchangeRate"
                        End If

                        If _repo.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(_repo.TotalAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            field1 &= ",TotalAmountInHomeCurrency"
                            field2 &= ",@TotalAmountInHomeCurrency"
                        End If

                        If _repo.IsManuallyClosed <> "" Then
                            ' The INSERT applies the same Convert.ToBoolean rule to every flag. An
                            ' empty flag is left out, so the new row takes the column's default.
                            .Parameters.AddWithValue("@IsManuallyClosed", Convert.ToBoolean(_repo.IsManuallyClosed))
                            field1 &= ",IsManuallyClosed"
                            field2 &= ",@IsManuallyClosed"
                        End If

                        If _repo.IsFullyInvoiced <> "" Then
                            .Parameters.AddWithValue("@IsFullyInvoiced", Convert.ToBoolean(_repo.IsFullyInvoiced))
                            field1 &= ",IsFullyInvoiced"
                            field2 &= ",@IsFullyInvoiced"
                        End If

                        If _repo.Memo <> "" Then
                            .Parameters.AddWithValue("@Memo", _repo.Memo)
                            field1 &= ",Memo"
                            field2 &= ",@Memo"
                        End If

                        If _repo.CustomerMsgRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", _repo.CustomerMsgRef_ListID)
                            field1 &= ",CustomerMsgRef_ListID"
                            field2 &= ",@CustomerMsgRef_ListID"
                        End If

                        If _repo.CustomerMsgRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", _repo.CustomerMsgRef_FullName)
                            field1 &= ",CustomerMsgRef_FullName"
                            field2 &= ",@CustomerMsgRef_FullName"
                        End If

                        If _repo.IsToBePrinted <> "" Then
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(_repo.IsToBePrinted))
                            field1 &= ",IsToBePrinted"
                            field2 &= ",@IsToBePrinted"
                        End If

                        If _repo.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(_repo.IsToBeEmailed))
                            field1 &= ",IsToBeEmailed"
                            field2 &= ",@IsToBeEmailed"
                        End If

                        If _repo.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(_repo.IsTaxIncluded))
                            field1 &= ",IsTaxIncluded"
                            field2 &= ",@IsTaxIncluded"
                        End If

                        If _repo.CustSalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", _repo.CustSalesTaxCodeRef_ListID)
                            field1 &= ",CustSalesTaxCodeRef_ListID"
                            field2 &= ",@CustSalesTaxCodeRef_ListID"
                        End If

                        If _repo.CustSalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", _repo.CustSalesTaxCodeRef_FullName)
                            field1 &= ",CustSalesTaxCodeRef_FullName"
                            field2 &= ",@CustSalesTaxCodeRef_FullName"
                        End If

                        If _repo.Other <> "" Then
                            .Parameters.AddWithValue("@Other", _repo.Other)
                            field1 &= ",Other"
                            field2 &= ",@Other"
                        End If

                        If _repo.ExternalGUID <> "" Then
                            ' ExternalGUID is inserted as the same unchecked text as on update.
                            .Parameters.AddWithValue("@ExternalGUID", _repo.ExternalGUID)
                            field1 &= ",ExternalGUID"
                            field2 &= ",@ExternalGUID"
                        End If

                        If _repo.CustomField1 <> "" Then
                            ' Header custom fields are inserted one by one, and only the non-empty
                            ' ones appear in the column list. Example: only CustomField3 set adds
                            ' ",CustomField3" and ",@CustomField3".
                            .Parameters.AddWithValue("@CustomField1", _repo.CustomField1)
                            field1 &= ",CustomField1"
                            field2 &= ",@CustomField1"
                        End If

                        If _repo.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", _repo.CustomField2)
                            field1 &= ",CustomField2"
                            field2 &= ",@CustomField2"
                        End If

                        If _repo.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", _repo.CustomField3)
                            field1 &= ",CustomField3"
                            field2 &= ",@CustomField3"
                        End If

                        If _repo.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", _repo.CustomField4)
                            field1 &= ",CustomField4"
                            field2 &= ",@CustomField4"
                        End If

                        If _repo.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", _repo.CustomField5)
                            field1 &= ",CustomField5"
                            field2 &= ",@CustomField5"
                        End If

                        If _repo.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", _repo.CustomField6)
                            field1 &= ",CustomField6"
                            field2 &= ",@CustomField6"
                        End If

                        If _repo.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", _repo.CustomField7)
                            field1 &= ",CustomField7"
                            field2 &= ",@CustomField7"
                        End If

                        If _repo.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", _repo.CustomField8)
                            field1 &= ",CustomField8"
                            field2 &= ",@CustomField8"
                        End If

                        If _repo.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", _repo.CustomField9)
                            field1 &= ",CustomField9"
                            field2 &= ",@CustomField9"
                        End If

                        If _repo.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", _repo.CustomField10)
                            field1 &= ",CustomField10"
                            field2 &= ",@CustomField10"
                        End If

                        If _repo.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", _repo.CustomField11)
                            field1 &= ",CustomField11"
                            field2 &= ",@CustomField11"
                        End If

                        If _repo.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", _repo.CustomField12)
                            field1 &= ",CustomField12"
                            field2 &= ",@CustomField12"
                        End If

                        If _repo.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", _repo.CustomField13)
                            field1 &= ",CustomField13"
                            field2 &= ",@CustomField13"
                        End If

                        If _repo.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", _repo.CustomField14)
                            field1 &= ",CustomField14"
                            field2 &= ",@CustomField14"
                        End If

                        If _repo.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", _repo.CustomField15)
                            field1 &= ",CustomField15"
                            field2 &= ",@CustomField15"
                        End If

                        If _repo.UserData <> "" Then
                            ' UserData is the last column. If every property, UserData included,
                            ' is empty, both lists stay empty and the statement becomes "INSERT
                            ' INTO salesorder (  ) VALUES (  )".
                            .Parameters.AddWithValue("@UserData", _repo.UserData)
                            field1 &= ",UserData"
                            field2 &= ",@UserData"
                        End If

                        ' Example with only TxnID and RefNumber set: "INSERT INTO salesorder (
                        ' TxnID,RefNumber ) VALUES ( @TxnID,@RefNumber )".
                        sql &= field1.TrimStart(","c) & " ) VALUES ( " & field2.TrimStart(","c) & " )"
                        '
                        'create command object
                        '
                        .Connection = oConnMySQL
                        ' CommandType.Text is already the default for a new MySqlCommand, so this
                        ' line only states that choice explicitly.
                        .CommandType = CommandType.Text
                        ' Example with TxnID, TxnDate and TotalAmount set: CommandText is "INSERT
                        ' INTO salesorder ( TxnID,TxnDate,TotalAmount ) VALUES (
                        ' @TxnID,@TxnDate,@TotalAmount )", with three parameters bound.
                        .CommandText = sql
                    End With

                    ' If the server rejects the row, the exception goes to the Catch; the order is
                    ' then counted as sent but not as added.
                    commandMySQL.ExecuteNonQuery()
                    ' The command is disposed before the counter rises. If the INSERT throws, the
                    ' Catch disposes the command and the counter is left unchanged.
                    commandMySQL.Dispose()
                    ' Counted only after the INSERT returns without error.
                    GlobalVariable.gRowsAdded += 1
                End If

            Catch er As Exception
                '
                'log it
                '
                If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                ' _repo is the current loop item, so the logged TxnID belongs to the failing
                ' order. sql holds whatever statement was being built, which can be partial when a
                ' conversion threw partway through. The bound values are not in the text.
                glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & _repo.TxnID & ". " & sql & " " & er.Message, gMyName, False)
                '
                'log it to the table
                '
                NewError(TableNameQB, "Populating MySQL server db", er.Message, "")
                ' The failure is logged with the TxnID and the statement text, then recorded
                ' through NewError; the loop goes on with the next order, so one bad record does
                ' not stop the run. Bound values do not appear in the logged text, only their
                ' @names.
                Continue For
            End Try
        Next

        '
        '******************LINKED SUBTABLES***************************************************************************************************************
        '
        If gSupportSubTablesPopulate = True Then
            '
            'LinkedTxn
            ''
            For Each _repo In _salesOrderList
                ' This test sits outside any Try, so linkedTxnList must not be Nothing; an
                ' exception here leaves the method instead of being logged, and later orders and
                ' passes are not written. When the list is empty only the delete in the Else
                ' branch runs, so linkedtxnret rows stored earlier for this order are removed. The
                ' pass covers every order in the list, whether or not its header write succeeded
                ' in the first loop.
                If _repo.linkedTxnList.Count > 0 Then
                    '
                    'delete everything
                    '
                    Try

                        '
                        'check for cancel button
                        '
                        If gCancel = True Then
                            ' Cancel is checked once per order in each child pass, not per line.
                            ' Returning here skips the remaining orders of this pass and every
                            ' later child pass.
                            RaiseEvent CancelEvent()
                            ' The cancel check comes before START TRANSACTION, so returning here
                            ' does not leave a transaction opened by this order.
                            Exit Sub
                        End If

                        '
                        'delete
                        '
                        ExecMySQLTxnText("START TRANSACTION")
                        ' The delete follows START TRANSACTION and precedes every insert. The
                        ' order's old linked rows and the new list are handled as one step that
                        ' ends either at COMMIT or at the rollback call in the Catch.
                        DeleteChildRecordFromDB("linkedtxnret", _repo.TxnID)
                        '
                        'update the form
                        '
                        RaiseEvent StatusEvent("Sending to database: LinkedTxn")
                        ' lineCount and lineTotal restart for every order, so RecordEvent reports
                        ' progress within this order's list and replaces the order-level figures
                        ' sent in the header pass. With three linked transactions the handler sees
                        ' (1,3), (2,3), (3,3).
                        Dim lineCount As Long = 0
                        ' The count is read once before the loop, so the total reported to
                        ' RecordEvent stays fixed. This branch is entered only when the list is
                        ' not empty, so lineTotal is at least 1 here.
                        Dim lineTotal As Long = _repo.linkedTxnList.Count
                        ' The old rows have already been deleted before this loop, in the same
                        ' transaction as the inserts. If one fails, the delete and the rows
                        ' inserted before it are rolled back, and this order's list is not
                        ' rewritten until a later run.
                        For Each _linkedTxn As LinkedTxn In _repo.linkedTxnList

                            '
                            'update total record count
                            '
                            lineCount += 1
                            '
                            'update record
                            '
                            RaiseEvent RecordEvent(lineCount, lineTotal)
                            ' Reset for every line, for the same reason as in the header pass.
                            field1 = ""
                            field2 = ""
                            ' Each linked row gets its own INSERT. A list of three linked
                            ' transactions produces three separate statements, not one multi-row
                            ' INSERT.
                            sql = "INSERT INTO linkedtxnret ( "
                            ' A new command for each row keeps one row's parameters from carrying
                            ' over into the next.
                            commandMySQL = New MySqlCommand
                            With commandMySQL
                                '
                                'clear command parameters
                                '
                                .Parameters.Clear()

                                ' This TxnID is the linked transaction's own value, taken from the
                                ' item, not _repo.TxnID.
                                If _linkedTxn.TxnID <> "" Then
                                    .Parameters.AddWithValue("@TxnID", _linkedTxn.TxnID)
                                    field1 &= "TxnID"
                                    field2 &= "@TxnID"
                                End If

                                If _linkedTxn.TxnType <> "" Then
                                    ' TxnType and LinkType are copied as text and are not checked
                                    ' against any list of allowed values.
                                    .Parameters.AddWithValue("@TxnType", _linkedTxn.TxnType)
                                    field1 &= ",TxnType"
                                    field2 &= ",@TxnType"
                                End If

                                If _linkedTxn.TxnDate <> "" Then
                                    ' Same current-culture parsing as the header dates; a failure
                                    ' ends this order's linked pass.
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_linkedTxn.TxnDate))
                                    field1 &= ",TxnDate"
                                    field2 &= ",@TxnDate"
                                End If

                                If _linkedTxn.RefNumber <> "" Then
                                    ' The linked RefNumber is stored as text, like the header
                                    ' RefNumber.
                                    .Parameters.AddWithValue("@RefNumber", _linkedTxn.RefNumber)
                                    field1 &= ",RefNumber"
                                    field2 &= ",@RefNumber"
                                End If

                                If _linkedTxn.LinkType <> "" Then
                                    .Parameters.AddWithValue("@LinkType", _linkedTxn.LinkType)
                                    field1 &= ",LinkType"
                                    field2 &= ",@LinkType"
                                End If

                                If _linkedTxn.Amount <> "" Then
                                    ' Same Convert.ToDecimal culture rule as the header amounts.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_linkedTxn.Amount, Globalization.CultureInfo.InvariantCulture))
                                    field1 &= ",Amount"
                                    field2 &= ",@Amount"
                                End If

                                If _linkedTxn.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY is copied from the item as given; when empty,
                                    ' the column is left to its default.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", _linkedTxn.PARENT_IDKEY)
                                    field1 &= ",PARENT_IDKEY"
                                    field2 &= ",@PARENT_IDKEY"
                                End If

                                ' -1 marks a missing sequence number, so the column is left out
                                ' and takes its default; any other value, including 0, is written.
                                ' It is bound as text, so 3 is sent as "3" and left to the server
                                ' to convert.
                                If _linkedTxn.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", _linkedTxn.SeqNum.ToString)
                                    field1 &= ",SeqNum"
                                    field2 &= ",@SeqNum"
                                End If

                                ' Example with TxnID, TxnType and Amount set: "INSERT INTO
                                ' linkedtxnret ( TxnID,TxnType,Amount ) VALUES (
                                ' @TxnID,@TxnType,@Amount )". TxnID carries no leading comma here
                                ' either, and a leading comma is trimmed.
                                sql &= field1.TrimStart(","c) & " ) VALUES ( " & field2.TrimStart(","c) & " )"
                                '
                                'create command object
                                '
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = sql
                            End With

                            ' Each row runs as soon as it is built. If row 3 of 5 fails, rows 1
                            ' and 2 have already been sent inside the open transaction, and
                            ' control jumps to the Catch without reaching COMMIT.
                            commandMySQL.ExecuteNonQuery()
                            commandMySQL.Dispose()
                        Next
                        ' COMMIT is sent only after every row of this order has run. It sits
                        ' inside the Try, so if COMMIT itself throws, the Catch still calls the
                        ' rollback and logs the last INSERT text held in sql.
                        ExecMySQLTxnText("COMMIT")

                    Catch er As Exception
                        '
                        'log it
                        '
                        If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                        ' The rollback call comes before the logging, so the transaction is ended
                        ' first. It also runs when START TRANSACTION or the delete was the step
                        ' that failed.
                        RollbackMySQLTxn()
                        ' sql is not cleared before the delete in this pass. When the delete or
                        ' START TRANSACTION fails, the logged text is the last statement built
                        ' earlier, either from a previous order or from the header pass.
                        glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & _repo.TxnID & ". " & sql & " " & er.Message, gMyName, False)
                        '
                        'log it to the table
                        '
                        NewError(TableNameQB, "Populating MySQL server db", er.Message, "")
                        ' When an insert fails, this order's linked rows are rolled back to what
                        ' was stored; the pass goes on with the next order.
                        Continue For

                    End Try
                Else
                    ' This delete sits outside any Try and outside the START TRANSACTION above. An
                    ' exception from it leaves the method and skips the remaining orders and
                    ' passes.
                    DeleteChildRecordFromDB("linkedtxnret", _repo.TxnID)
                End If
            Next
            '
            'SalesOrderLineRet
            ''
            For Each _repo In _salesOrderList
                ' Same rules as the linked pass: this test is outside the Try, so
                ' salesOrderLineRetList must not be Nothing, and an empty list gets only the
                ' delete, which removes previously stored lines for this order.
                If _repo.salesOrderLineRetList.Count > 0 Then

                    ' The delete and all inserts for one order share this Try, so a failed delete
                    ' also skips every insert for that order.
                    Try

                        '
                        'delete everything
                        '
                        '
                        'check for cancel button
                        '
                        If gCancel = True Then
                            ' Same once-per-order cancel check as the linked pass.
                            RaiseEvent CancelEvent()
                            ' As in the linked pass, the check runs before START TRANSACTION, so a
                            ' cancel leaves no transaction open for this order.
                            Exit Sub
                        End If

                        '
                        'delete
                        '
                        ExecMySQLTxnText("START TRANSACTION")
                        ' This delete is keyed by the order's TxnID. The group pass later deletes
                        ' nested lines in the same table by each group's TxnLineID, so the two
                        ' deletes on salesorderlineret use different keys.
                        DeleteChildRecordFromDB("salesorderlineret", _repo.TxnID)
                        '
                        'update the form
                        '
                        RaiseEvent StatusEvent("Sending to database: SalesOrderLineRet")
                        ' lineCount restarts at zero for every order. With four top-level lines,
                        ' RecordEvent reports (1,4) through (4,4).
                        Dim lineCount As Long = 0
                        ' Counts top-level lines only; groups and their nested lines are reported
                        ' in the group pass.
                        Dim lineTotal As Long = _repo.salesOrderLineRetList.Count
                        ' These are the order's top-level lines only; lines nested inside a group
                        ' are written by the group pass below, into the same table.
                        For Each _salesOrderRet As SalesOrderLineRet In _repo.salesOrderLineRetList

                            '
                            'update total record count
                            '
                            lineCount += 1
                            '
                            'update record
                            '
                            RaiseEvent RecordEvent(lineCount, lineTotal)
                            field1 = ""
                            field2 = ""
                            ' All top-level lines go to salesorderlineret. The nested lines
                            ' written by the group pass go to the same table, with the same column
                            ' set.
                            sql = "INSERT INTO salesorderlineret ( "
                            commandMySQL = New MySqlCommand
                            With commandMySQL
                                '
                                'clear command parameters
                                '
                                .Parameters.Clear()


                                ' TxnLineID opens both lists without a leading comma; a leading
                                ' comma is trimmed.
                                If _salesOrderRet.TxnLineID <> "" Then
                                    ' A line with an empty TxnLineID is still inserted, just
                                    ' without that column, so the column takes its default.
                                    .Parameters.AddWithValue("@TxnLineID", _salesOrderRet.TxnLineID)
                                    field1 &= "TxnLineID"
                                    field2 &= "@TxnLineID"
                                End If

                                If _salesOrderRet.ItemRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_ListID", _salesOrderRet.ItemRef_ListID)
                                    field1 &= ",ItemRef_ListID"
                                    field2 &= ",@ItemRef_ListID"
                                End If

                                If _salesOrderRet.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", _salesOrderRet.ItemRef_FullName)
                                    field1 &= ",ItemRef_FullName"
                                    field2 &= ",@ItemRef_FullName"
                                End If

                                If _salesOrderRet.Desc <> "" Then
                                    ' The property is Desc, but the column and the parameter are
                                    ' Description.
                                    .Parameters.AddWithValue("@Description", _salesOrderRet.Desc)
                                    field1 &= ",Description"
                                    field2 &= ",@Description"
                                End If

                                If _salesOrderRet.Quantity <> "" Then
                                    ' Quantity, Rate, RatePercent and Amount all go through
                                    ' Convert.ToDecimal with the invariant culture, as in the header
                                    ' pass.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(_salesOrderRet.Quantity, Globalization.CultureInfo.InvariantCulture))
                                    field1 &= ",Quantity"
                                    field2 &= ",@Quantity"
                                End If

                                ' UnitOfMeasure and the OverrideUOMSetRef pair are copied as text.
                                ' No quantity is converted between units here.
                                If _salesOrderRet.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", _salesOrderRet.UnitOfMeasure)
                                    field1 &= ",UnitOfMeasure"
                                    field2 &= ",@UnitOfMeasure"
                                End If

                                If _salesOrderRet.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", _salesOrderRet.OverrideUOMSetRef_ListID)
                                    field1 &= ",OverrideUOMSetRef_ListID"
                                    field2 &= ",@OverrideUOMSetRef_ListID"
                                End If

                                If _salesOrderRet.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", _salesOrderRet.OverrideUOMSetRef_FullName)
                                    field1 &= ",OverrideUOMSetRef_FullName"
                                    field2 &= ",@OverrideUOMSetRef_FullName"
                                End If

                                If _salesOrderRet.Rate <> "" Then
                                    ' Rate and RatePercent are each written when non-empty. A line
                                    ' that carries both stores both, and neither clears the other.
                                    .Parameters.AddWithValue("@Rate", Convert.ToDecimal(_salesOrderRet.Rate, Globalization.CultureInfo.InvariantCulture))
                                    field1 &= ",Rate"
                                    field2 &= ",@Rate"
                                End If

                                If _salesOrderRet.RatePercent <> "" Then
                                    .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(_salesOrderRet.RatePercent, Globalization.CultureInfo.InvariantCulture))
                                    field1 &= ",RatePercent"
                                    field2 &= ",@RatePercent"
                                End If

                                If _salesOrderRet.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", _salesOrderRet.ClassRef_ListID)
                                    field1 &= ",ClassRef_ListID"
                                    field2 &= ",@ClassRef_ListID"
                                End If

                                If _salesOrderRet.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", _salesOrderRet.ClassRef_FullName)
                                    field1 &= ",ClassRef_FullName"
                                    field2 &= ",@ClassRef_FullName"
                                End If

                                If _salesOrderRet.Amount <> "" Then
                                    ' Amount is copied, not computed from Quantity and Rate.
                                    ' Example: Quantity 2 and Rate 10 with an Amount of 25 stores
                                    ' 25.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_salesOrderRet.Amount, Globalization.CultureInfo.InvariantCulture))
                                    field1 &= ",Amount"
                                    field2 &= ",@Amount"
                                End If

                                If _salesOrderRet.InvSiteRef_ListID <> "" Then
                                    ' The inventory site and site location references are
                                    ' independent ListID and FullName pairs, each written only
                                    ' when non-empty.
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", _salesOrderRet.InvSiteRef_ListID)
                                    field1 &= ",InvSiteRef_ListID"
                                    field2 &= ",@InvSiteRef_ListID"
                                End If

                                If _salesOrderRet.InvSiteRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", _salesOrderRet.InvSiteRef_FullName)
                                    field1 &= ",InvSiteRef_FullName"
                                    field2 &= ",@InvSiteRef_FullName"
                                End If

                                If _salesOrderRet.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", _salesOrderRet.InvSiteLocRef_ListID)
                                    field1 &= ",InvSiteLocRef_ListID"
                                    field2 &= ",@InvSiteLocRef_ListID"
                                End If

                                If _salesOrderRet.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", _salesOrderRet.InvSiteLocRef_FullName)
                                    field1 &= ",InvSiteLocRef_FullName"
                                    field2 &= ",@InvSiteLocRef_FullName"
                                End If

                                If _salesOrderRet.SerialNumber <> "" Then
                                    ' SerialNumber and LotNumber are separate text columns. Both
                                    ' can be written for the same line.
                                    .Parameters.AddWithValue("@SerialNumber", _salesOrderRet.SerialNumber)
                                    field1 &= ",SerialNumber"
                                    field2 &= ",@SerialNumber"
                                End If

                                If _salesOrderRet.LotNumber <> "" Then
                                    .Parameters.AddWithValue("@LotNumber", _salesOrderRet.LotNumber)
                                    field1 &= ",LotNumber"
                                    field2 &= ",@LotNumber"
                                End If

                                If _salesOrderRet.SalesTaxCodeRef_ListID <> "" Then
                                    ' The line's sales tax code is stored separately from the
                                    ' header's CustSalesTaxCodeRef. Neither one is copied into the
                                    ' other.
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", _salesOrderRet.SalesTaxCodeRef_ListID)
                                    field1 &= ",SalesTaxCodeRef_ListID"
                                    field2 &= ",@SalesTaxCodeRef_ListID"
                                End If

                                If _salesOrderRet.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", _salesOrderRet.SalesTaxCodeRef_FullName)
                                    field1 &= ",SalesTaxCodeRef_FullName"
                                    field2 &= ",@SalesTaxCodeRef_FullName"
                                End If

                                If _salesOrderRet.Invoiced <> "" Then
                                    ' Invoiced is converted as a decimal, not a flag: "2" binds 2,
                                    ' while "true" throws FormatException and ends this order's
                                    ' line pass.
                                    .Parameters.AddWithValue("@Invoiced", Convert.ToDecimal(_salesOrderRet.Invoiced, Globalization.CultureInfo.InvariantCulture))
                                    field1 &= ",Invoiced"
                                    field2 &= ",@Invoiced"
                                End If

                                If _salesOrderRet.IsManuallyClosed <> "" Then
                                    ' A line's IsManuallyClosed follows the same Convert.ToBoolean
                                    ' rule as the header: only "True" or "False".
                                    .Parameters.AddWithValue("@IsManuallyClosed", Convert.ToBoolean(_salesOrderRet.IsManuallyClosed))
                                    field1 &= ",IsManuallyClosed"
                                    field2 &= ",@IsManuallyClosed"
                                End If

                                If _salesOrderRet.Other1 <> "" Then
                                    ' Other1 and Other2 are free text columns copied unchanged.
                                    .Parameters.AddWithValue("@Other1", _salesOrderRet.Other1)
                                    field1 &= ",Other1"
                                    field2 &= ",@Other1"
                                End If

                                If _salesOrderRet.Other2 <> "" Then
                                    .Parameters.AddWithValue("@Other2", _salesOrderRet.Other2)
                                    field1 &= ",Other2"
                                    field2 &= ",@Other2"
                                End If

                                If _salesOrderRet.CustomField1 <> "" Then
                                    ' A line's CustomField1 to CustomField15 go into
                                    ' salesorderlineret's own columns. They are separate from the
                                    ' header's custom fields of the same names.
                                    .Parameters.AddWithValue("@CustomField1", _salesOrderRet.CustomField1)
                                    field1 &= ",CustomField1"
                                    field2 &= ",@CustomField1"
                                End If

                                If _salesOrderRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", _salesOrderRet.CustomField2)
                                    field1 &= ",CustomField2"
                                    field2 &= ",@CustomField2"
                                End If

                                If _salesOrderRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", _salesOrderRet.CustomField3)
                                    field1 &= ",CustomField3"
                                    field2 &= ",@CustomField3"
                                End If

                                If _salesOrderRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", _salesOrderRet.CustomField4)
                                    field1 &= ",CustomField4"
                                    field2 &= ",@CustomField4"
                                End If

                                If _salesOrderRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", _salesOrderRet.CustomField5)
                                    field1 &= ",CustomField5"
                                    field2 &= ",@CustomField5"
                                End If

                                If _salesOrderRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", _salesOrderRet.CustomField6)
                                    field1 &= ",CustomField6"
                                    field2 &= ",@CustomField6"
                                End If

                                If _salesOrderRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", _salesOrderRet.CustomField7)
                                    field1 &= ",CustomField7"
                                    field2 &= ",@CustomField7"
                                End If

                                If _salesOrderRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", _salesOrderRet.CustomField8)
                                    field1 &= ",CustomField8"
                                    field2 &= ",@CustomField8"
                                End If

                                If _salesOrderRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", _salesOrderRet.CustomField9)
                                    field1 &= ",CustomField9"
                                    field2 &= ",@CustomField9"
                                End If

                                If _salesOrderRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", _salesOrderRet.CustomField10)
                                    field1 &= ",CustomField10"
                                    field2 &= ",@CustomField10"
                                End If

                                If _salesOrderRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", _salesOrderRet.CustomField11)
                                    field1 &= ",CustomField11"
                                    field2 &= ",@CustomField11"
                                End If

                                If _salesOrderRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", _salesOrderRet.CustomField12)
                                    field1 &= ",CustomField12"
                                    field2 &= ",@CustomField12"
                                End If

                                If _salesOrderRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", _salesOrderRet.CustomField13)
                                    field1 &= ",CustomField13"
                                    field2 &= ",@CustomField13"
                                End If

                                If _salesOrderRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", _salesOrderRet.CustomField14)
                                    field1 &= ",CustomField14"
                                    field2 &= ",@CustomField14"
                                End If

                                If _salesOrderRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", _salesOrderRet.CustomField15)
                                    field1 &= ",CustomField15"
                                    field2 &= ",@CustomField15"
                                End If

                                If _salesOrderRet.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY comes from the line item as given. This pass
                                    ' does not fill it from _repo, so an empty value leaves the
                                    ' column at its default.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", _salesOrderRet.PARENT_IDKEY)
                                    field1 &= ",PARENT_IDKEY"
                                    field2 &= ",@PARENT_IDKEY"
                                End If

                                'this is part of the linked table stuff but the key is actually part of the parent record 
                                If _salesOrderRet.GroupPARENT_IDKEY <> "" Then
                                    ' GroupPARENT_IDKEY is written whenever it is non-empty,
                                    ' whether or not the line sits inside a group.
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", _salesOrderRet.GroupPARENT_IDKEY)
                                    field1 &= ",GroupPARENT_IDKEY"
                                    field2 &= ",@GroupPARENT_IDKEY"
                                End If

                                ' Same -1 sentinel as the linked pass; the value is bound as text.
                                If _salesOrderRet.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", _salesOrderRet.SeqNum.ToString)
                                    field1 &= ",SeqNum"
                                    field2 &= ",@SeqNum"
                                End If

                                ' Example with TxnLineID, ItemRef_ListID and Quantity set: "INSERT
                                ' INTO salesorderlineret ( TxnLineID,ItemRef_ListID,Quantity )
                                ' VALUES ( @TxnLineID,@ItemRef_ListID,@Quantity )".
                                sql &= field1.TrimStart(","c) & " ) VALUES ( " & field2.TrimStart(","c) & " )"
                                '
                                'create command object
                                '
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                .CommandText = sql
                            End With

                            ' As in the linked pass, each line runs at once inside the order's
                            ' open transaction. A failure skips the remaining lines and the
                            ' COMMIT.
                            commandMySQL.ExecuteNonQuery()
                            commandMySQL.Dispose()
                        Next
                        ' COMMIT covers the delete and every top-level line of this order. Lines
                        ' nested in groups are committed separately, in the group pass.
                        ExecMySQLTxnText("COMMIT")

                    Catch er As Exception
                        '
                        'log it
                        '
                        If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                        ' The rollback follows the same order as in the linked pass: the command
                        ' is disposed, the transaction is rolled back, and only then is the
                        ' failure logged.
                        RollbackMySQLTxn()
                        ' As in the linked pass, sql is not cleared before the delete, so a failed
                        ' delete logs the last statement built earlier.
                        glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & _repo.TxnID & ". " & sql & " " & er.Message, gMyName, False)
                        '
                        'log it to the table
                        '
                        NewError(TableNameQB, "Populating MySQL server db", er.Message, "")
                        ' Same as the linked pass: the delete and the lines inserted before the
                        ' failure are rolled back, and the rest of this order's lines are not
                        ' written.
                        Continue For

                    End Try
                Else
                    ' Same as the linked Else: this delete runs outside any Try or transaction,
                    ' and an exception from it ends the method.
                    DeleteChildRecordFromDB("salesorderlineret", _repo.TxnID)
                End If
            Next
            '
            'SalesOrderLineGroupRet
            ''
            For Each _repo In _salesOrderList
                ' Groups are written only after the top-level lines of every order. This pass also
                ' writes into salesorderlineret, for the lines nested in each group.
                ' salesOrderLineGroupRetList must not be Nothing, and an empty list gets only the
                ' group-row delete, as in the other passes; lines stored under its old groups are
                ' not deleted.
                If _repo.salesOrderLineGroupRetList.Count > 0 Then
                    '
                    'load sales order Item group
                    '
                    Try

                        '
                        'check for cancel button
                        '
                        If gCancel = True Then
                            ' Same once-per-order cancel check; the loops over groups and nested
                            ' lines below do not check it.
                            RaiseEvent CancelEvent()
                            ' The check comes before START TRANSACTION. Once the groups start, a
                            ' cancel is not seen until the next order.
                            Exit Sub
                        End If

                        '
                        'delete
                        '
                        ExecMySQLTxnText("START TRANSACTION")
                        ' Only group rows are deleted by the order's TxnID here. Nested lines are
                        ' deleted per group further down, keyed by each group's TxnLineID.
                        DeleteChildRecordFromDB("salesorderlinegroupret", _repo.TxnID)
                        '
                        'update the form
                        '
                        RaiseEvent StatusEvent("Sending to database: SalesOrderLineGroupRet")
                        Dim lineCount As Long = 0
                        ' lineTotal counts groups, not nested lines. Two groups holding five lines
                        ' in all report (1,2) and (2,2).
                        Dim lineTotal As Long = _repo.salesOrderLineGroupRetList.Count
                        ' RecordEvent counts groups only; the nested lines written inside each
                        ' group raise no progress.
                        For Each _salesOrderLineGroupRet As SalesOrderLineGroupRet In _repo.salesOrderLineGroupRetList
                            '
                            'update total record count
                            '
                            lineCount += 1
                            '
                            'update record
                            '
                            RaiseEvent RecordEvent(lineCount, lineTotal)
                            ' Reset for every group so its column list starts empty.
                            field1 = ""
                            field2 = ""
                            ' Each group gets one INSERT into salesorderlinegroupret, followed by
                            ' the delete and inserts for its nested lines.
                            sql = "INSERT INTO salesorderlinegroupret ( "
                            commandMySQL = New MySqlCommand
                            With commandMySQL
                                '
                                'clear command parameters
                                '
                                .Parameters.Clear()


                                If _salesOrderLineGroupRet.TxnLineID <> "" Then
                                    ' The group's TxnLineID is also the key for the nested-line
                                    ' delete below. An empty TxnLineID leaves this column out
                                    ' here, and that delete then runs with an empty key.
                                    .Parameters.AddWithValue("@TxnLineID", _salesOrderLineGroupRet.TxnLineID)
                                    ' TxnLineID opens both lists without a leading comma; a leading
                                    ' comma is trimmed.
                                    field1 &= "TxnLineID"
                                    field2 &= "@TxnLineID"
                                End If

                                If _salesOrderLineGroupRet.ItemGroupRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", _salesOrderLineGroupRet.ItemGroupRef_ListID)
                                    field1 &= ",ItemGroupRef_ListID"
                                    field2 &= ",@ItemGroupRef_ListID"
                                End If

                                If _salesOrderLineGroupRet.ItemGroupRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", _salesOrderLineGroupRet.ItemGroupRef_FullName)
                                    field1 &= ",ItemGroupRef_FullName"
                                    field2 &= ",@ItemGroupRef_FullName"
                                End If

                                If _salesOrderLineGroupRet.Desc <> "" Then
                                    ' As for lines, Desc is written to the Description column
                                    ' under the @Description parameter.
                                    .Parameters.AddWithValue("@Description", _salesOrderLineGroupRet.Desc)
                                    field1 &= ",Description"
                                    field2 &= ",@Description"
                                End If

                                If _salesOrderLineGroupRet.Quantity <> "" Then
                                    ' The group Quantity uses the same invariant-culture decimal
                                    ' conversion as line quantities.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(_salesOrderLineGroupRet.Quantity, Globalization.CultureInfo.InvariantCulture))
                                    field1 &= ",Quantity"
                                    field2 &= ",@Quantity"
                                End If

                                If _salesOrderLineGroupRet.IsPrintItemsInGroup <> "" Then
                                    ' Same Convert.ToBoolean rule: only "True" or "False" are
                                    ' accepted.
                                    .Parameters.AddWithValue("@IsPrintItemsInGroup", Convert.ToBoolean(_salesOrderLineGroupRet.IsPrintItemsInGroup))
                                    field1 &= ",IsPrintItemsInGroup"
                                    field2 &= ",@IsPrintItemsInGroup"
                                End If
                                ' Same Convert.ToDecimal culture rule as the other amounts.
                                If _salesOrderLineGroupRet.TotalAmount <> "" Then
                                    ' The group's TotalAmount is copied, not summed from its
                                    ' nested lines. Nested lines of 10 and 15 beside a TotalAmount
                                    ' of 30 store 30.
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(_salesOrderLineGroupRet.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                                    field1 &= ",TotalAmount"
                                    field2 &= ",@TotalAmount"
                                End If

                                If _salesOrderLineGroupRet.CustomField1 <> "" Then
                                    ' The group's custom fields go into salesorderlinegroupret.
                                    ' Each nested line writes its own custom fields separately.
                                    .Parameters.AddWithValue("@CustomField1", _salesOrderLineGroupRet.CustomField1)
                                    field1 &= ",CustomField1"
                                    field2 &= ",@CustomField1"
                                End If

                                If _salesOrderLineGroupRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", _salesOrderLineGroupRet.CustomField2)
                                    field1 &= ",CustomField2"
                                    field2 &= ",@CustomField2"
                                End If

                                If _salesOrderLineGroupRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", _salesOrderLineGroupRet.CustomField3)
                                    field1 &= ",CustomField3"
                                    field2 &= ",@CustomField3"
                                End If

                                If _salesOrderLineGroupRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", _salesOrderLineGroupRet.CustomField4)
                                    field1 &= ",CustomField4"
                                    field2 &= ",@CustomField4"
                                End If

                                If _salesOrderLineGroupRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", _salesOrderLineGroupRet.CustomField5)
                                    field1 &= ",CustomField5"
                                    field2 &= ",@CustomField5"
                                End If

                                If _salesOrderLineGroupRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", _salesOrderLineGroupRet.CustomField6)
                                    field1 &= ",CustomField6"
                                    field2 &= ",@CustomField6"
                                End If

                                If _salesOrderLineGroupRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", _salesOrderLineGroupRet.CustomField7)
                                    field1 &= ",CustomField7"
                                    field2 &= ",@CustomField7"
                                End If

                                If _salesOrderLineGroupRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", _salesOrderLineGroupRet.CustomField8)
                                    field1 &= ",CustomField8"
                                    field2 &= ",@CustomField8"
                                End If

                                If _salesOrderLineGroupRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", _salesOrderLineGroupRet.CustomField9)
                                    field1 &= ",CustomField9"
                                    field2 &= ",@CustomField9"
                                End If

                                If _salesOrderLineGroupRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", _salesOrderLineGroupRet.CustomField10)
                                    field1 &= ",CustomField10"
                                    field2 &= ",@CustomField10"
                                End If

                                If _salesOrderLineGroupRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", _salesOrderLineGroupRet.CustomField11)
                                    field1 &= ",CustomField11"
                                    field2 &= ",@CustomField11"
                                End If

                                If _salesOrderLineGroupRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", _salesOrderLineGroupRet.CustomField12)
                                    field1 &= ",CustomField12"
                                    field2 &= ",@CustomField12"
                                End If

                                If _salesOrderLineGroupRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", _salesOrderLineGroupRet.CustomField13)
                                    field1 &= ",CustomField13"
                                    field2 &= ",@CustomField13"
                                End If

                                If _salesOrderLineGroupRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", _salesOrderLineGroupRet.CustomField14)
                                    field1 &= ",CustomField14"
                                    field2 &= ",@CustomField14"
                                End If

                                If _salesOrderLineGroupRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", _salesOrderLineGroupRet.CustomField15)
                                    field1 &= ",CustomField15"
                                    field2 &= ",@CustomField15"
                                End If

                                If _salesOrderLineGroupRet.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY comes from the group item as given. The nested
                                    ' lines carry their own value and do not inherit this one.
                                    .Parameters.AddWithValue("@PARENT_IDKEY", _salesOrderLineGroupRet.PARENT_IDKEY)
                                    field1 &= ",PARENT_IDKEY"
                                    field2 &= ",@PARENT_IDKEY"
                                End If

                                'this is part of the linked table stuf but the key is actually part of the parent record 
                                If _salesOrderLineGroupRet.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", _salesOrderLineGroupRet.GroupPARENT_IDKEY)
                                    field1 &= ",GroupPARENT_IDKEY"
                                    field2 &= ",@GroupPARENT_IDKEY"
                                End If

                                If _salesOrderLineGroupRet.SeqNum <> -1 Then
                                    ' Same -1 sentinel as the other passes. Any other value is
                                    ' bound as text, so 0 is written as "0".
                                    .Parameters.AddWithValue("@SeqNum", _salesOrderLineGroupRet.SeqNum.ToString)
                                    field1 &= ",SeqNum"
                                    field2 &= ",@SeqNum"
                                End If

                                ' Example with TxnLineID and Quantity set: "INSERT INTO
                                ' salesorderlinegroupret ( TxnLineID,Quantity ) VALUES (
                                ' @TxnLineID,@Quantity )".
                                sql &= field1.TrimStart(","c) & " ) VALUES ( " & field2.TrimStart(","c) & " )"
                                '
                                'create command object
                                '
                                .Connection = oConnMySQL
                                .CommandType = CommandType.Text
                                ' Example with TxnLineID, ItemGroupRef_ListID and TotalAmount set:
                                ' "INSERT INTO salesorderlinegroupret (
                                ' TxnLineID,ItemGroupRef_ListID,TotalAmount ) VALUES (
                                ' @TxnLineID,@ItemGroupRef_ListID,@TotalAmount )".
                                .CommandText = sql
                            End With

                            ' The group row runs before this group's nested lines are touched. A
                            ' failure here jumps to the Catch, so the nested delete and inserts
                            ' for this group and for every later group in the order are skipped.
                            commandMySQL.ExecuteNonQuery()
                            ' The group row is inserted before its nested lines are replaced. If
                            ' this insert fails, the nested delete and inserts for this group do
                            ' not run.
                            commandMySQL.Dispose()
                            '
                            'At this level, has sub items?
                            'SalesOrderLineRet
                            ''
                            DeleteChildRecordFromDB("salesorderlineret", _salesOrderLineGroupRet.TxnLineID)
                            ' The delete just above runs for every group, without a Count > 0
                            ' test on the group's lines, and is keyed by this group's TxnLineID
                            ' rather than the order's TxnID. There is no cancel check and no
                            ' progress event inside this nested loop. A failure here is caught by
                            ' the order's Try and ends that order's group pass, rolling back that
                            ' order's group deletes and the groups and lines already written.
                            For Each _salesOrderRet As SalesOrderLineRet In _salesOrderLineGroupRet.salesOrderLineRetList

                                ' Reset for every nested line; field1 and field2 still hold the
                                ' group's columns at this point.
                                field1 = ""
                                ' field2 is reset together with field1, so the nested line's
                                ' placeholders start empty and line up with its own columns.
                                field2 = ""
                                ' The same columns and conversions as a top-level line.
                                sql = "INSERT INTO salesorderlineret ( "
                                ' Each nested line gets its own new command, as the top-level
                                ' lines do.
                                commandMySQL = New MySqlCommand
                                With commandMySQL
                                    '
                                    'clear command parameters
                                    '
                                    .Parameters.Clear()

                                    ' TxnLineID again opens both lists without a comma; a leading
                                    ' comma is trimmed.
                                    If _salesOrderRet.TxnLineID <> "" Then
                                        ' A nested line's TxnLineID is its own, not the group's.
                                        ' The group's TxnLineID served only as the delete key
                                        ' above.
                                        .Parameters.AddWithValue("@TxnLineID", _salesOrderRet.TxnLineID)
                                        field1 &= "TxnLineID"
                                        field2 &= "@TxnLineID"
                                    End If

                                    If _salesOrderRet.ItemRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_ListID", _salesOrderRet.ItemRef_ListID)
                                        field1 &= ",ItemRef_ListID"
                                        field2 &= ",@ItemRef_ListID"
                                    End If

                                    If _salesOrderRet.ItemRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", _salesOrderRet.ItemRef_FullName)
                                        field1 &= ",ItemRef_FullName"
                                        field2 &= ",@ItemRef_FullName"
                                    End If

                                    If _salesOrderRet.Desc <> "" Then
                                        .Parameters.AddWithValue("@Description", _salesOrderRet.Desc)
                                        field1 &= ",Description"
                                        field2 &= ",@Description"
                                    End If

                                    If _salesOrderRet.Quantity <> "" Then
                                        ' Quantity, Rate, RatePercent, Amount and Invoiced use the
                                        ' same invariant-culture decimal conversion as on
                                        ' top-level lines.
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(_salesOrderRet.Quantity, Globalization.CultureInfo.InvariantCulture))
                                        field1 &= ",Quantity"
                                        field2 &= ",@Quantity"
                                    End If

                                    If _salesOrderRet.UnitOfMeasure <> "" Then
                                        .Parameters.AddWithValue("@UnitOfMeasure", _salesOrderRet.UnitOfMeasure)
                                        field1 &= ",UnitOfMeasure"
                                        field2 &= ",@UnitOfMeasure"
                                    End If

                                    If _salesOrderRet.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", _salesOrderRet.OverrideUOMSetRef_ListID)
                                        field1 &= ",OverrideUOMSetRef_ListID"
                                        field2 &= ",@OverrideUOMSetRef_ListID"
                                    End If

                                    If _salesOrderRet.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", _salesOrderRet.OverrideUOMSetRef_FullName)
                                        field1 &= ",OverrideUOMSetRef_FullName"
                                        field2 &= ",@OverrideUOMSetRef_FullName"
                                    End If

                                    If _salesOrderRet.Rate <> "" Then
                                        .Parameters.AddWithValue("@Rate", Convert.ToDecimal(_salesOrderRet.Rate, Globalization.CultureInfo.InvariantCulture))
                                        field1 &= ",Rate"
                                        field2 &= ",@Rate"
                                    End If

                                    If _salesOrderRet.RatePercent <> "" Then
                                        .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(_salesOrderRet.RatePercent, Globalization.CultureInfo.InvariantCulture))
                                        field1 &= ",RatePercent"
                                        field2 &= ",@RatePercent"
                                    End If

                                    If _salesOrderRet.ClassRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", _salesOrderRet.ClassRef_ListID)
                                        field1 &= ",ClassRef_ListID"
                                        field2 &= ",@ClassRef_ListID"
                                    End If

                                    If _salesOrderRet.ClassRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", _salesOrderRet.ClassRef_FullName)
                                        field1 &= ",ClassRef_FullName"
                                        field2 &= ",@ClassRef_FullName"
                                    End If

                                    If _salesOrderRet.Amount <> "" Then
                                        ' As on top-level lines, Amount is copied and not computed
                                        ' from Quantity and Rate.
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_salesOrderRet.Amount, Globalization.CultureInfo.InvariantCulture))
                                        field1 &= ",Amount"
                                        field2 &= ",@Amount"
                                    End If

                                    If _salesOrderRet.InvSiteRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_ListID", _salesOrderRet.InvSiteRef_ListID)
                                        field1 &= ",InvSiteRef_ListID"
                                        field2 &= ",@InvSiteRef_ListID"
                                    End If

                                    If _salesOrderRet.InvSiteRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_FullName", _salesOrderRet.InvSiteRef_FullName)
                                        field1 &= ",InvSiteRef_FullName"
                                        field2 &= ",@InvSiteRef_FullName"
                                    End If

                                    If _salesOrderRet.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", _salesOrderRet.InvSiteLocRef_ListID)
                                        field1 &= ",InvSiteLocRef_ListID"
                                        field2 &= ",@InvSiteLocRef_ListID"
                                    End If

                                    If _salesOrderRet.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", _salesOrderRet.InvSiteLocRef_FullName)
                                        field1 &= ",InvSiteLocRef_FullName"
                                        field2 &= ",@InvSiteLocRef_FullName"
                                    End If

                                    If _salesOrderRet.SerialNumber <> "" Then
                                        .Parameters.AddWithValue("@SerialNumber", _salesOrderRet.SerialNumber)
                                        field1 &= ",SerialNumber"
                                        field2 &= ",@SerialNumber"
                                    End If

                                    If _salesOrderRet.LotNumber <> "" Then
                                        .Parameters.AddWithValue("@LotNumber", _salesOrderRet.LotNumber)
                                        field1 &= ",LotNumber"
                                        field2 &= ",@LotNumber"
                                    End If

                                    If _salesOrderRet.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", _salesOrderRet.SalesTaxCodeRef_ListID)
                                        field1 &= ",SalesTaxCodeRef_ListID"
                                        field2 &= ",@SalesTaxCodeRef_ListID"
                                    End If

                                    If _salesOrderRet.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", _salesOrderRet.SalesTaxCodeRef_FullName)
                                        field1 &= ",SalesTaxCodeRef_FullName"
                                        field2 &= ",@SalesTaxCodeRef_FullName"
                                    End If

                                    If _salesOrderRet.Invoiced <> "" Then
                                        ' Invoiced is a decimal here too. "true" throws and ends
                                        ' this order's whole group pass, not only this line.
                                        .Parameters.AddWithValue("@Invoiced", Convert.ToDecimal(_salesOrderRet.Invoiced, Globalization.CultureInfo.InvariantCulture))
                                        field1 &= ",Invoiced"
                                        field2 &= ",@Invoiced"
                                    End If

                                    If _salesOrderRet.IsManuallyClosed <> "" Then
                                        .Parameters.AddWithValue("@IsManuallyClosed", Convert.ToBoolean(_salesOrderRet.IsManuallyClosed))
                                        field1 &= ",IsManuallyClosed"
                                        field2 &= ",@IsManuallyClosed"
                                    End If

                                    If _salesOrderRet.Other1 <> "" Then
                                        .Parameters.AddWithValue("@Other1", _salesOrderRet.Other1)
                                        field1 &= ",Other1"
                                        field2 &= ",@Other1"
                                    End If

                                    If _salesOrderRet.Other2 <> "" Then
                                        .Parameters.AddWithValue("@Other2", _salesOrderRet.Other2)
                                        field1 &= ",Other2"
                                        field2 &= ",@Other2"
                                    End If

                                    If _salesOrderRet.CustomField1 <> "" Then
                                        .Parameters.AddWithValue("@CustomField1", _salesOrderRet.CustomField1)
                                        field1 &= ",CustomField1"
                                        field2 &= ",@CustomField1"
                                    End If

                                    If _salesOrderRet.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@CustomField2", _salesOrderRet.CustomField2)
                                        field1 &= ",CustomField2"
                                        field2 &= ",@CustomField2"
                                    End If

                                    If _salesOrderRet.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@CustomField3", _salesOrderRet.CustomField3)
                                        field1 &= ",CustomField3"
                                        field2 &= ",@CustomField3"
                                    End If

                                    If _salesOrderRet.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@CustomField4", _salesOrderRet.CustomField4)
                                        field1 &= ",CustomField4"
                                        field2 &= ",@CustomField4"
                                    End If

                                    If _salesOrderRet.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@CustomField5", _salesOrderRet.CustomField5)
                                        field1 &= ",CustomField5"
                                        field2 &= ",@CustomField5"
                                    End If

                                    If _salesOrderRet.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@CustomField6", _salesOrderRet.CustomField6)
                                        field1 &= ",CustomField6"
                                        field2 &= ",@CustomField6"
                                    End If

                                    If _salesOrderRet.CustomField7 <> "" Then
                                        .Parameters.AddWithValue("@CustomField7", _salesOrderRet.CustomField7)
                                        field1 &= ",CustomField7"
                                        field2 &= ",@CustomField7"
                                    End If

                                    If _salesOrderRet.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@CustomField8", _salesOrderRet.CustomField8)
                                        field1 &= ",CustomField8"
                                        field2 &= ",@CustomField8"
                                    End If

                                    If _salesOrderRet.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@CustomField9", _salesOrderRet.CustomField9)
                                        field1 &= ",CustomField9"
                                        field2 &= ",@CustomField9"
                                    End If

                                    If _salesOrderRet.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@CustomField10", _salesOrderRet.CustomField10)
                                        field1 &= ",CustomField10"
                                        field2 &= ",@CustomField10"
                                    End If

                                    If _salesOrderRet.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@CustomField11", _salesOrderRet.CustomField11)
                                        field1 &= ",CustomField11"
                                        field2 &= ",@CustomField11"
                                    End If

                                    If _salesOrderRet.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@CustomField12", _salesOrderRet.CustomField12)
                                        field1 &= ",CustomField12"
                                        field2 &= ",@CustomField12"
                                    End If

                                    If _salesOrderRet.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@CustomField13", _salesOrderRet.CustomField13)
                                        field1 &= ",CustomField13"
                                        field2 &= ",@CustomField13"
                                    End If

                                    If _salesOrderRet.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@CustomField14", _salesOrderRet.CustomField14)
                                        field1 &= ",CustomField14"
                                        field2 &= ",@CustomField14"
                                    End If

                                    If _salesOrderRet.CustomField15 <> "" Then
                                        .Parameters.AddWithValue("@CustomField15", _salesOrderRet.CustomField15)
                                        field1 &= ",CustomField15"
                                        field2 &= ",@CustomField15"
                                    End If

                                    If _salesOrderRet.PARENT_IDKEY <> "" Then
                                        ' Nested lines take PARENT_IDKEY and GroupPARENT_IDKEY
                                        ' from their own item. Nothing here copies the group's
                                        ' keys into them.
                                        .Parameters.AddWithValue("@PARENT_IDKEY", _salesOrderRet.PARENT_IDKEY)
                                        field1 &= ",PARENT_IDKEY"
                                        field2 &= ",@PARENT_IDKEY"
                                    End If

                                    'this is part of the linked table stuf but the key is actually part of the parent record 
                                    If _salesOrderRet.GroupPARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", _salesOrderRet.GroupPARENT_IDKEY)
                                        field1 &= ",GroupPARENT_IDKEY"
                                        field2 &= ",@GroupPARENT_IDKEY"
                                    End If

                                    If _salesOrderRet.SeqNum <> -1 Then
                                        ' Same -1 sentinel and text binding as on top-level lines.
                                        .Parameters.AddWithValue("@SeqNum", _salesOrderRet.SeqNum.ToString)
                                        field1 &= ",SeqNum"
                                        field2 &= ",@SeqNum"
                                    End If

                                    ' The statement has the same shape as a top-level line's; the
                                    ' stored row differs only in the values bound.
                                    sql &= field1.TrimStart(","c) & " ) VALUES ( " & field2.TrimStart(","c) & " )"
                                    '
                                    'create command object
                                    '
                                    .Connection = oConnMySQL
                                    .CommandType = CommandType.Text
                                    ' Example with TxnLineID and Amount set: "INSERT INTO
                                    ' salesorderlineret ( TxnLineID,Amount ) VALUES (
                                    ' @TxnLineID,@Amount )".
                                    .CommandText = sql
                                End With

                                ' Nested rows run inside the transaction this order started. With
                                ' two groups of three lines each, a failure on the second group's
                                ' second line also takes back the first group and its three lines.
                                commandMySQL.ExecuteNonQuery()
                                commandMySQL.Dispose()
                            Next
                        Next
                        ' One COMMIT covers every group delete, group insert, nested delete and
                        ' nested insert for this order.
                        ExecMySQLTxnText("COMMIT")

                    Catch er As Exception
                        '
                        'log it
                        '
                        If commandMySQL IsNot Nothing Then commandMySQL.Dispose()
                        ' Same order of steps as in the other passes: dispose, rollback, then log.
                        RollbackMySQLTxn()
                        ' If a nested delete failed, sql still holds the previous INSERT, either
                        ' the group's or the last nested line's, so that is the text logged.
                        glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" & _repo.TxnID & ". " & sql & " " & er.Message, gMyName, False)
                        '
                        'log it to the table
                        '
                        NewError(TableNameQB, "Populating MySQL server db", er.Message, "")
                        ' A failure anywhere in a group or its nested lines ends this order's
                        ' group pass. Its deletes and the groups and lines already inserted are
                        ' rolled back, and the pass goes on with the next order.
                        Continue For


                    End Try

                Else
                    ' An order with no groups gets only this delete of group rows, which runs
                    ' outside any Try. Nested lines stored under its old groups are left as they
                    ' are.
                    DeleteChildRecordFromDB("salesorderlinegroupret", _repo.TxnID)
                End If
            Next
        End If
        '
        '************************LINKED SUBTABLES*****************************************************************************************************************
        '

    End Sub

#End Region

End Class
