Imports System.Data.OleDb
Imports System.Data.Odbc

Partial Public Class SalesOrders

#Region "Access db"
    ''' <summary>
    ''' Writes each sales order to the salesorder table, updating rows that have the same TxnID and
    ''' inserting otherwise. When gSupportSubTablesPopulate is True, three more passes over the same
    ''' list rewrite the linked transaction, line and line group tables. Every order and every child
    ''' list has its own Try, so one failure is logged and the rest still run. The method does not
    ''' open oConnAccess; it must already be open, since ExecuteScalar and ExecuteNonQuery need an
    ''' open connection.
    ''' </summary>
    Private Sub AccessPopulate(_salesOrderList As List(Of SalesOrder))
        ' _SQLcmd lives for the whole method so that each Catch can log the text of the statement
        ' that was being built when the error was raised.
        Dim _SQLcmd As String = ""
        ' _SQLcmd1 holds only the existence query, and its text is the same for every order
        ' because the TxnID travels as a parameter. The Catch never logs it.
        Dim _SQLcmd1 As String = ""
        ' _PartialSQLs collects the column list of whichever INSERT is being built, header or
        ' child. It is reset before each statement, so no column from one row carries into the
        ' next.
        Dim _PartialSQLs As String = ""
        ' _PartialSQLv collects the matching placeholder list. The two strings grow together
        ' fragment for fragment, so the nth column pairs with the nth placeholder and with the nth
        ' parameter added.
        Dim _PartialSQLv As String = ""
        ' Declared as Object because ExecuteScalar returns Object. The > 0 test below compares the
        ' boxed count through late binding.
        Dim _exists As Object = 0
        ' Orders are written in list order. With an empty list this loop does nothing, and the
        ' child passes below also find nothing to visit, so the method returns without touching
        ' the database.
        For Each _salesOrder In _salesOrderList
            ' The Try wraps one order only, so a bad value or a failed statement ends that order's
            ' write and leaves the rest of the list to run.
            Try
                ' Cancel is checked once per order, before any write for it. Orders already
                ' written stay written. Exit Sub also skips all the child-table passes, so after a
                ' cancel no order's child rows are refreshed.
                If gCancel = True Then
                    ' CancelEvent is raised before returning so that listeners learn the run
                    ' stopped. No StatusEvent or RecordEvent follows for this order, and
                    ' gRecordSent has not yet been raised for it.
                    RaiseEvent CancelEvent()
                    Exit Sub
                End If
                ' This counts orders attempted, not orders written. It goes up before the write,
                ' so a failing order still advances the progress that RecordEvent reports.
                gRecordSent += 1
                ' Cleared before the count query so that, if that query throws, the log entry in
                ' the Catch does not show the statement left over from the previous order.
                _SQLcmd = "" 'reset cmd
                ' StatusEvent carries the same text for every order. RecordEvent carries the
                ' running position, so the third of ten orders reports 3 and 10.
                RaiseEvent StatusEvent("Sending to database: SalesOrder")
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                ' The existence check runs only when gSupportUserDataField is True, gAppendData
                ' is empty or a refresh is writing. When it does not run, _exists keeps the value it already had: 0 before
                ' the first order, otherwise the count from an earlier order in this loop.
                If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                    ' Asking for COUNT(*) rather than a row keeps the result a single number that
                    ' can be compared directly with 0.
                    _SQLcmd1 = "SELECT COUNT(*) FROM salesorder WHERE TxnID = @TxnID"
                    ' commandAccess is reused for every statement in this method. Each Catch
                    ' disposes whichever command it holds at that moment, so a count query that
                    ' throws still has its command disposed.
                    commandAccess = New OleDbCommand(_SQLcmd1, oConnAccess)
                    ' If() passes an empty string when TxnID is Nothing, so the parameter always
                    ' carries a value rather than Nothing.
                    commandAccess.Parameters.AddWithValue("@TxnID", If(_salesOrder.TxnID, ""))
                    ' COUNT(*) always returns one row, so the scalar is a number. It is 0 when no
                    ' row has this TxnID, and above 1 only if the TxnID repeats in the table. Any
                    ' count above 0 takes the update path, and the UPDATE then applies to every
                    ' row with that TxnID.
                    _exists = commandAccess.ExecuteScalar()
                    ' The count command is disposed here because the branch below assigns a new
                    ' command to the same variable, and the count command is not needed again.
                    commandAccess.Dispose()
                End If
                ' Worked example: when the check is skipped for every order, _exists stays 0
                ' throughout and each order takes the insert path, even if its TxnID is already
                ' stored. When the check runs and returns 1, the order takes the update path.
                If _exists > 0 Then ' Do Update
                    ' Only fields with a non-empty value go into the SET list. An empty value
                    ' never overwrites, so that column keeps whatever the stored row already
                    ' holds.
                    _SQLcmd = "UPDATE salesorder Set "
                    ' Each statement gets a new command, so no parameter from the count query or
                    ' from another order carries over into this one.
                    commandAccess = New OleDbCommand
                    ' OleDb binds parameters by position, not by name, when CommandType is Text.
                    ' Each @name in the text only marks a slot, and the slots are filled in the
                    ' order the parameters were added. Every branch below therefore adds its
                    ' parameter and its SQL fragment together. A new column must be added to both
                    ' in the same branch, in the same relative place, or values land in the wrong
                    ' columns.
                    With commandAccess
                        ' The command was created one line earlier, so its parameter list is
                        ' already empty. The order of the Add calls below is what fixes each
                        ' value's slot.
                        .Parameters.Clear()
                        ' TimeCreated is the only SET fragment written without a leading comma.
                        ' Every later fragment starts with one, so this block has to stay first in
                        ' the list.
                        If _salesOrder.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture, and a string
                            ' with a time zone offset is adjusted to local time. Text that does
                            ' not parse throws before the command runs, so the stored row for this
                            ' order is left untouched.
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_salesOrder.TimeCreated))
                            ' Worked example: with only TimeCreated and EditSequence set, the text
                            ' so far is "UPDATE salesorder Set
                            ' TimeCreated=@TimeCreated,EditSequence=@EditSequence". The parameter
                            ' list then holds the DateTime first and the string second.
                            _SQLcmd &= "TimeCreated=@TimeCreated"
                        End If
                        ' In Visual Basic a string that is Nothing compares equal to "", so a
                        ' property left as Nothing is skipped here exactly like an empty one. The
                        ' same holds for every <> "" test in this method.
                        If _salesOrder.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_salesOrder.TimeModified))
                            ' TimeModified is stored as the order gives it. The update does not
                            ' stamp the current time.
                            _SQLcmd &= ",TimeModified=@TimeModified"
                        End If
                        If _salesOrder.EditSequence <> "" Then
                            ' EditSequence is passed as text with no conversion, so the stored
                            ' value is exactly the string received.
                            .Parameters.AddWithValue("@EditSequence", _salesOrder.EditSequence)
                            _SQLcmd &= ",EditSequence=@EditSequence"
                        End If
                        ' TxnNumber is the one header field converted to an integer. Every other
                        ' numeric header field goes through Convert.ToDecimal.
                        If _salesOrder.TxnNumber <> "" Then
                            ' Int32.Parse takes an optional sign and digits only. "1,234" throws a
                            ' FormatException, and anything beyond 2147483647 throws an
                            ' OverflowException. Either one ends this order's write through the
                            ' Catch.
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(_salesOrder.TxnNumber))
                            _SQLcmd &= ",TxnNumber=@TxnNumber"
                        End If
                        ' The ListID and FullName of each reference are tested separately. If an
                        ' order carries a FullName but an empty ListID, the update rewrites only
                        ' the name column and keeps the stored ListID.
                        If _salesOrder.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", _salesOrder.CustomerRef_ListID)
                            _SQLcmd &= ",CustomerRef_ListID=@CustomerRef_ListID"
                        End If
                        If _salesOrder.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", _salesOrder.CustomerRef_FullName)
                            _SQLcmd &= ",CustomerRef_FullName=@CustomerRef_FullName"
                        End If
                        If _salesOrder.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", _salesOrder.ClassRef_ListID)
                            _SQLcmd &= ",ClassRef_ListID=@ClassRef_ListID"
                        End If
                        If _salesOrder.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", _salesOrder.ClassRef_FullName)
                            _SQLcmd &= ",ClassRef_FullName=@ClassRef_FullName"
                        End If
                        If _salesOrder.TemplateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", _salesOrder.TemplateRef_ListID)
                            _SQLcmd &= ",TemplateRef_ListID=@TemplateRef_ListID"
                        End If
                        If _salesOrder.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", _salesOrder.TemplateRef_FullName)
                            _SQLcmd &= ",TemplateRef_FullName=@TemplateRef_FullName"
                        End If
                        ' TxnDate, DueDate and ShipDate use the same current-culture parse as
                        ' TimeCreated. A value with no time part parses to midnight of that day.
                        If _salesOrder.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_salesOrder.TxnDate))
                            _SQLcmd &= ",TxnDate=@TxnDate"
                        End If
                        ' RefNumber stays text, so a value with leading zeros keeps them. It is
                        ' not passed through Int32.Parse the way TxnNumber is.
                        If _salesOrder.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", _salesOrder.RefNumber)
                            _SQLcmd &= ",RefNumber=@RefNumber"
                        End If
                        ' Address parts are copied as text with no trimming. A value of a single
                        ' space is not equal to "", so it is written and replaces the stored text.
                        If _salesOrder.BillAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr1", _salesOrder.BillAddress_Addr1)
                            _SQLcmd &= ",BillAddress_Addr1=@BillAddress_Addr1"
                        End If
                        If _salesOrder.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", _salesOrder.BillAddress_Addr2)
                            _SQLcmd &= ",BillAddress_Addr2=@BillAddress_Addr2"
                        End If
                        If _salesOrder.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", _salesOrder.BillAddress_Addr3)
                            _SQLcmd &= ",BillAddress_Addr3=@BillAddress_Addr3"
                        End If
                        If _salesOrder.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", _salesOrder.BillAddress_Addr4)
                            _SQLcmd &= ",BillAddress_Addr4=@BillAddress_Addr4"
                        End If
                        If _salesOrder.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", _salesOrder.BillAddress_Addr5)
                            _SQLcmd &= ",BillAddress_Addr5=@BillAddress_Addr5"
                        End If
                        If _salesOrder.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", _salesOrder.BillAddress_City)
                            _SQLcmd &= ",BillAddress_City=@BillAddress_City"
                        End If
                        If _salesOrder.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", _salesOrder.BillAddress_State)
                            _SQLcmd &= ",BillAddress_State=@BillAddress_State"
                        End If
                        ' Postal codes stay text, so leading zeros and letters are kept as
                        ' received.
                        If _salesOrder.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", _salesOrder.BillAddress_PostalCode)
                            _SQLcmd &= ",BillAddress_PostalCode=@BillAddress_PostalCode"
                        End If
                        If _salesOrder.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", _salesOrder.BillAddress_Country)
                            _SQLcmd &= ",BillAddress_Country=@BillAddress_Country"
                        End If
                        If _salesOrder.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", _salesOrder.BillAddress_Note)
                            _SQLcmd &= ",BillAddress_Note=@BillAddress_Note"
                        End If
                        ' The ship address block mirrors the bill address block field for field.
                        ' Each part is tested on its own, so an update that carries only
                        ' ShipAddress_City changes that column and leaves the other ship parts as
                        ' stored.
                        If _salesOrder.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", _salesOrder.ShipAddress_Addr1)
                            _SQLcmd &= ",ShipAddress_Addr1=@ShipAddress_Addr1"
                        End If
                        If _salesOrder.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", _salesOrder.ShipAddress_Addr2)
                            _SQLcmd &= ",ShipAddress_Addr2=@ShipAddress_Addr2"
                        End If
                        If _salesOrder.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", _salesOrder.ShipAddress_Addr3)
                            _SQLcmd &= ",ShipAddress_Addr3=@ShipAddress_Addr3"
                        End If
                        If _salesOrder.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", _salesOrder.ShipAddress_Addr4)
                            _SQLcmd &= ",ShipAddress_Addr4=@ShipAddress_Addr4"
                        End If
                        If _salesOrder.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", _salesOrder.ShipAddress_Addr5)
                            _SQLcmd &= ",ShipAddress_Addr5=@ShipAddress_Addr5"
                        End If
                        If _salesOrder.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", _salesOrder.ShipAddress_City)
                            _SQLcmd &= ",ShipAddress_City=@ShipAddress_City"
                        End If
                        If _salesOrder.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", _salesOrder.ShipAddress_State)
                            _SQLcmd &= ",ShipAddress_State=@ShipAddress_State"
                        End If
                        If _salesOrder.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", _salesOrder.ShipAddress_PostalCode)
                            _SQLcmd &= ",ShipAddress_PostalCode=@ShipAddress_PostalCode"
                        End If
                        If _salesOrder.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", _salesOrder.ShipAddress_Country)
                            _SQLcmd &= ",ShipAddress_Country=@ShipAddress_Country"
                        End If
                        If _salesOrder.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", _salesOrder.ShipAddress_Note)
                            _SQLcmd &= ",ShipAddress_Note=@ShipAddress_Note"
                        End If
                        ' PONumber is stored as text, without any numeric parse.
                        If _salesOrder.PONumber <> "" Then
                            .Parameters.AddWithValue("@PONumber", _salesOrder.PONumber)
                            _SQLcmd &= ",PONumber=@PONumber"
                        End If
                        If _salesOrder.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", _salesOrder.TermsRef_ListID)
                            _SQLcmd &= ",TermsRef_ListID=@TermsRef_ListID"
                        End If
                        If _salesOrder.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", _salesOrder.TermsRef_FullName)
                            _SQLcmd &= ",TermsRef_FullName=@TermsRef_FullName"
                        End If
                        If _salesOrder.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(_salesOrder.DueDate))
                            _SQLcmd &= ",DueDate=@DueDate"
                        End If
                        If _salesOrder.SalesRepRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", _salesOrder.SalesRepRef_ListID)
                            _SQLcmd &= ",SalesRepRef_ListID=@SalesRepRef_ListID"
                        End If
                        If _salesOrder.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", _salesOrder.SalesRepRef_FullName)
                            _SQLcmd &= ",SalesRepRef_FullName=@SalesRepRef_FullName"
                        End If
                        ' FOB is plain text and is written only when non-empty.
                        If _salesOrder.FOB <> "" Then
                            .Parameters.AddWithValue("@FOB", _salesOrder.FOB)
                            _SQLcmd &= ",FOB=@FOB"
                        End If
                        If _salesOrder.ShipDate <> "" Then
                            .Parameters.AddWithValue("@ShipDate", Convert.ToDateTime(_salesOrder.ShipDate))
                            _SQLcmd &= ",ShipDate=@ShipDate"
                        End If
                        If _salesOrder.ShipMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", _salesOrder.ShipMethodRef_ListID)
                            _SQLcmd &= ",ShipMethodRef_ListID=@ShipMethodRef_ListID"
                        End If
                        If _salesOrder.ShipMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", _salesOrder.ShipMethodRef_FullName)
                            _SQLcmd &= ",ShipMethodRef_FullName=@ShipMethodRef_FullName"
                        End If
                        ' Each value is converted before its fragment is appended. If the
                        ' conversion throws, the SQL text still ends at the previous field, and
                        ' that shorter text is what the Catch logs.
                        If _salesOrder.Subtotal <> "" Then
                            ' Convert.ToDecimal parses with the invariant culture. "19.95" becomes
                            ' 19.95 whatever the machine's regional settings. This rule holds for
                            ' every decimal field here and in the child tables.
                            .Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(_salesOrder.Subtotal, Globalization.CultureInfo.InvariantCulture))
                            _SQLcmd &= ",Subtotal=@Subtotal"
                        End If
                        If _salesOrder.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", _salesOrder.ItemSalesTaxRef_ListID)
                            _SQLcmd &= ",ItemSalesTaxRef_ListID=@ItemSalesTaxRef_ListID"
                        End If
                        If _salesOrder.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", _salesOrder.ItemSalesTaxRef_FullName)
                            _SQLcmd &= ",ItemSalesTaxRef_FullName=@ItemSalesTaxRef_FullName"
                        End If
                        If _salesOrder.SalesTaxPercentage <> "" Then
                            ' The percentage is stored as given, with no scaling: "8.25" is stored
                            ' as 8.25.
                            .Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(_salesOrder.SalesTaxPercentage, Globalization.CultureInfo.InvariantCulture))
                            _SQLcmd &= ",SalesTaxPercentage=@SalesTaxPercentage"
                        End If
                        If _salesOrder.SalesTaxTotal <> "" Then
                            ' With the invariant culture a comma is read as a group separator, so
                            ' "1,234.50" becomes 1234.50. Text containing letters throws a
                            ' FormatException and ends this order's write.
                            .Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(_salesOrder.SalesTaxTotal, Globalization.CultureInfo.InvariantCulture))
                            _SQLcmd &= ",SalesTaxTotal=@SalesTaxTotal"
                        End If
                        ' TotalAmount is stored as received and is not checked against Subtotal
                        ' plus SalesTaxTotal. A Subtotal of 100 and a SalesTaxTotal of 8.25 do not
                        ' force 108.25 here.
                        If _salesOrder.TotalAmount <> "" Then
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(_salesOrder.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                            _SQLcmd &= ",TotalAmount=@TotalAmount"
                        End If
                        If _salesOrder.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", _salesOrder.CurrencyRef_ListID)
                            _SQLcmd &= ",CurrencyRef_ListID=@CurrencyRef_ListID"
                        End If
                        If _salesOrder.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", _salesOrder.CurrencyRef_FullName)
                            _SQLcmd &= ",CurrencyRef_FullName=@CurrencyRef_FullName"
                        End If
                        If _salesOrder.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(_salesOrder.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            _SQLcmd &= ",ExchangeRate=@ExchangeRate"
                        End If
                        If _salesOrder.TotalAmountInHomeCurrency <> "" Then
                            ' This is stored as received and not recomputed here. A TotalAmount of
                            ' 100 at an ExchangeRate of 1.25 stores whatever home-currency figure
                            ' came with the order, not 125 worked out locally.
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(_salesOrder.TotalAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            _SQLcmd &= ",TotalAmountInHomeCurrency=@TotalAmountInHomeCurrency"
                        End If
                        If _salesOrder.IsManuallyClosed <> "" Then
                            ' Convert.ToBoolean on a string accepts only "True" or "False", in any
                            ' case and with surrounding white space. "1", "0" or "yes" throws a
                            ' FormatException, which the Catch below turns into a logged failure
                            ' for this order.
                            .Parameters.AddWithValue("@IsManuallyClosed", Convert.ToBoolean(_salesOrder.IsManuallyClosed))
                            _SQLcmd &= ",IsManuallyClosed=@IsManuallyClosed"
                        End If
                        If _salesOrder.IsFullyInvoiced <> "" Then
                            .Parameters.AddWithValue("@IsFullyInvoiced", Convert.ToBoolean(_salesOrder.IsFullyInvoiced))
                            _SQLcmd &= ",IsFullyInvoiced=@IsFullyInvoiced"
                        End If
                        If _salesOrder.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", _salesOrder.Memo)
                            ' Memo is in brackets because MEMO is a reserved word in Access SQL;
                            ' unbracketed, the statement fails to parse. The parameter name
                            ' differs from the column name, which is harmless because only
                            ' position counts.
                            _SQLcmd &= ",[Memo]=@FooMemo"
                        End If
                        If _salesOrder.CustomerMsgRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", _salesOrder.CustomerMsgRef_ListID)
                            _SQLcmd &= ",CustomerMsgRef_ListID=@CustomerMsgRef_ListID"
                        End If
                        If _salesOrder.CustomerMsgRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", _salesOrder.CustomerMsgRef_FullName)
                            _SQLcmd &= ",CustomerMsgRef_FullName=@CustomerMsgRef_FullName"
                        End If
                        ' IsToBePrinted, IsToBeEmailed and IsTaxIncluded follow the same
                        ' Convert.ToBoolean rule. Text other than True or False in any one of them
                        ' ends the order's write.
                        If _salesOrder.IsToBePrinted <> "" Then
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(_salesOrder.IsToBePrinted))
                            _SQLcmd &= ",IsToBePrinted=@IsToBePrinted"
                        End If
                        If _salesOrder.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(_salesOrder.IsToBeEmailed))
                            _SQLcmd &= ",IsToBeEmailed=@IsToBeEmailed"
                        End If
                        If _salesOrder.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(_salesOrder.IsTaxIncluded))
                            _SQLcmd &= ",IsTaxIncluded=@IsTaxIncluded"
                        End If
                        If _salesOrder.CustSalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", _salesOrder.CustSalesTaxCodeRef_ListID)
                            _SQLcmd &= ",CustSalesTaxCodeRef_ListID=@CustSalesTaxCodeRef_ListID"
                        End If
                        If _salesOrder.CustSalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", _salesOrder.CustSalesTaxCodeRef_FullName)
                            _SQLcmd &= ",CustSalesTaxCodeRef_FullName=@CustSalesTaxCodeRef_FullName"
                        End If
                        ' Other and ExternalGUID are plain text. ExternalGUID is not checked for
                        ' GUID form here.
                        If _salesOrder.Other <> "" Then
                            .Parameters.AddWithValue("@Other", _salesOrder.Other)
                            _SQLcmd &= ",Other=@Other"
                        End If
                        If _salesOrder.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", _salesOrder.ExternalGUID)
                            _SQLcmd &= ",ExternalGUID=@ExternalGUID"
                        End If
                        ' The fifteen custom fields are tested one by one. An update that carries
                        ' only CustomField3 changes that column and leaves the other fourteen as
                        ' stored.
                        If _salesOrder.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", _salesOrder.CustomField1)
                            _SQLcmd &= ",CustomField1=@CustomField1"
                        End If
                        If _salesOrder.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", _salesOrder.CustomField2)
                            _SQLcmd &= ",CustomField2=@CustomField2"
                        End If
                        If _salesOrder.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", _salesOrder.CustomField3)
                            _SQLcmd &= ",CustomField3=@CustomField3"
                        End If
                        If _salesOrder.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", _salesOrder.CustomField4)
                            _SQLcmd &= ",CustomField4=@CustomField4"
                        End If
                        If _salesOrder.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", _salesOrder.CustomField5)
                            _SQLcmd &= ",CustomField5=@CustomField5"
                        End If
                        If _salesOrder.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", _salesOrder.CustomField6)
                            _SQLcmd &= ",CustomField6=@CustomField6"
                        End If
                        If _salesOrder.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", _salesOrder.CustomField7)
                            _SQLcmd &= ",CustomField7=@CustomField7"
                        End If
                        If _salesOrder.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", _salesOrder.CustomField8)
                            _SQLcmd &= ",CustomField8=@CustomField8"
                        End If
                        If _salesOrder.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", _salesOrder.CustomField9)
                            _SQLcmd &= ",CustomField9=@CustomField9"
                        End If
                        If _salesOrder.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", _salesOrder.CustomField10)
                            _SQLcmd &= ",CustomField10=@CustomField10"
                        End If
                        If _salesOrder.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", _salesOrder.CustomField11)
                            _SQLcmd &= ",CustomField11=@CustomField11"
                        End If
                        If _salesOrder.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", _salesOrder.CustomField12)
                            _SQLcmd &= ",CustomField12=@CustomField12"
                        End If
                        If _salesOrder.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", _salesOrder.CustomField13)
                            _SQLcmd &= ",CustomField13=@CustomField13"
                        End If
                        If _salesOrder.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", _salesOrder.CustomField14)
                            _SQLcmd &= ",CustomField14=@CustomField14"
                        End If
                        If _salesOrder.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", _salesOrder.CustomField15)
                            _SQLcmd &= ",CustomField15=@CustomField15"
                        End If
                        ' LSData is the one SET fragment added with no condition. It is set to an
                        ' empty string on every update, whatever the order holds. The insert
                        ' branch never lists it, so new rows get the table default for that
                        ' column.
                        .Parameters.AddWithValue("@LSData", "")
                        ' Because this fragment is always present, the SET list is never empty,
                        ' even for an order whose other values are all empty.
                        _SQLcmd &= ",LSData=@LSData"
                        ' If TimeCreated was empty, the first fragment began with a comma.
                        ' Example: "UPDATE salesorder Set ,TimeModified=@TimeModified" becomes
                        ' "UPDATE salesorder Set TimeModified=@TimeModified". When TimeCreated was
                        ' set, the pattern is absent and the text is unchanged.
                        _SQLcmd = _SQLcmd.Replace("UPDATE salesorder Set ,", "UPDATE salesorder Set ")
                        ' UserData is set only when non-empty. Otherwise the stored value stays,
                        ' unlike LSData, which is cleared on every update.
                        If _salesOrder.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _salesOrder.UserData)
                            ' UserData is appended after the comma repair, which causes no problem
                            ' because its fragment is never first. It still comes before the TxnID
                            ' parameter, as the WHERE binding requires.
                            _SQLcmd &= ",UserData=@UserData"
                        End If
                        ' TxnID is added after every SET value so that, by position, it fills the
                        ' WHERE placeholder appended last. Moving this block above any SET field
                        ' would bind the TxnID to that field's slot instead.
                        .Parameters.AddWithValue("@TxnID", If(_salesOrder.TxnID, ""))
                        ' The WHERE clause matches on TxnID alone. With an empty or Nothing TxnID
                        ' the bound value is "", so only rows whose TxnID is the empty string are
                        ' updated.
                        _SQLcmd &= " WHERE TxnID=@TxnID"
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = _SQLcmd
                    End With
                    ' The count of affected rows that ExecuteNonQuery returns is not read. If the
                    ' TxnID is stored twice, one UPDATE changes both rows and gRowsUpdated still
                    ' goes up by 1.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    ' Counted only after ExecuteNonQuery returns without an exception. An order
                    ' that throws reaches neither gRowsUpdated nor gRowsAdded.
                    gRowsUpdated += 1
                Else ' Do Insert
                    ' Column names and placeholders are built in two strings side by side and
                    ' joined only at the end. Each branch appends to both strings and adds the
                    ' parameter, which keeps column, placeholder and parameter at the same
                    ' position.
                    _PartialSQLs = ""
                    _PartialSQLv = ""
                    ' The text opens with the table name and an open parenthesis. The column and
                    ' value lists are joined onto it only after every field has been tested.
                    _SQLcmd = "INSERT INTO salesorder ( "
                    ' A new command for each insert means the parameter list holds only this
                    ' order's values, in the order the branches below add them.
                    commandAccess = New OleDbCommand
                    With commandAccess
                        .Parameters.Clear()
                        ' TxnID is the only column fragment without a leading comma, so it must
                        ' stay first in both the column and the value lists.
                        If _salesOrder.TxnID <> "" Then
                            ' On insert, TxnID is tested with <> "", so it is left out when empty
                            ' or Nothing. The update path instead always binds a TxnID through
                            ' If().
                            .Parameters.AddWithValue("@TxnID", _salesOrder.TxnID)
                            _PartialSQLs &= "TxnID"
                            _PartialSQLv &= "@TxnID"
                        End If
                        ' When TxnID was left out, this fragment comes first and carries a leading
                        ' comma, which the TrimStart at the end removes. Example:
                        ' ",TimeCreated,TxnDate" becomes "TimeCreated,TxnDate".
                        If _salesOrder.TimeCreated <> "" Then
                            .Parameters.AddWithValue("@TimeCreated", Convert.ToDateTime(_salesOrder.TimeCreated))
                            _PartialSQLs &= ",TimeCreated"
                            _PartialSQLv &= ",@TimeCreated"
                        End If
                        If _salesOrder.TimeModified <> "" Then
                            .Parameters.AddWithValue("@TimeModified", Convert.ToDateTime(_salesOrder.TimeModified))
                            _PartialSQLs &= ",TimeModified"
                            _PartialSQLv &= ",@TimeModified"
                        End If
                        If _salesOrder.EditSequence <> "" Then
                            .Parameters.AddWithValue("@EditSequence", _salesOrder.EditSequence)
                            _PartialSQLs &= ",EditSequence"
                            _PartialSQLv &= ",@EditSequence"
                        End If
                        ' TxnNumber is parsed the same way as on update, so text that fails in one
                        ' branch fails in the other too.
                        If _salesOrder.TxnNumber <> "" Then
                            .Parameters.AddWithValue("@TxnNumber", Int32.Parse(_salesOrder.TxnNumber))
                            _PartialSQLs &= ",TxnNumber"
                            _PartialSQLv &= ",@TxnNumber"
                        End If
                        If _salesOrder.CustomerRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_ListID", _salesOrder.CustomerRef_ListID)
                            _PartialSQLs &= ",CustomerRef_ListID"
                            _PartialSQLv &= ",@CustomerRef_ListID"
                        End If
                        If _salesOrder.CustomerRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerRef_FullName", _salesOrder.CustomerRef_FullName)
                            _PartialSQLs &= ",CustomerRef_FullName"
                            _PartialSQLv &= ",@CustomerRef_FullName"
                        End If
                        If _salesOrder.ClassRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ClassRef_ListID", _salesOrder.ClassRef_ListID)
                            _PartialSQLs &= ",ClassRef_ListID"
                            _PartialSQLv &= ",@ClassRef_ListID"
                        End If
                        If _salesOrder.ClassRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ClassRef_FullName", _salesOrder.ClassRef_FullName)
                            _PartialSQLs &= ",ClassRef_FullName"
                            _PartialSQLv &= ",@ClassRef_FullName"
                        End If
                        If _salesOrder.TemplateRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_ListID", _salesOrder.TemplateRef_ListID)
                            _PartialSQLs &= ",TemplateRef_ListID"
                            _PartialSQLv &= ",@TemplateRef_ListID"
                        End If
                        If _salesOrder.TemplateRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TemplateRef_FullName", _salesOrder.TemplateRef_FullName)
                            _PartialSQLs &= ",TemplateRef_FullName"
                            _PartialSQLv &= ",@TemplateRef_FullName"
                        End If
                        If _salesOrder.TxnDate <> "" Then
                            .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_salesOrder.TxnDate))
                            _PartialSQLs &= ",TxnDate"
                            _PartialSQLv &= ",@TxnDate"
                        End If
                        If _salesOrder.RefNumber <> "" Then
                            .Parameters.AddWithValue("@RefNumber", _salesOrder.RefNumber)
                            _PartialSQLs &= ",RefNumber"
                            _PartialSQLv &= ",@RefNumber"
                        End If
                        If _salesOrder.BillAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr1", _salesOrder.BillAddress_Addr1)
                            _PartialSQLs &= ",BillAddress_Addr1"
                            _PartialSQLv &= ",@BillAddress_Addr1"
                        End If
                        If _salesOrder.BillAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr2", _salesOrder.BillAddress_Addr2)
                            _PartialSQLs &= ",BillAddress_Addr2"
                            _PartialSQLv &= ",@BillAddress_Addr2"
                        End If
                        If _salesOrder.BillAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr3", _salesOrder.BillAddress_Addr3)
                            _PartialSQLs &= ",BillAddress_Addr3"
                            _PartialSQLv &= ",@BillAddress_Addr3"
                        End If
                        If _salesOrder.BillAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr4", _salesOrder.BillAddress_Addr4)
                            _PartialSQLs &= ",BillAddress_Addr4"
                            _PartialSQLv &= ",@BillAddress_Addr4"
                        End If
                        If _salesOrder.BillAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Addr5", _salesOrder.BillAddress_Addr5)
                            _PartialSQLs &= ",BillAddress_Addr5"
                            _PartialSQLv &= ",@BillAddress_Addr5"
                        End If
                        If _salesOrder.BillAddress_City <> "" Then
                            .Parameters.AddWithValue("@BillAddress_City", _salesOrder.BillAddress_City)
                            _PartialSQLs &= ",BillAddress_City"
                            _PartialSQLv &= ",@BillAddress_City"
                        End If
                        If _salesOrder.BillAddress_State <> "" Then
                            .Parameters.AddWithValue("@BillAddress_State", _salesOrder.BillAddress_State)
                            _PartialSQLs &= ",BillAddress_State"
                            _PartialSQLv &= ",@BillAddress_State"
                        End If
                        If _salesOrder.BillAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@BillAddress_PostalCode", _salesOrder.BillAddress_PostalCode)
                            _PartialSQLs &= ",BillAddress_PostalCode"
                            _PartialSQLv &= ",@BillAddress_PostalCode"
                        End If
                        If _salesOrder.BillAddress_Country <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Country", _salesOrder.BillAddress_Country)
                            _PartialSQLs &= ",BillAddress_Country"
                            _PartialSQLv &= ",@BillAddress_Country"
                        End If
                        If _salesOrder.BillAddress_Note <> "" Then
                            .Parameters.AddWithValue("@BillAddress_Note", _salesOrder.BillAddress_Note)
                            _PartialSQLs &= ",BillAddress_Note"
                            _PartialSQLv &= ",@BillAddress_Note"
                        End If
                        If _salesOrder.ShipAddress_Addr1 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr1", _salesOrder.ShipAddress_Addr1)
                            _PartialSQLs &= ",ShipAddress_Addr1"
                            _PartialSQLv &= ",@ShipAddress_Addr1"
                        End If
                        If _salesOrder.ShipAddress_Addr2 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr2", _salesOrder.ShipAddress_Addr2)
                            _PartialSQLs &= ",ShipAddress_Addr2"
                            _PartialSQLv &= ",@ShipAddress_Addr2"
                        End If
                        If _salesOrder.ShipAddress_Addr3 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr3", _salesOrder.ShipAddress_Addr3)
                            _PartialSQLs &= ",ShipAddress_Addr3"
                            _PartialSQLv &= ",@ShipAddress_Addr3"
                        End If
                        If _salesOrder.ShipAddress_Addr4 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr4", _salesOrder.ShipAddress_Addr4)
                            _PartialSQLs &= ",ShipAddress_Addr4"
                            _PartialSQLv &= ",@ShipAddress_Addr4"
                        End If
                        If _salesOrder.ShipAddress_Addr5 <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Addr5", _salesOrder.ShipAddress_Addr5)
                            _PartialSQLs &= ",ShipAddress_Addr5"
                            _PartialSQLv &= ",@ShipAddress_Addr5"
                        End If
                        If _salesOrder.ShipAddress_City <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_City", _salesOrder.ShipAddress_City)
                            _PartialSQLs &= ",ShipAddress_City"
                            _PartialSQLv &= ",@ShipAddress_City"
                        End If
                        If _salesOrder.ShipAddress_State <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_State", _salesOrder.ShipAddress_State)
                            _PartialSQLs &= ",ShipAddress_State"
                            _PartialSQLv &= ",@ShipAddress_State"
                        End If
                        If _salesOrder.ShipAddress_PostalCode <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_PostalCode", _salesOrder.ShipAddress_PostalCode)
                            _PartialSQLs &= ",ShipAddress_PostalCode"
                            _PartialSQLv &= ",@ShipAddress_PostalCode"
                        End If
                        If _salesOrder.ShipAddress_Country <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Country", _salesOrder.ShipAddress_Country)
                            _PartialSQLs &= ",ShipAddress_Country"
                            _PartialSQLv &= ",@ShipAddress_Country"
                        End If
                        If _salesOrder.ShipAddress_Note <> "" Then
                            .Parameters.AddWithValue("@ShipAddress_Note", _salesOrder.ShipAddress_Note)
                            _PartialSQLs &= ",ShipAddress_Note"
                            _PartialSQLv &= ",@ShipAddress_Note"
                        End If
                        If _salesOrder.PONumber <> "" Then
                            .Parameters.AddWithValue("@PONumber", _salesOrder.PONumber)
                            _PartialSQLs &= ",PONumber"
                            _PartialSQLv &= ",@PONumber"
                        End If
                        If _salesOrder.TermsRef_ListID <> "" Then
                            .Parameters.AddWithValue("@TermsRef_ListID", _salesOrder.TermsRef_ListID)
                            _PartialSQLs &= ",TermsRef_ListID"
                            _PartialSQLv &= ",@TermsRef_ListID"
                        End If
                        If _salesOrder.TermsRef_FullName <> "" Then
                            .Parameters.AddWithValue("@TermsRef_FullName", _salesOrder.TermsRef_FullName)
                            _PartialSQLs &= ",TermsRef_FullName"
                            _PartialSQLv &= ",@TermsRef_FullName"
                        End If
                        If _salesOrder.DueDate <> "" Then
                            .Parameters.AddWithValue("@DueDate", Convert.ToDateTime(_salesOrder.DueDate))
                            _PartialSQLs &= ",DueDate"
                            _PartialSQLv &= ",@DueDate"
                        End If
                        If _salesOrder.SalesRepRef_ListID <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_ListID", _salesOrder.SalesRepRef_ListID)
                            _PartialSQLs &= ",SalesRepRef_ListID"
                            _PartialSQLv &= ",@SalesRepRef_ListID"
                        End If
                        If _salesOrder.SalesRepRef_FullName <> "" Then
                            .Parameters.AddWithValue("@SalesRepRef_FullName", _salesOrder.SalesRepRef_FullName)
                            _PartialSQLs &= ",SalesRepRef_FullName"
                            _PartialSQLv &= ",@SalesRepRef_FullName"
                        End If
                        If _salesOrder.FOB <> "" Then
                            .Parameters.AddWithValue("@FOB", _salesOrder.FOB)
                            _PartialSQLs &= ",FOB"
                            _PartialSQLv &= ",@FOB"
                        End If
                        If _salesOrder.ShipDate <> "" Then
                            .Parameters.AddWithValue("@ShipDate", Convert.ToDateTime(_salesOrder.ShipDate))
                            _PartialSQLs &= ",ShipDate"
                            _PartialSQLv &= ",@ShipDate"
                        End If
                        If _salesOrder.ShipMethodRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_ListID", _salesOrder.ShipMethodRef_ListID)
                            _PartialSQLs &= ",ShipMethodRef_ListID"
                            _PartialSQLv &= ",@ShipMethodRef_ListID"
                        End If
                        If _salesOrder.ShipMethodRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ShipMethodRef_FullName", _salesOrder.ShipMethodRef_FullName)
                            _PartialSQLs &= ",ShipMethodRef_FullName"
                            _PartialSQLv &= ",@ShipMethodRef_FullName"
                        End If
                        ' A value that fails to parse here throws after earlier columns have gone
                        ' into the partial lists. _SQLcmd is joined with those lists only after
                        ' the last field, so the Catch logs just "INSERT INTO salesorder ( ".
                        If _salesOrder.Subtotal <> "" Then
                            .Parameters.AddWithValue("@Subtotal", Convert.ToDecimal(_salesOrder.Subtotal, Globalization.CultureInfo.InvariantCulture))
                            _PartialSQLs &= ",Subtotal"
                            _PartialSQLv &= ",@Subtotal"
                        End If
                        If _salesOrder.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_ListID", _salesOrder.ItemSalesTaxRef_ListID)
                            _PartialSQLs &= ",ItemSalesTaxRef_ListID"
                            _PartialSQLv &= ",@ItemSalesTaxRef_ListID"
                        End If
                        If _salesOrder.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.AddWithValue("@ItemSalesTaxRef_FullName", _salesOrder.ItemSalesTaxRef_FullName)
                            _PartialSQLs &= ",ItemSalesTaxRef_FullName"
                            _PartialSQLv &= ",@ItemSalesTaxRef_FullName"
                        End If
                        If _salesOrder.SalesTaxPercentage <> "" Then
                            .Parameters.AddWithValue("@SalesTaxPercentage", Convert.ToDecimal(_salesOrder.SalesTaxPercentage, Globalization.CultureInfo.InvariantCulture))
                            _PartialSQLs &= ",SalesTaxPercentage"
                            _PartialSQLv &= ",@SalesTaxPercentage"
                        End If
                        If _salesOrder.SalesTaxTotal <> "" Then
                            .Parameters.AddWithValue("@SalesTaxTotal", Convert.ToDecimal(_salesOrder.SalesTaxTotal, Globalization.CultureInfo.InvariantCulture))
                            _PartialSQLs &= ",SalesTaxTotal"
                            _PartialSQLv &= ",@SalesTaxTotal"
                        End If
                        If _salesOrder.TotalAmount <> "" Then
                            .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(_salesOrder.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                            _PartialSQLs &= ",TotalAmount"
                            _PartialSQLv &= ",@TotalAmount"
                        End If
                        If _salesOrder.CurrencyRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_ListID", _salesOrder.CurrencyRef_ListID)
                            _PartialSQLs &= ",CurrencyRef_ListID"
                            _PartialSQLv &= ",@CurrencyRef_ListID"
                        End If
                        If _salesOrder.CurrencyRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CurrencyRef_FullName", _salesOrder.CurrencyRef_FullName)
                            _PartialSQLs &= ",CurrencyRef_FullName"
                            _PartialSQLv &= ",@CurrencyRef_FullName"
                        End If
                        If _salesOrder.ExchangeRate <> "" Then
                            .Parameters.AddWithValue("@ExchangeRate", Convert.ToDecimal(_salesOrder.ExchangeRate, Globalization.CultureInfo.InvariantCulture))
                            _PartialSQLs &= ",ExchangeRate"
                            _PartialSQLv &= ",@ExchangeRate"
                        End If
                        If _salesOrder.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.AddWithValue("@TotalAmountInHomeCurrency", Convert.ToDecimal(_salesOrder.TotalAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture))
                            _PartialSQLs &= ",TotalAmountInHomeCurrency"
                            _PartialSQLv &= ",@TotalAmountInHomeCurrency"
                        End If
                        ' The insert flags use the same True/False rule as the update. Any other
                        ' text stops this order's insert before anything is sent.
                        If _salesOrder.IsManuallyClosed <> "" Then
                            .Parameters.AddWithValue("@IsManuallyClosed", Convert.ToBoolean(_salesOrder.IsManuallyClosed))
                            _PartialSQLs &= ",IsManuallyClosed"
                            _PartialSQLv &= ",@IsManuallyClosed"
                        End If
                        If _salesOrder.IsFullyInvoiced <> "" Then
                            .Parameters.AddWithValue("@IsFullyInvoiced", Convert.ToBoolean(_salesOrder.IsFullyInvoiced))
                            _PartialSQLs &= ",IsFullyInvoiced"
                            _PartialSQLv &= ",@IsFullyInvoiced"
                        End If
                        If _salesOrder.Memo <> "" Then
                            .Parameters.AddWithValue("@FooMemo", _salesOrder.Memo)
                            _PartialSQLs &= ",[Memo]"
                            _PartialSQLv &= ",@FooMemo"
                        End If
                        If _salesOrder.CustomerMsgRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_ListID", _salesOrder.CustomerMsgRef_ListID)
                            _PartialSQLs &= ",CustomerMsgRef_ListID"
                            _PartialSQLv &= ",@CustomerMsgRef_ListID"
                        End If
                        If _salesOrder.CustomerMsgRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustomerMsgRef_FullName", _salesOrder.CustomerMsgRef_FullName)
                            _PartialSQLs &= ",CustomerMsgRef_FullName"
                            _PartialSQLv &= ",@CustomerMsgRef_FullName"
                        End If
                        If _salesOrder.IsToBePrinted <> "" Then
                            .Parameters.AddWithValue("@IsToBePrinted", Convert.ToBoolean(_salesOrder.IsToBePrinted))
                            _PartialSQLs &= ",IsToBePrinted"
                            _PartialSQLv &= ",@IsToBePrinted"
                        End If
                        If _salesOrder.IsToBeEmailed <> "" Then
                            .Parameters.AddWithValue("@IsToBeEmailed", Convert.ToBoolean(_salesOrder.IsToBeEmailed))
                            _PartialSQLs &= ",IsToBeEmailed"
                            _PartialSQLv &= ",@IsToBeEmailed"
                        End If
                        If _salesOrder.IsTaxIncluded <> "" Then
                            .Parameters.AddWithValue("@IsTaxIncluded", Convert.ToBoolean(_salesOrder.IsTaxIncluded))
                            _PartialSQLs &= ",IsTaxIncluded"
                            _PartialSQLv &= ",@IsTaxIncluded"
                        End If
                        If _salesOrder.CustSalesTaxCodeRef_ListID <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_ListID", _salesOrder.CustSalesTaxCodeRef_ListID)
                            _PartialSQLs &= ",CustSalesTaxCodeRef_ListID"
                            _PartialSQLv &= ",@CustSalesTaxCodeRef_ListID"
                        End If
                        If _salesOrder.CustSalesTaxCodeRef_FullName <> "" Then
                            .Parameters.AddWithValue("@CustSalesTaxCodeRef_FullName", _salesOrder.CustSalesTaxCodeRef_FullName)
                            _PartialSQLs &= ",CustSalesTaxCodeRef_FullName"
                            _PartialSQLv &= ",@CustSalesTaxCodeRef_FullName"
                        End If
                        If _salesOrder.Other <> "" Then
                            .Parameters.AddWithValue("@Other", _salesOrder.Other)
                            _PartialSQLs &= ",Other"
                            _PartialSQLv &= ",@Other"
                        End If
                        If _salesOrder.ExternalGUID <> "" Then
                            .Parameters.AddWithValue("@ExternalGUID", _salesOrder.ExternalGUID)
                            _PartialSQLs &= ",ExternalGUID"
                            _PartialSQLv &= ",@ExternalGUID"
                        End If
                        If _salesOrder.CustomField1 <> "" Then
                            .Parameters.AddWithValue("@CustomField1", _salesOrder.CustomField1)
                            _PartialSQLs &= ",CustomField1"
                            _PartialSQLv &= ",@CustomField1"
                        End If
                        If _salesOrder.CustomField2 <> "" Then
                            .Parameters.AddWithValue("@CustomField2", _salesOrder.CustomField2)
                            _PartialSQLs &= ",CustomField2"
                            _PartialSQLv &= ",@CustomField2"
                        End If
                        If _salesOrder.CustomField3 <> "" Then
                            .Parameters.AddWithValue("@CustomField3", _salesOrder.CustomField3)
                            _PartialSQLs &= ",CustomField3"
                            _PartialSQLv &= ",@CustomField3"
                        End If
                        If _salesOrder.CustomField4 <> "" Then
                            .Parameters.AddWithValue("@CustomField4", _salesOrder.CustomField4)
                            _PartialSQLs &= ",CustomField4"
                            _PartialSQLv &= ",@CustomField4"
                        End If
                        If _salesOrder.CustomField5 <> "" Then
                            .Parameters.AddWithValue("@CustomField5", _salesOrder.CustomField5)
                            _PartialSQLs &= ",CustomField5"
                            _PartialSQLv &= ",@CustomField5"
                        End If
                        If _salesOrder.CustomField6 <> "" Then
                            .Parameters.AddWithValue("@CustomField6", _salesOrder.CustomField6)
                            _PartialSQLs &= ",CustomField6"
                            _PartialSQLv &= ",@CustomField6"
                        End If
                        If _salesOrder.CustomField7 <> "" Then
                            .Parameters.AddWithValue("@CustomField7", _salesOrder.CustomField7)
                            _PartialSQLs &= ",CustomField7"
                            _PartialSQLv &= ",@CustomField7"
                        End If
                        If _salesOrder.CustomField8 <> "" Then
                            .Parameters.AddWithValue("@CustomField8", _salesOrder.CustomField8)
                            _PartialSQLs &= ",CustomField8"
                            _PartialSQLv &= ",@CustomField8"
                        End If
                        If _salesOrder.CustomField9 <> "" Then
                            .Parameters.AddWithValue("@CustomField9", _salesOrder.CustomField9)
                            _PartialSQLs &= ",CustomField9"
                            _PartialSQLv &= ",@CustomField9"
                        End If
                        If _salesOrder.CustomField10 <> "" Then
                            .Parameters.AddWithValue("@CustomField10", _salesOrder.CustomField10)
                            _PartialSQLs &= ",CustomField10"
                            _PartialSQLv &= ",@CustomField10"
                        End If
                        If _salesOrder.CustomField11 <> "" Then
                            .Parameters.AddWithValue("@CustomField11", _salesOrder.CustomField11)
                            _PartialSQLs &= ",CustomField11"
                            _PartialSQLv &= ",@CustomField11"
                        End If
                        If _salesOrder.CustomField12 <> "" Then
                            .Parameters.AddWithValue("@CustomField12", _salesOrder.CustomField12)
                            _PartialSQLs &= ",CustomField12"
                            _PartialSQLv &= ",@CustomField12"
                        End If
                        If _salesOrder.CustomField13 <> "" Then
                            .Parameters.AddWithValue("@CustomField13", _salesOrder.CustomField13)
                            _PartialSQLs &= ",CustomField13"
                            _PartialSQLv &= ",@CustomField13"
                        End If
                        If _salesOrder.CustomField14 <> "" Then
                            .Parameters.AddWithValue("@CustomField14", _salesOrder.CustomField14)
                            _PartialSQLs &= ",CustomField14"
                            _PartialSQLv &= ",@CustomField14"
                        End If
                        If _salesOrder.CustomField15 <> "" Then
                            .Parameters.AddWithValue("@CustomField15", _salesOrder.CustomField15)
                            _PartialSQLs &= ",CustomField15"
                            _PartialSQLv &= ",@CustomField15"
                        End If
                        ' UserData joins the insert whenever it is non-empty, whatever
                        ' gSupportUserDataField holds. In this method that setting only decides
                        ' whether the existence check runs.
                        If _salesOrder.UserData <> "" Then
                            .Parameters.AddWithValue("@UserData", _salesOrder.UserData)
                            _PartialSQLs &= ",UserData"
                            _PartialSQLv &= ",@UserData"
                        End If
                        ' Worked example: with only TxnID, TxnDate and Memo set, the text becomes
                        ' "INSERT INTO salesorder ( TxnID,TxnDate,[Memo] ) VALUES (
                        ' @TxnID,@TxnDate,@FooMemo )". Columns whose values are empty are left
                        ' out, so the row gets the table's default or Null for them.
                        _SQLcmd &= _PartialSQLs.TrimStart(","c) & " ) VALUES ( " & _PartialSQLv.TrimStart(","c) & " )"
                        ' Only the first fragment present can lack its own comma, so each string
                        ' has at most one leading comma. Every branch appends to both strings, so
                        ' both lose that comma together.
                        .Connection = oConnAccess
                        .CommandType = CommandType.Text
                        .CommandText = _SQLcmd
                    End With
                    ' If the database rejects the row, ExecuteNonQuery throws and control goes to
                    ' the Catch, so the counter line below is skipped.
                    commandAccess.ExecuteNonQuery()
                    commandAccess.Dispose()
                    ' As with updates, this counter moves only when the insert returned without an
                    ' exception.
                    gRowsAdded += 1
                End If

            Catch oExcept As Exception
                ' The log holds the order's TxnID and the SQL text as built so far, with
                ' placeholders but no parameter values. NewError records the same message under
                ' TableNameQB. After both, the loop continues with the next order.
                If commandAccess IsNot Nothing Then commandAccess.Dispose()
                ' Example entry: "Error Populating Access db. TxnID:X1. UPDATE salesorder Set
                ' TimeCreated=@TimeCreated,LSData=@LSData WHERE TxnID=@TxnID" followed by the
                ' exception message. A TxnID of Nothing is concatenated as empty text.
                glog.LogEntry(gError, "Error Populating Access db. TxnID:" & _salesOrder.TxnID & ". " & _SQLcmd & " " & oExcept.Message, gMyName, False)
                ' NewError receives only the exception message, without the SQL text or TxnID that
                ' the log line above carries.
                NewError(TableNameQB, "Populating Access", oExcept.Message, "")
            End Try
        Next

        ' Child tables are written only after every order header has been tried, in three separate
        ' passes over the whole list: linked transactions, then lines, then line groups with their
        ' lines. The passes do not look at whether a header write failed, so the children of such
        ' an order are still written.
        If gSupportSubTablesPopulate = True Then
            'populate linkedTxnList table
            For Each _salesOrder In _salesOrderList
                ' An order whose linked transaction list is empty gets only the delete, in the
                ' Else branch below, so any rows already stored for it are removed.
                If _salesOrder.linkedTxnList.Count > 0 Then
                    ' This Try covers one order's whole link list. The first failing link stops
                    ' that order's remaining links, and the pass moves on to the next order.
                    Try
                        ' Cancel is checked again in each child pass, once per order, before that
                        ' order's delete. Child rows written for earlier orders stay.
                        If gCancel = True Then
                            ' Exit Sub here also skips the line and group passes, so none of those
                            ' run after a cancel seen in this pass.
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' first delete all the linkedTxnList owned by this salesorder.
                        DeleteChildRecordFromDB("linkedtxnret", _salesOrder.TxnID)

                        ' The delete above comes before any insert so that the list is written
                        ' fresh rather than added to rows from an earlier run. No transaction
                        ' wraps the delete and the inserts. If an insert throws, the Catch ends
                        ' this order's pass with the delete done and only the earlier rows
                        ' inserted.
                        RaiseEvent StatusEvent("Sending to database: LinkedTxn")
                        ' This progress counts within one order's list, so RecordEvent restarts at
                        ' 1 for each order and no longer tracks gRecordSent against gtotalRecord.
                        Dim recCtr As Long = 0
                        ' recTotal is read before the loop, and the list is not changed inside the
                        ' loop.
                        Dim recTotal As Long = _salesOrder.linkedTxnList.Count
                        For Each _linkedTxn In _salesOrder.linkedTxnList
                            recCtr += 1
                            RaiseEvent RecordEvent(recCtr, recTotal)
                            ' Both partial lists are reset for each link, so every INSERT names
                            ' only the columns that this link carries.
                            _PartialSQLs = ""
                            _PartialSQLv = ""
                            _SQLcmd = "INSERT INTO linkedtxnret ( "
                            commandAccess = New OleDbCommand
                            With commandAccess
                                .Parameters.Clear()
                                ' The same rules as the header insert apply: TxnID is the only
                                ' fragment without a leading comma and must stay first, and empty
                                ' values leave their columns out.
                                If _linkedTxn.TxnID <> "" Then
                                    .Parameters.AddWithValue("@TxnID", _linkedTxn.TxnID)
                                    _PartialSQLs &= "TxnID"
                                    _PartialSQLv &= "@TxnID"
                                End If
                                ' TxnType is stored as text, with no check against any set of
                                ' known values. The same holds for LinkType below.
                                If _linkedTxn.TxnType <> "" Then
                                    .Parameters.AddWithValue("@TxnType", _linkedTxn.TxnType)
                                    _PartialSQLs &= ",TxnType"
                                    _PartialSQLv &= ",@TxnType"
                                End If
                                If _linkedTxn.TxnDate <> "" Then
                                    ' A link's TxnDate parses with the current culture, as the
                                    ' header dates do.
                                    .Parameters.AddWithValue("@TxnDate", Convert.ToDateTime(_linkedTxn.TxnDate))
                                    _PartialSQLs &= ",TxnDate"
                                    _PartialSQLv &= ",@TxnDate"
                                End If
                                If _linkedTxn.RefNumber <> "" Then
                                    .Parameters.AddWithValue("@RefNumber", _linkedTxn.RefNumber)
                                    _PartialSQLs &= ",RefNumber"
                                    _PartialSQLv &= ",@RefNumber"
                                End If
                                If _linkedTxn.LinkType <> "" Then
                                    .Parameters.AddWithValue("@LinkType", _linkedTxn.LinkType)
                                    _PartialSQLs &= ",LinkType"
                                    _PartialSQLv &= ",@LinkType"
                                End If
                                If _linkedTxn.Amount <> "" Then
                                    ' Amount follows the invariant decimal rule, so "250.00" is
                                    ' bound as 250.00 on any machine.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_linkedTxn.Amount, Globalization.CultureInfo.InvariantCulture))
                                    _PartialSQLs &= ",Amount"
                                    _PartialSQLv &= ",@Amount"
                                End If
                                ' PARENT_IDKEY is written only when the object already carries
                                ' one; this method does not fill it from the order's TxnID.
                                If _linkedTxn.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", _linkedTxn.PARENT_IDKEY)
                                    _PartialSQLs &= ",PARENT_IDKEY"
                                    _PartialSQLv &= ",@PARENT_IDKEY"
                                End If
                                ' -1 marks a missing sequence number, and the column is then left
                                ' out of the insert. Any other value is sent as a string
                                ' parameter, so SeqNum 3 is passed as "3".
                                If _linkedTxn.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", _linkedTxn.SeqNum.ToString())
                                    _PartialSQLs &= ",SeqNum"
                                    _PartialSQLv &= ",@SeqNum"
                                End If
                                ' Worked example: with TxnID, TxnType and SeqNum 2 set, the text
                                ' becomes "INSERT INTO linkedtxnret ( TxnID,TxnType,SeqNum )
                                ' VALUES ( @TxnID,@TxnType,@SeqNum )", with "2" bound to the last
                                ' slot.
                                _SQLcmd &= _PartialSQLs.TrimStart(","c) & " ) VALUES ( " & _PartialSQLv.TrimStart(","c) & " )"
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = _SQLcmd
                            End With
                            ' No child pass changes gRowsAdded or gRowsUpdated, so those counters
                            ' reflect header rows only.
                            commandAccess.ExecuteNonQuery()
                            commandAccess.Dispose()
                        Next
                    Catch oExcept As Exception
                        ' The TxnID in this entry is the order's, while the SQL text is the child
                        ' statement that was being built when the error was raised.
                        If commandAccess IsNot Nothing Then commandAccess.Dispose()
                        ' This entry names the order but not which link failed, because recCtr is
                        ' not included in the message.
                        glog.LogEntry(gError, "Error Populating Access db. TxnID:" & _salesOrder.TxnID & ". " & _SQLcmd & " " & oExcept.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Access", oExcept.Message, "")
                    End Try
                Else
                    ' This delete sits outside the Try, so this pass's Catch does not log a
                    ' failure in it. The cancel check lives only in the non-empty branch, so while
                    ' gCancel is True, orders with empty lists still get this delete until an
                    ' order with links reaches the check.
                    DeleteChildRecordFromDB("linkedtxnret", _salesOrder.TxnID)
                End If
            Next
            'populate salesOrderLineRetList table
            For Each _salesOrder In _salesOrderList
                ' As with linked transactions, an order with no lines gets only the delete, so
                ' its stored lines are removed.
                If _salesOrder.salesOrderLineRetList.Count > 0 Then
                    ' This pass has the same structure as the link pass: one Try per order,
                    ' wrapped around the delete and every line insert.
                    Try
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' first delete all the salesOrderLineRetList owned by this salesorder.
                        DeleteChildRecordFromDB("salesorderlineret", _salesOrder.TxnID)

                        ' The delete runs before the inserts, outside any transaction. A line that
                        ' throws stops the remaining lines of this order, and the lines inserted
                        ' before it stay.
                        RaiseEvent StatusEvent("Sending to database: SalesOrderLineRet")
                        ' recCtr restarts at 0 for every order. For an order with four lines,
                        ' RecordEvent reports 1 of 4 up to 4 of 4.
                        Dim recCtr As Long = 0
                        Dim recTotal As Long = _salesOrder.salesOrderLineRetList.Count
                        ' The loop variable _salesOrderLineRet is used again in the group pass for
                        ' the lines inside each group.
                        For Each _salesOrderLineRet In _salesOrder.salesOrderLineRetList
                            recCtr += 1
                            RaiseEvent RecordEvent(recCtr, recTotal)
                            _PartialSQLs = ""
                            _PartialSQLv = ""
                            _SQLcmd = "INSERT INTO salesorderlineret ( "
                            commandAccess = New OleDbCommand
                            With commandAccess
                                .Parameters.Clear()
                                ' TxnLineID is the only fragment without a leading comma and must
                                ' stay first. The group-line insert further down builds the same
                                ' column list, and the two have to be changed together.
                                If _salesOrderLineRet.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", _salesOrderLineRet.TxnLineID)
                                    _PartialSQLs &= "TxnLineID"
                                    _PartialSQLv &= "@TxnLineID"
                                End If
                                If _salesOrderLineRet.ItemRef_ListID <> "" Then
                                    ' As in the header, the item reference ListID and FullName are
                                    ' tested apart, so a line may store one without the other.
                                    .Parameters.AddWithValue("@ItemRef_ListID", _salesOrderLineRet.ItemRef_ListID)
                                    _PartialSQLs &= ",ItemRef_ListID"
                                    _PartialSQLv &= ",@ItemRef_ListID"
                                End If
                                If _salesOrderLineRet.ItemRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemRef_FullName", _salesOrderLineRet.ItemRef_FullName)
                                    _PartialSQLs &= ",ItemRef_FullName"
                                    _PartialSQLv &= ",@ItemRef_FullName"
                                End If
                                If _salesOrderLineRet.Desc <> "" Then
                                    .Parameters.AddWithValue("@FooDesc", _salesOrderLineRet.Desc)
                                    ' Desc is in brackets because DESC is a SQL keyword; without
                                    ' brackets the column list fails to parse. The parameter name
                                    ' differs, which is harmless since binding is by position.
                                    _PartialSQLs &= ",[Desc]"
                                    _PartialSQLv &= ",@FooDesc"
                                End If
                                If _salesOrderLineRet.Quantity <> "" Then
                                    ' Quantity is a decimal, so a fractional amount such as "1.5"
                                    ' keeps its fraction.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(_salesOrderLineRet.Quantity, Globalization.CultureInfo.InvariantCulture))
                                    _PartialSQLs &= ",Quantity"
                                    _PartialSQLv &= ",@Quantity"
                                End If
                                ' UnitOfMeasure and the override set reference below are stored as
                                ' text, as received.
                                If _salesOrderLineRet.UnitOfMeasure <> "" Then
                                    .Parameters.AddWithValue("@UnitOfMeasure", _salesOrderLineRet.UnitOfMeasure)
                                    _PartialSQLs &= ",UnitOfMeasure"
                                    _PartialSQLv &= ",@UnitOfMeasure"
                                End If
                                If _salesOrderLineRet.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", _salesOrderLineRet.OverrideUOMSetRef_ListID)
                                    _PartialSQLs &= ",OverrideUOMSetRef_ListID"
                                    _PartialSQLv &= ",@OverrideUOMSetRef_ListID"
                                End If
                                If _salesOrderLineRet.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", _salesOrderLineRet.OverrideUOMSetRef_FullName)
                                    _PartialSQLs &= ",OverrideUOMSetRef_FullName"
                                    _PartialSQLv &= ",@OverrideUOMSetRef_FullName"
                                End If
                                If _salesOrderLineRet.Rate <> "" Then
                                    ' Rate and RatePercent are separate columns. Both are written
                                    ' when both are non-empty, and neither is derived from the
                                    ' other or from Amount.
                                    .Parameters.AddWithValue("@Rate", Convert.ToDecimal(_salesOrderLineRet.Rate, Globalization.CultureInfo.InvariantCulture))
                                    _PartialSQLs &= ",Rate"
                                    _PartialSQLv &= ",@Rate"
                                End If
                                If _salesOrderLineRet.RatePercent <> "" Then
                                    ' RatePercent is stored as given, with no scaling: "7.5" is
                                    ' stored as 7.5, not 0.075.
                                    .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(_salesOrderLineRet.RatePercent, Globalization.CultureInfo.InvariantCulture))
                                    _PartialSQLs &= ",RatePercent"
                                    _PartialSQLv &= ",@RatePercent"
                                End If
                                If _salesOrderLineRet.ClassRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_ListID", _salesOrderLineRet.ClassRef_ListID)
                                    _PartialSQLs &= ",ClassRef_ListID"
                                    _PartialSQLv &= ",@ClassRef_ListID"
                                End If
                                If _salesOrderLineRet.ClassRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ClassRef_FullName", _salesOrderLineRet.ClassRef_FullName)
                                    _PartialSQLs &= ",ClassRef_FullName"
                                    _PartialSQLv &= ",@ClassRef_FullName"
                                End If
                                If _salesOrderLineRet.Amount <> "" Then
                                    ' Amount is stored as received and is not recomputed from
                                    ' Quantity times Rate. A Quantity of 2 at a Rate of 10 stores
                                    ' whatever Amount came with the line, not 20 worked out here.
                                    .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_salesOrderLineRet.Amount, Globalization.CultureInfo.InvariantCulture))
                                    _PartialSQLs &= ",Amount"
                                    _PartialSQLv &= ",@Amount"
                                End If
                                If _salesOrderLineRet.InvSiteRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_ListID", _salesOrderLineRet.InvSiteRef_ListID)
                                    _PartialSQLs &= ",InvSiteRef_ListID"
                                    _PartialSQLv &= ",@InvSiteRef_ListID"
                                End If
                                If _salesOrderLineRet.InvSiteRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteRef_FullName", _salesOrderLineRet.InvSiteRef_FullName)
                                    _PartialSQLs &= ",InvSiteRef_FullName"
                                    _PartialSQLv &= ",@InvSiteRef_FullName"
                                End If
                                If _salesOrderLineRet.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_ListID", _salesOrderLineRet.InvSiteLocRef_ListID)
                                    _PartialSQLs &= ",InvSiteLocRef_ListID"
                                    _PartialSQLv &= ",@InvSiteLocRef_ListID"
                                End If
                                If _salesOrderLineRet.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@InvSiteLocRef_FullName", _salesOrderLineRet.InvSiteLocRef_FullName)
                                    _PartialSQLs &= ",InvSiteLocRef_FullName"
                                    _PartialSQLv &= ",@InvSiteLocRef_FullName"
                                End If
                                If _salesOrderLineRet.SerialNumber <> "" Then
                                    ' SerialNumber and LotNumber are stored as text, so their
                                    ' format is kept exactly as received.
                                    .Parameters.AddWithValue("@SerialNumber", _salesOrderLineRet.SerialNumber)
                                    _PartialSQLs &= ",SerialNumber"
                                    _PartialSQLv &= ",@SerialNumber"
                                End If
                                If _salesOrderLineRet.LotNumber <> "" Then
                                    .Parameters.AddWithValue("@LotNumber", _salesOrderLineRet.LotNumber)
                                    _PartialSQLs &= ",LotNumber"
                                    _PartialSQLv &= ",@LotNumber"
                                End If
                                If _salesOrderLineRet.SalesTaxCodeRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", _salesOrderLineRet.SalesTaxCodeRef_ListID)
                                    _PartialSQLs &= ",SalesTaxCodeRef_ListID"
                                    _PartialSQLv &= ",@SalesTaxCodeRef_ListID"
                                End If
                                If _salesOrderLineRet.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", _salesOrderLineRet.SalesTaxCodeRef_FullName)
                                    _PartialSQLs &= ",SalesTaxCodeRef_FullName"
                                    _PartialSQLv &= ",@SalesTaxCodeRef_FullName"
                                End If
                                If _salesOrderLineRet.Invoiced <> "" Then
                                    ' Invoiced goes through Convert.ToDecimal like the other
                                    ' amounts, so the invariant-culture rule for decimal separators
                                    ' applies here too.
                                    .Parameters.AddWithValue("@Invoiced", Convert.ToDecimal(_salesOrderLineRet.Invoiced, Globalization.CultureInfo.InvariantCulture))
                                    _PartialSQLs &= ",Invoiced"
                                    _PartialSQLv &= ",@Invoiced"
                                End If
                                If _salesOrderLineRet.IsManuallyClosed <> "" Then
                                    ' The same "True"/"False" rule as the header flags applies;
                                    ' any other text throws, and the rest of this order's lines
                                    ' are skipped.
                                    .Parameters.AddWithValue("@IsManuallyClosed", Convert.ToBoolean(_salesOrderLineRet.IsManuallyClosed))
                                    _PartialSQLs &= ",IsManuallyClosed"
                                    _PartialSQLv &= ",@IsManuallyClosed"
                                End If
                                ' Other1 and Other2 are plain text columns of the line row.
                                If _salesOrderLineRet.Other1 <> "" Then
                                    .Parameters.AddWithValue("@Other1", _salesOrderLineRet.Other1)
                                    _PartialSQLs &= ",Other1"
                                    _PartialSQLv &= ",@Other1"
                                End If
                                If _salesOrderLineRet.Other2 <> "" Then
                                    .Parameters.AddWithValue("@Other2", _salesOrderLineRet.Other2)
                                    _PartialSQLs &= ",Other2"
                                    _PartialSQLv &= ",@Other2"
                                End If
                                ' The line's custom fields have the same names as the header's,
                                ' but they go into salesorderlineret columns and never touch the
                                ' salesorder row.
                                If _salesOrderLineRet.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", _salesOrderLineRet.CustomField1)
                                    _PartialSQLs &= ",CustomField1"
                                    _PartialSQLv &= ",@CustomField1"
                                End If
                                If _salesOrderLineRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", _salesOrderLineRet.CustomField2)
                                    _PartialSQLs &= ",CustomField2"
                                    _PartialSQLv &= ",@CustomField2"
                                End If
                                If _salesOrderLineRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", _salesOrderLineRet.CustomField3)
                                    _PartialSQLs &= ",CustomField3"
                                    _PartialSQLv &= ",@CustomField3"
                                End If
                                If _salesOrderLineRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", _salesOrderLineRet.CustomField4)
                                    _PartialSQLs &= ",CustomField4"
                                    _PartialSQLv &= ",@CustomField4"
                                End If
                                If _salesOrderLineRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", _salesOrderLineRet.CustomField5)
                                    _PartialSQLs &= ",CustomField5"
                                    _PartialSQLv &= ",@CustomField5"
                                End If
                                If _salesOrderLineRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", _salesOrderLineRet.CustomField6)
                                    _PartialSQLs &= ",CustomField6"
                                    _PartialSQLv &= ",@CustomField6"
                                End If
                                If _salesOrderLineRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", _salesOrderLineRet.CustomField7)
                                    _PartialSQLs &= ",CustomField7"
                                    _PartialSQLv &= ",@CustomField7"
                                End If
                                If _salesOrderLineRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", _salesOrderLineRet.CustomField8)
                                    _PartialSQLs &= ",CustomField8"
                                    _PartialSQLv &= ",@CustomField8"
                                End If
                                If _salesOrderLineRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", _salesOrderLineRet.CustomField9)
                                    _PartialSQLs &= ",CustomField9"
                                    _PartialSQLv &= ",@CustomField9"
                                End If
                                If _salesOrderLineRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", _salesOrderLineRet.CustomField10)
                                    _PartialSQLs &= ",CustomField10"
                                    _PartialSQLv &= ",@CustomField10"
                                End If
                                If _salesOrderLineRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", _salesOrderLineRet.CustomField11)
                                    _PartialSQLs &= ",CustomField11"
                                    _PartialSQLv &= ",@CustomField11"
                                End If
                                If _salesOrderLineRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", _salesOrderLineRet.CustomField12)
                                    _PartialSQLs &= ",CustomField12"
                                    _PartialSQLv &= ",@CustomField12"
                                End If
                                If _salesOrderLineRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", _salesOrderLineRet.CustomField13)
                                    _PartialSQLs &= ",CustomField13"
                                    _PartialSQLv &= ",@CustomField13"
                                End If
                                If _salesOrderLineRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", _salesOrderLineRet.CustomField14)
                                    _PartialSQLs &= ",CustomField14"
                                    _PartialSQLv &= ",@CustomField14"
                                End If
                                If _salesOrderLineRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", _salesOrderLineRet.CustomField15)
                                    _PartialSQLs &= ",CustomField15"
                                    _PartialSQLv &= ",@CustomField15"
                                End If
                                ' PARENT_IDKEY is taken from the line object as it stands. This
                                ' pass does not fill it from the order's TxnID, so a line without
                                ' one is inserted with that column left out.
                                If _salesOrderLineRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", _salesOrderLineRet.PARENT_IDKEY)
                                    _PartialSQLs &= ",PARENT_IDKEY"
                                    _PartialSQLv &= ",@PARENT_IDKEY"
                                End If
                                ' GroupPARENT_IDKEY is taken as the object holds it; this pass
                                ' does not set it.
                                If _salesOrderLineRet.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", _salesOrderLineRet.GroupPARENT_IDKEY)
                                    _PartialSQLs &= ",GroupPARENT_IDKEY"
                                    _PartialSQLv &= ",@GroupPARENT_IDKEY"
                                End If
                                ' -1 leaves SeqNum out; any other value is sent as its string
                                ' form.
                                If _salesOrderLineRet.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", _salesOrderLineRet.SeqNum.ToString())
                                    _PartialSQLs &= ",SeqNum"
                                    _PartialSQLv &= ",@SeqNum"
                                End If
                                ' Worked example: with TxnLineID, ItemRef_ListID and Quantity "2"
                                ' set, the text becomes "INSERT INTO salesorderlineret (
                                ' TxnLineID,ItemRef_ListID,Quantity ) VALUES (
                                ' @TxnLineID,@ItemRef_ListID,@Quantity )", with Quantity bound as
                                ' the decimal 2.
                                _SQLcmd &= _PartialSQLs.TrimStart(","c) & " ) VALUES ( " & _PartialSQLv.TrimStart(","c) & " )"
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = _SQLcmd
                            End With
                            ' A line insert that the database rejects throws here and ends this
                            ' order's line pass. The lines inserted before it remain.
                            commandAccess.ExecuteNonQuery()
                            commandAccess.Dispose()
                        Next
                    Catch oExcept As Exception
                        ' This logs the order's TxnID with the text of the line statement that
                        ' failed.
                        If commandAccess IsNot Nothing Then commandAccess.Dispose()
                        ' As in the link pass, the entry identifies the order but not the line.
                        glog.LogEntry(gError, "Error Populating Access db. TxnID:" & _salesOrder.TxnID & ". " & _SQLcmd & " " & oExcept.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Access", oExcept.Message, "")
                    End Try
                Else
                    ' As in the link pass, this delete is outside the Try. It is reached even
                    ' while gCancel is True, until an order that has lines reaches the cancel
                    ' check.
                    DeleteChildRecordFromDB("salesorderlineret", _salesOrder.TxnID)
                End If
            Next
            'populate salesOrderLineGroupRetList table
            For Each _salesOrder In _salesOrderList
                ' Orders without groups get only the group-row delete, in the Else branch; the
                ' lines stored under their old groups are not deleted. This pass runs after the
                ' ungrouped line pass for every order, and its group lines go into the same
                ' salesorderlineret table.
                If _salesOrder.salesOrderLineGroupRetList.Count > 0 Then
                    ' One Try covers every group of the order together with each group's lines.
                    Try
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If

                        ' first delete all the salesOrderLineGroupRetList owned by this salesorder.
                        DeleteChildRecordFromDB("salesorderlinegroupret", _salesOrder.TxnID)

                        RaiseEvent StatusEvent("Sending to database: SalesOrderLineGroupRet")
                        Dim recCtr As Long = 0
                        Dim recTotal As Long = _salesOrder.salesOrderLineGroupRetList.Count
                        ' Each group row is inserted before its own lines, and both sit in the
                        ' same Try. A failure in any group or group line stops the remaining
                        ' groups of this order, and whatever was already deleted or inserted
                        ' stays.
                        For Each _salesOrderLineGroupRet In _salesOrder.salesOrderLineGroupRetList
                            ' recCtr goes up before the group insert, so a group that fails still
                            ' shows as reached in the progress.
                            recCtr += 1
                            RaiseEvent RecordEvent(recCtr, recTotal)
                            _PartialSQLs = ""
                            _PartialSQLv = ""
                            _SQLcmd = "INSERT INTO salesorderlinegroupret ( "
                            commandAccess = New OleDbCommand
                            With commandAccess
                                .Parameters.Clear()
                                ' TxnLineID is the only fragment without a leading comma and must
                                ' stay first. The group's TxnLineID is also the key for the delete
                                ' of its lines below.
                                If _salesOrderLineGroupRet.TxnLineID <> "" Then
                                    .Parameters.AddWithValue("@TxnLineID", _salesOrderLineGroupRet.TxnLineID)
                                    _PartialSQLs &= "TxnLineID"
                                    _PartialSQLv &= "@TxnLineID"
                                End If
                                ' ItemGroupRef ListID and FullName are tested separately, like the
                                ' other references.
                                If _salesOrderLineGroupRet.ItemGroupRef_ListID <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_ListID", _salesOrderLineGroupRet.ItemGroupRef_ListID)
                                    _PartialSQLs &= ",ItemGroupRef_ListID"
                                    _PartialSQLv &= ",@ItemGroupRef_ListID"
                                End If
                                If _salesOrderLineGroupRet.ItemGroupRef_FullName <> "" Then
                                    .Parameters.AddWithValue("@ItemGroupRef_FullName", _salesOrderLineGroupRet.ItemGroupRef_FullName)
                                    _PartialSQLs &= ",ItemGroupRef_FullName"
                                    _PartialSQLv &= ",@ItemGroupRef_FullName"
                                End If
                                If _salesOrderLineGroupRet.Desc <> "" Then
                                    .Parameters.AddWithValue("@FooDesc", _salesOrderLineGroupRet.Desc)
                                    _PartialSQLs &= ",[Desc]"
                                    _PartialSQLv &= ",@FooDesc"
                                End If
                                If _salesOrderLineGroupRet.Quantity <> "" Then
                                    ' Group Quantity uses the invariant culture, like the line
                                    ' quantities.
                                    .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(_salesOrderLineGroupRet.Quantity, Globalization.CultureInfo.InvariantCulture))
                                    _PartialSQLs &= ",Quantity"
                                    _PartialSQLv &= ",@Quantity"
                                End If
                                If _salesOrderLineGroupRet.IsPrintItemsInGroup <> "" Then
                                    ' The "True"/"False" rule applies; other text throws and ends
                                    ' this order's group pass.
                                    .Parameters.AddWithValue("@IsPrintItemsInGroup", Convert.ToBoolean(_salesOrderLineGroupRet.IsPrintItemsInGroup))
                                    _PartialSQLs &= ",IsPrintItemsInGroup"
                                    _PartialSQLv &= ",@IsPrintItemsInGroup"
                                End If
                                If _salesOrderLineGroupRet.TotalAmount <> "" Then
                                    ' The group total is stored as received; it is not summed from
                                    ' the group's lines here.
                                    .Parameters.AddWithValue("@TotalAmount", Convert.ToDecimal(_salesOrderLineGroupRet.TotalAmount, Globalization.CultureInfo.InvariantCulture))
                                    _PartialSQLs &= ",TotalAmount"
                                    _PartialSQLv &= ",@TotalAmount"
                                End If
                                ' The group's custom fields go into salesorderlinegroupret and are
                                ' not copied to the group's lines.
                                If _salesOrderLineGroupRet.CustomField1 <> "" Then
                                    .Parameters.AddWithValue("@CustomField1", _salesOrderLineGroupRet.CustomField1)
                                    _PartialSQLs &= ",CustomField1"
                                    _PartialSQLv &= ",@CustomField1"
                                End If
                                If _salesOrderLineGroupRet.CustomField2 <> "" Then
                                    .Parameters.AddWithValue("@CustomField2", _salesOrderLineGroupRet.CustomField2)
                                    _PartialSQLs &= ",CustomField2"
                                    _PartialSQLv &= ",@CustomField2"
                                End If
                                If _salesOrderLineGroupRet.CustomField3 <> "" Then
                                    .Parameters.AddWithValue("@CustomField3", _salesOrderLineGroupRet.CustomField3)
                                    _PartialSQLs &= ",CustomField3"
                                    _PartialSQLv &= ",@CustomField3"
                                End If
                                If _salesOrderLineGroupRet.CustomField4 <> "" Then
                                    .Parameters.AddWithValue("@CustomField4", _salesOrderLineGroupRet.CustomField4)
                                    _PartialSQLs &= ",CustomField4"
                                    _PartialSQLv &= ",@CustomField4"
                                End If
                                If _salesOrderLineGroupRet.CustomField5 <> "" Then
                                    .Parameters.AddWithValue("@CustomField5", _salesOrderLineGroupRet.CustomField5)
                                    _PartialSQLs &= ",CustomField5"
                                    _PartialSQLv &= ",@CustomField5"
                                End If
                                If _salesOrderLineGroupRet.CustomField6 <> "" Then
                                    .Parameters.AddWithValue("@CustomField6", _salesOrderLineGroupRet.CustomField6)
                                    _PartialSQLs &= ",CustomField6"
                                    _PartialSQLv &= ",@CustomField6"
                                End If
                                If _salesOrderLineGroupRet.CustomField7 <> "" Then
                                    .Parameters.AddWithValue("@CustomField7", _salesOrderLineGroupRet.CustomField7)
                                    _PartialSQLs &= ",CustomField7"
                                    _PartialSQLv &= ",@CustomField7"
                                End If
                                If _salesOrderLineGroupRet.CustomField8 <> "" Then
                                    .Parameters.AddWithValue("@CustomField8", _salesOrderLineGroupRet.CustomField8)
                                    _PartialSQLs &= ",CustomField8"
                                    _PartialSQLv &= ",@CustomField8"
                                End If
                                If _salesOrderLineGroupRet.CustomField9 <> "" Then
                                    .Parameters.AddWithValue("@CustomField9", _salesOrderLineGroupRet.CustomField9)
                                    _PartialSQLs &= ",CustomField9"
                                    _PartialSQLv &= ",@CustomField9"
                                End If
                                If _salesOrderLineGroupRet.CustomField10 <> "" Then
                                    .Parameters.AddWithValue("@CustomField10", _salesOrderLineGroupRet.CustomField10)
                                    _PartialSQLs &= ",CustomField10"
                                    _PartialSQLv &= ",@CustomField10"
                                End If
                                If _salesOrderLineGroupRet.CustomField11 <> "" Then
                                    .Parameters.AddWithValue("@CustomField11", _salesOrderLineGroupRet.CustomField11)
                                    _PartialSQLs &= ",CustomField11"
                                    _PartialSQLv &= ",@CustomField11"
                                End If
                                If _salesOrderLineGroupRet.CustomField12 <> "" Then
                                    .Parameters.AddWithValue("@CustomField12", _salesOrderLineGroupRet.CustomField12)
                                    _PartialSQLs &= ",CustomField12"
                                    _PartialSQLv &= ",@CustomField12"
                                End If
                                If _salesOrderLineGroupRet.CustomField13 <> "" Then
                                    .Parameters.AddWithValue("@CustomField13", _salesOrderLineGroupRet.CustomField13)
                                    _PartialSQLs &= ",CustomField13"
                                    _PartialSQLv &= ",@CustomField13"
                                End If
                                If _salesOrderLineGroupRet.CustomField14 <> "" Then
                                    .Parameters.AddWithValue("@CustomField14", _salesOrderLineGroupRet.CustomField14)
                                    _PartialSQLs &= ",CustomField14"
                                    _PartialSQLv &= ",@CustomField14"
                                End If
                                If _salesOrderLineGroupRet.CustomField15 <> "" Then
                                    .Parameters.AddWithValue("@CustomField15", _salesOrderLineGroupRet.CustomField15)
                                    _PartialSQLs &= ",CustomField15"
                                    _PartialSQLv &= ",@CustomField15"
                                End If
                                If _salesOrderLineGroupRet.PARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@PARENT_IDKEY", _salesOrderLineGroupRet.PARENT_IDKEY)
                                    _PartialSQLs &= ",PARENT_IDKEY"
                                    _PartialSQLv &= ",@PARENT_IDKEY"
                                End If
                                ' The group row carries its own GroupPARENT_IDKEY as the object
                                ' holds it, apart from the value its lines may carry.
                                If _salesOrderLineGroupRet.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.AddWithValue("@GroupPARENT_IDKEY", _salesOrderLineGroupRet.GroupPARENT_IDKEY)
                                    _PartialSQLs &= ",GroupPARENT_IDKEY"
                                    _PartialSQLv &= ",@GroupPARENT_IDKEY"
                                End If
                                If _salesOrderLineGroupRet.SeqNum <> -1 Then
                                    .Parameters.AddWithValue("@SeqNum", _salesOrderLineGroupRet.SeqNum.ToString())
                                    _PartialSQLs &= ",SeqNum"
                                    _PartialSQLv &= ",@SeqNum"
                                End If
                                ' Worked example: with TxnLineID, ItemGroupRef_ListID and
                                ' IsPrintItemsInGroup "true" set, the text becomes "INSERT INTO
                                ' salesorderlinegroupret (
                                ' TxnLineID,ItemGroupRef_ListID,IsPrintItemsInGroup ) VALUES (
                                ' @TxnLineID,@ItemGroupRef_ListID,@IsPrintItemsInGroup )", with
                                ' the Boolean True in the last slot.
                                _SQLcmd &= _PartialSQLs.TrimStart(","c) & " ) VALUES ( " & _PartialSQLv.TrimStart(","c) & " )"
                                .Connection = oConnAccess
                                .CommandType = CommandType.Text
                                .CommandText = _SQLcmd
                            End With
                            ' The group row is written before its lines are replaced. If this
                            ' insert throws, the group's stored lines are not deleted, because
                            ' their delete comes after it.
                            commandAccess.ExecuteNonQuery()
                            commandAccess.Dispose()

                            ' Populate the group's lines as salesorderlineret
                            DeleteChildRecordFromDB("salesorderlineret", _salesOrderLineGroupRet.TxnLineID)
                            ' The delete above is keyed by the group's TxnLineID, not the order's
                            ' TxnID. It runs even when the group has no lines, in which case
                            ' nothing is inserted. This inner loop raises no RecordEvent and
                            ' checks no cancel, so progress counts groups only.
                            For Each _salesOrderLineRet In _salesOrderLineGroupRet.salesOrderLineRetList
                                ' Each group line resets the shared partial lists, as the
                                ' ungrouped line pass does.
                                _PartialSQLs = ""
                                _PartialSQLv = ""
                                _SQLcmd = "INSERT INTO salesorderlineret ( "
                                ' A new command is made for each line. The group's command was
                                ' already disposed above, so the variable now holds only this
                                ' line's command.
                                commandAccess = New OleDbCommand
                                With commandAccess
                                    .Parameters.Clear()
                                    ' The column list matches the ungrouped line insert, with
                                    ' TxnLineID first and the only fragment without a leading
                                    ' comma. Empty values and a SeqNum of -1 leave their columns
                                    ' out.
                                    If _salesOrderLineRet.TxnLineID <> "" Then
                                        .Parameters.AddWithValue("@TxnLineID", _salesOrderLineRet.TxnLineID)
                                        _PartialSQLs &= "TxnLineID"
                                        _PartialSQLv &= "@TxnLineID"
                                    End If
                                    If _salesOrderLineRet.ItemRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_ListID", _salesOrderLineRet.ItemRef_ListID)
                                        _PartialSQLs &= ",ItemRef_ListID"
                                        _PartialSQLv &= ",@ItemRef_ListID"
                                    End If
                                    If _salesOrderLineRet.ItemRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ItemRef_FullName", _salesOrderLineRet.ItemRef_FullName)
                                        _PartialSQLs &= ",ItemRef_FullName"
                                        _PartialSQLv &= ",@ItemRef_FullName"
                                    End If
                                    If _salesOrderLineRet.Desc <> "" Then
                                        .Parameters.AddWithValue("@FooDesc", _salesOrderLineRet.Desc)
                                        _PartialSQLs &= ",[Desc]"
                                        _PartialSQLv &= ",@FooDesc"
                                    End If
                                    If _salesOrderLineRet.Quantity <> "" Then
                                        .Parameters.AddWithValue("@Quantity", Convert.ToDecimal(_salesOrderLineRet.Quantity, Globalization.CultureInfo.InvariantCulture))
                                        _PartialSQLs &= ",Quantity"
                                        _PartialSQLv &= ",@Quantity"
                                    End If
                                    If _salesOrderLineRet.UnitOfMeasure <> "" Then
                                        .Parameters.AddWithValue("@UnitOfMeasure", _salesOrderLineRet.UnitOfMeasure)
                                        _PartialSQLs &= ",UnitOfMeasure"
                                        _PartialSQLv &= ",@UnitOfMeasure"
                                    End If
                                    If _salesOrderLineRet.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_ListID", _salesOrderLineRet.OverrideUOMSetRef_ListID)
                                        _PartialSQLs &= ",OverrideUOMSetRef_ListID"
                                        _PartialSQLv &= ",@OverrideUOMSetRef_ListID"
                                    End If
                                    If _salesOrderLineRet.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@OverrideUOMSetRef_FullName", _salesOrderLineRet.OverrideUOMSetRef_FullName)
                                        _PartialSQLs &= ",OverrideUOMSetRef_FullName"
                                        _PartialSQLv &= ",@OverrideUOMSetRef_FullName"
                                    End If
                                    If _salesOrderLineRet.Rate <> "" Then
                                        .Parameters.AddWithValue("@Rate", Convert.ToDecimal(_salesOrderLineRet.Rate, Globalization.CultureInfo.InvariantCulture))
                                        _PartialSQLs &= ",Rate"
                                        _PartialSQLv &= ",@Rate"
                                    End If
                                    If _salesOrderLineRet.RatePercent <> "" Then
                                        .Parameters.AddWithValue("@RatePercent", Convert.ToDecimal(_salesOrderLineRet.RatePercent, Globalization.CultureInfo.InvariantCulture))
                                        _PartialSQLs &= ",RatePercent"
                                        _PartialSQLv &= ",@RatePercent"
                                    End If
                                    If _salesOrderLineRet.ClassRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_ListID", _salesOrderLineRet.ClassRef_ListID)
                                        _PartialSQLs &= ",ClassRef_ListID"
                                        _PartialSQLv &= ",@ClassRef_ListID"
                                    End If
                                    If _salesOrderLineRet.ClassRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@ClassRef_FullName", _salesOrderLineRet.ClassRef_FullName)
                                        _PartialSQLs &= ",ClassRef_FullName"
                                        _PartialSQLv &= ",@ClassRef_FullName"
                                    End If
                                    If _salesOrderLineRet.Amount <> "" Then
                                        .Parameters.AddWithValue("@Amount", Convert.ToDecimal(_salesOrderLineRet.Amount, Globalization.CultureInfo.InvariantCulture))
                                        _PartialSQLs &= ",Amount"
                                        _PartialSQLv &= ",@Amount"
                                    End If
                                    If _salesOrderLineRet.InvSiteRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_ListID", _salesOrderLineRet.InvSiteRef_ListID)
                                        _PartialSQLs &= ",InvSiteRef_ListID"
                                        _PartialSQLv &= ",@InvSiteRef_ListID"
                                    End If
                                    If _salesOrderLineRet.InvSiteRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteRef_FullName", _salesOrderLineRet.InvSiteRef_FullName)
                                        _PartialSQLs &= ",InvSiteRef_FullName"
                                        _PartialSQLv &= ",@InvSiteRef_FullName"
                                    End If
                                    If _salesOrderLineRet.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_ListID", _salesOrderLineRet.InvSiteLocRef_ListID)
                                        _PartialSQLs &= ",InvSiteLocRef_ListID"
                                        _PartialSQLv &= ",@InvSiteLocRef_ListID"
                                    End If
                                    If _salesOrderLineRet.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@InvSiteLocRef_FullName", _salesOrderLineRet.InvSiteLocRef_FullName)
                                        _PartialSQLs &= ",InvSiteLocRef_FullName"
                                        _PartialSQLv &= ",@InvSiteLocRef_FullName"
                                    End If
                                    If _salesOrderLineRet.SerialNumber <> "" Then
                                        .Parameters.AddWithValue("@SerialNumber", _salesOrderLineRet.SerialNumber)
                                        _PartialSQLs &= ",SerialNumber"
                                        _PartialSQLv &= ",@SerialNumber"
                                    End If
                                    If _salesOrderLineRet.LotNumber <> "" Then
                                        .Parameters.AddWithValue("@LotNumber", _salesOrderLineRet.LotNumber)
                                        _PartialSQLs &= ",LotNumber"
                                        _PartialSQLv &= ",@LotNumber"
                                    End If
                                    If _salesOrderLineRet.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_ListID", _salesOrderLineRet.SalesTaxCodeRef_ListID)
                                        _PartialSQLs &= ",SalesTaxCodeRef_ListID"
                                        _PartialSQLv &= ",@SalesTaxCodeRef_ListID"
                                    End If
                                    If _salesOrderLineRet.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.AddWithValue("@SalesTaxCodeRef_FullName", _salesOrderLineRet.SalesTaxCodeRef_FullName)
                                        _PartialSQLs &= ",SalesTaxCodeRef_FullName"
                                        _PartialSQLv &= ",@SalesTaxCodeRef_FullName"
                                    End If
                                    If _salesOrderLineRet.Invoiced <> "" Then
                                        .Parameters.AddWithValue("@Invoiced", Convert.ToDecimal(_salesOrderLineRet.Invoiced, Globalization.CultureInfo.InvariantCulture))
                                        _PartialSQLs &= ",Invoiced"
                                        _PartialSQLv &= ",@Invoiced"
                                    End If
                                    If _salesOrderLineRet.IsManuallyClosed <> "" Then
                                        .Parameters.AddWithValue("@IsManuallyClosed", Convert.ToBoolean(_salesOrderLineRet.IsManuallyClosed))
                                        _PartialSQLs &= ",IsManuallyClosed"
                                        _PartialSQLv &= ",@IsManuallyClosed"
                                    End If
                                    If _salesOrderLineRet.Other1 <> "" Then
                                        .Parameters.AddWithValue("@Other1", _salesOrderLineRet.Other1)
                                        _PartialSQLs &= ",Other1"
                                        _PartialSQLv &= ",@Other1"
                                    End If
                                    If _salesOrderLineRet.Other2 <> "" Then
                                        .Parameters.AddWithValue("@Other2", _salesOrderLineRet.Other2)
                                        _PartialSQLs &= ",Other2"
                                        _PartialSQLv &= ",@Other2"
                                    End If
                                    If _salesOrderLineRet.CustomField1 <> "" Then
                                        .Parameters.AddWithValue("@CustomField1", _salesOrderLineRet.CustomField1)
                                        _PartialSQLs &= ",CustomField1"
                                        _PartialSQLv &= ",@CustomField1"
                                    End If
                                    If _salesOrderLineRet.CustomField2 <> "" Then
                                        .Parameters.AddWithValue("@CustomField2", _salesOrderLineRet.CustomField2)
                                        _PartialSQLs &= ",CustomField2"
                                        _PartialSQLv &= ",@CustomField2"
                                    End If
                                    If _salesOrderLineRet.CustomField3 <> "" Then
                                        .Parameters.AddWithValue("@CustomField3", _salesOrderLineRet.CustomField3)
                                        _PartialSQLs &= ",CustomField3"
                                        _PartialSQLv &= ",@CustomField3"
                                    End If
                                    If _salesOrderLineRet.CustomField4 <> "" Then
                                        .Parameters.AddWithValue("@CustomField4", _salesOrderLineRet.CustomField4)
                                        _PartialSQLs &= ",CustomField4"
                                        _PartialSQLv &= ",@CustomField4"
                                    End If
                                    If _salesOrderLineRet.CustomField5 <> "" Then
                                        .Parameters.AddWithValue("@CustomField5", _salesOrderLineRet.CustomField5)
                                        _PartialSQLs &= ",CustomField5"
                                        _PartialSQLv &= ",@CustomField5"
                                    End If
                                    If _salesOrderLineRet.CustomField6 <> "" Then
                                        .Parameters.AddWithValue("@CustomField6", _salesOrderLineRet.CustomField6)
                                        _PartialSQLs &= ",CustomField6"
                                        _PartialSQLv &= ",@CustomField6"
                                    End If
                                    If _salesOrderLineRet.CustomField7 <> "" Then
                                        .Parameters.AddWithValue("@CustomField7", _salesOrderLineRet.CustomField7)
                                        _PartialSQLs &= ",CustomField7"
                                        _PartialSQLv &= ",@CustomField7"
                                    End If
                                    If _salesOrderLineRet.CustomField8 <> "" Then
                                        .Parameters.AddWithValue("@CustomField8", _salesOrderLineRet.CustomField8)
                                        _PartialSQLs &= ",CustomField8"
                                        _PartialSQLv &= ",@CustomField8"
                                    End If
                                    If _salesOrderLineRet.CustomField9 <> "" Then
                                        .Parameters.AddWithValue("@CustomField9", _salesOrderLineRet.CustomField9)
                                        _PartialSQLs &= ",CustomField9"
                                        _PartialSQLv &= ",@CustomField9"
                                    End If
                                    If _salesOrderLineRet.CustomField10 <> "" Then
                                        .Parameters.AddWithValue("@CustomField10", _salesOrderLineRet.CustomField10)
                                        _PartialSQLs &= ",CustomField10"
                                        _PartialSQLv &= ",@CustomField10"
                                    End If
                                    If _salesOrderLineRet.CustomField11 <> "" Then
                                        .Parameters.AddWithValue("@CustomField11", _salesOrderLineRet.CustomField11)
                                        _PartialSQLs &= ",CustomField11"
                                        _PartialSQLv &= ",@CustomField11"
                                    End If
                                    If _salesOrderLineRet.CustomField12 <> "" Then
                                        .Parameters.AddWithValue("@CustomField12", _salesOrderLineRet.CustomField12)
                                        _PartialSQLs &= ",CustomField12"
                                        _PartialSQLv &= ",@CustomField12"
                                    End If
                                    If _salesOrderLineRet.CustomField13 <> "" Then
                                        .Parameters.AddWithValue("@CustomField13", _salesOrderLineRet.CustomField13)
                                        _PartialSQLs &= ",CustomField13"
                                        _PartialSQLv &= ",@CustomField13"
                                    End If
                                    If _salesOrderLineRet.CustomField14 <> "" Then
                                        .Parameters.AddWithValue("@CustomField14", _salesOrderLineRet.CustomField14)
                                        _PartialSQLs &= ",CustomField14"
                                        _PartialSQLv &= ",@CustomField14"
                                    End If
                                    If _salesOrderLineRet.CustomField15 <> "" Then
                                        .Parameters.AddWithValue("@CustomField15", _salesOrderLineRet.CustomField15)
                                        _PartialSQLs &= ",CustomField15"
                                        _PartialSQLv &= ",@CustomField15"
                                    End If
                                    If _salesOrderLineRet.PARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@PARENT_IDKEY", _salesOrderLineRet.PARENT_IDKEY)
                                        _PartialSQLs &= ",PARENT_IDKEY"
                                        _PartialSQLv &= ",@PARENT_IDKEY"
                                    End If
                                    ' GroupPARENT_IDKEY is written as the line object holds it; it
                                    ' is not copied from the group being written here.
                                    If _salesOrderLineRet.GroupPARENT_IDKEY <> "" Then
                                        .Parameters.AddWithValue("@GroupPARENT_IDKEY", _salesOrderLineRet.GroupPARENT_IDKEY)
                                        _PartialSQLs &= ",GroupPARENT_IDKEY"
                                        _PartialSQLv &= ",@GroupPARENT_IDKEY"
                                    End If
                                    If _salesOrderLineRet.SeqNum <> -1 Then
                                        .Parameters.AddWithValue("@SeqNum", _salesOrderLineRet.SeqNum.ToString())
                                        _PartialSQLs &= ",SeqNum"
                                        _PartialSQLv &= ",@SeqNum"
                                    End If
                                    ' This is the same shape as the ungrouped line insert. A line
                                    ' with only TxnLineID and Desc set gives "INSERT INTO
                                    ' salesorderlineret ( TxnLineID,[Desc] ) VALUES (
                                    ' @TxnLineID,@FooDesc )".
                                    _SQLcmd &= _PartialSQLs.TrimStart(","c) & " ) VALUES ( " & _PartialSQLv.TrimStart(","c) & " )"
                                    .Connection = oConnAccess
                                    .CommandType = CommandType.Text
                                    .CommandText = _SQLcmd
                                End With
                                ' Group lines change no counter and raise no progress event. Their
                                ' success or failure shows only through the log.
                                commandAccess.ExecuteNonQuery()
                                commandAccess.Dispose()
                            Next

                        Next
                    Catch oExcept As Exception
                        ' _SQLcmd is shared by the group and its lines, so the logged text is
                        ' whichever statement was built last. That may be a group line rather than
                        ' the group itself.
                        If commandAccess IsNot Nothing Then commandAccess.Dispose()
                        ' The logged TxnID is the order's. Neither the group's key nor the line's
                        ' key appears in the entry.
                        glog.LogEntry(gError, "Error Populating Access db. TxnID:" & _salesOrder.TxnID & ". " & _SQLcmd & " " & oExcept.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Access", oExcept.Message, "")
                    End Try
                Else
                    ' This delete is outside the Try and, as in the other passes, runs whatever
                    ' gCancel holds.
                    DeleteChildRecordFromDB("salesorderlinegroupret", _salesOrder.TxnID)
                End If
            Next

        End If 'gSupportSubTablesPopulate

    End Sub
#End Region

End Class
