Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic
Imports DataAccessTable
Imports DBFiledataAccessLayer
Imports System.Data.Odbc
Imports QBFC13Lib
Imports System.Windows.Forms
Imports Enumerations
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client

Partial Public Class SalesOrders
    ''' <summary>
    ''' Writes each sales order in the list to the salesorder table, updating when its TxnID is
    ''' found and inserting otherwise. When gSupportSubTablesPopulate is True, it then writes linked
    ''' transactions, direct lines, and item groups with their lines in three further passes over
    ''' the same list. Every statement runs on oConnOracle through the shared commandOracle field.
    ''' Errors are caught per order, logged with the TxnID and the SQL built so far, and the loop
    ''' moves on. An empty list raises no events and writes nothing.
    ''' </summary>
    Private Sub OraclePopulate(ByVal _salesOrderList As List(Of SalesOrder))
        ' strSQLSelect holds only the COUNT query text. It is never passed to the log or to
        ' NewError, so when the count fails, the log line shows the cleared strSQL and not this
        ' query.
        Dim strSQLSelect As String = ""
        ' strSQL is declared once for the whole method and is shared by the header loop and all
        ' three child passes. Child inserts reset it just before they build their text. Each
        ' pass's delete runs before that reset, though, so if a delete throws, the log shows the
        ' last statement built earlier, which may belong to a previous order or to the header
        ' loop.
        Dim strSQL As String = ""
        ' strSQLInsertPart1 collects the column names of whichever INSERT is being built, for the
        ' header table and for every child table. Each statement starts it empty and adds one name
        ' for each non-empty field. Every name gets a comma in front of it except the first field
        ' tested in that statement's list.
        Dim strSQLInsertPart1 As String = ""
        ' strSQLInsertPart2 is built in step with strSQLInsertPart1, so the nth column name, the
        ' nth placeholder and the nth parameter always describe the same field. For example, after
        ' TxnID and TotalAmount are added, the two strings read TxnID,TotalAmount and
        ' :TxnID,:TotalAmount.
        Dim strSQLInsertPart2 As String = ""
        ' Declared outside the loop and As Object so it can hold the boxed COUNT(*) result. It
        ' carries its value from one order to the next; see the existence check below.
        Dim iCount As Object = 0
        ' Update database.  Loop through the record set returned and update the database.
        For Each mySalesOrder As SalesOrder In _salesOrderList
            ' One Try covers all the work for one order in the header loop: the cancel check, both
            ' events, the count, and the UPDATE or INSERT. An exception from any of them,
            ' including one thrown by a handler of StatusEvent or RecordEvent, ends only that
            ' order's attempt. The loop then resumes with the next order.
            Try
                ' Cancel is checked once per order, before anything for that order is sent.
                ' Leaving through Exit Sub here also skips all three child-table passes. After a
                ' cancel, the orders already handled have header rows from this run but none of
                ' their linked transactions or lines from this run.
                If gCancel Then
                    ' Raising an event that has no handler attached does nothing, so the method
                    ' leaves here whether or not anyone listens for the cancel. The order being
                    ' cancelled is not added to gRecordSent, because the increment comes after
                    ' this check.
                    RaiseEvent CancelEvent()
                    ' By this point every command created earlier in this call has already been
                    ' disposed, either right after it ran or in a Catch. Leaving from inside the
                    ' Try therefore leaves no command from this method undisposed.
                    Exit Sub
                End If
                ' gRecordSent counts orders attempted, not orders written. It goes up before any
                ' statement runs, so an order that ends in the Catch is still counted.
                ' gRowsUpdated and gRowsAdded only move after ExecuteNonQuery returns.
                gRecordSent += 1
                ' strSQL is cleared so the error log for this order never shows the previous
                ' order's statement.
                strSQL = ""
                ' The status text is raised once per sales order, not once for the batch, so a
                ' listener receives it once for every order in the list.
                RaiseEvent StatusEvent("Sending to database: SalesOrder")
                ' Progress here is measured against gtotalRecord, the count for the whole run. The
                ' child passes below report against each order's own list size instead.
                RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                'If SalesOrder record exists, update it, else insert it.
                If gSupportUserDataField Or gAppendData = "" Or mRefreshing Then 'we do not insert duplicate records for gSupportUserDataField  or gAppendData = ""
                    ' The existence check runs only when the If condition holds. Otherwise iCount
                    ' is not touched and keeps the value it already holds. That value is 0 from
                    ' its declaration unless an earlier order's check set it, and with 0 the order
                    ' goes to the INSERT branch even if a row with that TxnID is already stored.
                    strSQLSelect = "SELECT COUNT(*) FROM salesorder WHERE TxnID = :TxnID"
                    ' The count command gets its text and connection through the constructor. The
                    ' UPDATE and INSERT commands below get both only at the end. Storing the count
                    ' command in commandOracle lets the Catch dispose it if ExecuteScalar throws.
                    commandOracle = New OracleCommand(strSQLSelect, oConnOracle)
                    ' ODP.NET's OracleCommand binds parameters by position unless BindByName is
                    ' set to True, and it is never set in this method. So the name given to each
                    ' OracleParameter is not what pairs it with a placeholder; the order of the
                    ' Parameters.Add calls is. Every statement below is built so that each Add
                    ' happens in the same block as the text that adds its placeholder, keeping the
                    ' two sequences in the same order.
                    commandOracle.Parameters.Add(New OracleParameter("TxnID", mySalesOrder.TxnID))
                    ' COUNT(*) with no GROUP BY always returns exactly one row, so ExecuteScalar
                    ' yields a number here, 0 when the TxnID is new, rather than Nothing. A
                    ' failure at this point, such as a lost connection, sends the order to the
                    ' Catch while strSQL is still empty.
                    iCount = commandOracle.ExecuteScalar()
                    ' The command is released as soon as its one value has been read. iCount keeps
                    ' the result, and whichever branch follows builds its own new command in the
                    ' same field.
                    commandOracle.Dispose()
                End If
                ' iCount is an Object holding whatever ExecuteScalar returned, and this comparison
                ' with 0 is resolved at run time, which Option Strict Off allows. Any count above
                ' zero takes the update path, including a TxnID stored more than once, and the
                ' UPDATE then changes every row that carries that TxnID.
                If iCount > 0 Then
                    'SalesOrder record found, do Update
                    strSQL = "UPDATE salesorder Set "
                    ' The update command starts with no text and no connection. Both are attached
                    ' only once the SET list and the WHERE clause are complete. A conversion that
                    ' throws part-way through therefore leaves a command that was never given
                    ' anything to run, and the Catch just disposes it.
                    commandOracle = New OracleCommand
                    ' Every Add inside this With block goes to the new command. The TxnID
                    ' parameter of the count query belonged to the command disposed above, so it
                    ' cannot appear in this statement's list. Counting every optional field, this
                    ' list can hold from two parameters (LSData and TxnID) up to eighty-two.
                    With commandOracle
                        ' Each If block below appends one parameter and its placeholder together.
                        ' Moving an Add away from its text append, or reordering the blocks
                        ' without moving both halves, shifts every later value into the wrong
                        ' column because binding is positional. Example: with only TimeCreated and
                        ' TxnDate filled, the statement is UPDATE salesorder Set
                        ' TimeCreated=:TimeCreated,TxnDate=:TxnDate,LSData=:LSData WHERE
                        ' TxnID=:TxnID, with four parameters added in exactly that order.
                        .Parameters.Clear()
                        ' TimeCreated is the only column in the SET list appended without a
                        ' leading comma; every later column starts with one. When TimeCreated is
                        ' empty, the leading comma is removed once the SET list is built.
                        If mySalesOrder.TimeCreated <> "" Then
                            ' Convert.ToDateTime parses with the current culture of the process. A
                            ' string that does not parse throws before any statement is executed,
                            ' so the whole order is skipped and logged. If the string carries a
                            ' UTC offset, .NET converts it to local time, so the stored value
                            ' depends on the time zone of the machine running this.
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(mySalesOrder.TimeCreated)))
                            ' Worked example of the comma rule: with TimeCreated empty and
                            ' TimeModified set, the text first reads UPDATE salesorder Set
                            ' ,TimeModified=:TimeModified, and the Replace further down turns it
                            ' into UPDATE salesorder Set TimeModified=:TimeModified.
                            strSQL = strSQL & "TimeCreated=:TimeCreated"
                        End If
                        ' A field that is empty at the source is left out of the SET list, so the
                        ' column keeps what it already had. This update can set a column but never
                        ' blank it. For a String property, VB compares Nothing as equal to "", so
                        ' a field that was never set is skipped the same way as an empty one.
                        If mySalesOrder.TimeModified <> "" Then
                            ' TimeModified uses the same Convert.ToDateTime call as TimeCreated,
                            ' so a value that does not parse throws here, before anything is sent.
                            ' None of the columns already listed for this order are changed in
                            ' that case, because the statement is never executed.
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(mySalesOrder.TimeModified)))
                            strSQL = strSQL & ",TimeModified=:TimeModified"
                        End If
                        If mySalesOrder.EditSequence <> "" Then
                            ' EditSequence is bound as the plain string the order holds. No
                            ' conversion is tried in this method, so any content reaches the
                            ' database as text, and only the database can reject it.
                            .Parameters.Add(New OracleParameter("EditSequence", mySalesOrder.EditSequence))
                            strSQL = strSQL & ",EditSequence=:EditSequence"
                        End If
                        If mySalesOrder.TxnNumber <> "" Then
                            ' TxnNumber is passed as a string and is not converted the way
                            ' Subtotal is. Whether it is stored as a number depends on the column
                            ' type and on the conversion the database applies to the bound text.
                            .Parameters.Add(New OracleParameter("TxnNumber", mySalesOrder.TxnNumber))
                            strSQL = strSQL & ",TxnNumber=:TxnNumber"
                        End If
                        ' The ListID and FullName of each reference are tested separately, so
                        ' either can be written without the other. An update that carries only one
                        ' of them leaves the other column as it was.
                        If mySalesOrder.CustomerRef_ListID <> "" Then
                            ' With CustomerRef_ListID set and CustomerRef_FullName empty, the SET
                            ' list gains only ,CustomerRef_ListID=:CustomerRef_ListID and one
                            ' parameter. The stored full name stays as it was. There are ten such
                            ' ListID and FullName pairs in this statement, so they alone can add
                            ' up to twenty parameters.
                            .Parameters.Add(New OracleParameter("CustomerRef_ListID", mySalesOrder.CustomerRef_ListID))
                            strSQL = strSQL & ",CustomerRef_ListID=:CustomerRef_ListID"
                        End If
                        If mySalesOrder.CustomerRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CustomerRef_FullName", mySalesOrder.CustomerRef_FullName))
                            strSQL = strSQL & ",CustomerRef_FullName=:CustomerRef_FullName"
                        End If
                        If mySalesOrder.ClassRef_ListID <> "" Then
                            ' Each reference pair adds zero, one or two parameters depending on
                            ' which halves are filled. Nothing here checks that the two halves of
                            ' the class reference agree with each other before either is written.
                            .Parameters.Add(New OracleParameter("ClassRef_ListID", mySalesOrder.ClassRef_ListID))
                            strSQL = strSQL & ",ClassRef_ListID=:ClassRef_ListID"
                        End If
                        If mySalesOrder.ClassRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_FullName", mySalesOrder.ClassRef_FullName))
                            strSQL = strSQL & ",ClassRef_FullName=:ClassRef_FullName"
                        End If
                        If mySalesOrder.TemplateRef_ListID <> "" Then
                            ' The template reference follows the same rule for each half. An
                            ' update that carries a new TemplateRef_ListID but no FullName
                            ' replaces only the ListID and keeps the FullName stored by an earlier
                            ' run.
                            .Parameters.Add(New OracleParameter("TemplateRef_ListID", mySalesOrder.TemplateRef_ListID))
                            strSQL = strSQL & ",TemplateRef_ListID=:TemplateRef_ListID"
                        End If
                        If mySalesOrder.TemplateRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("TemplateRef_FullName", mySalesOrder.TemplateRef_FullName))
                            strSQL = strSQL & ",TemplateRef_FullName=:TemplateRef_FullName"
                        End If
                        If mySalesOrder.TxnDate <> "" Then
                            ' TxnDate reaches the parameter as the DateTime that
                            ' Convert.ToDateTime produces, not as the source string. It keeps any
                            ' time part present in the text.
                            .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(mySalesOrder.TxnDate)))
                            strSQL = strSQL & ",TxnDate=:TxnDate"
                        End If
                        If mySalesOrder.RefNumber <> "" Then
                            ' RefNumber is bound as text even when it looks numeric, so a value
                            ' such as 00123 keeps its leading zeros in the parameter that is sent.
                            .Parameters.Add(New OracleParameter("RefNumber", mySalesOrder.RefNumber))
                            strSQL = strSQL & ",RefNumber=:RefNumber"
                        End If
                        ' Each address line is its own column and is skipped when empty. An update
                        ' that shortens an address from three lines to two therefore rewrites
                        ' lines one and two and leaves the stored third line in place.
                        If mySalesOrder.BillAddress_Addr1 <> "" Then
                            ' The first billing address line opens a group of ten billing fields:
                            ' five lines, city, state, postal code, country and note. Each is
                            ' tested on its own, so any one of them can be written without the
                            ' ones before it.
                            .Parameters.Add(New OracleParameter("BillAddress_Addr1", mySalesOrder.BillAddress_Addr1))
                            strSQL = strSQL & ",BillAddress_Addr1=:BillAddress_Addr1"
                        End If
                        If mySalesOrder.BillAddress_Addr2 <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Addr2", mySalesOrder.BillAddress_Addr2))
                            strSQL = strSQL & ",BillAddress_Addr2=:BillAddress_Addr2"
                        End If
                        If mySalesOrder.BillAddress_Addr3 <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Addr3", mySalesOrder.BillAddress_Addr3))
                            strSQL = strSQL & ",BillAddress_Addr3=:BillAddress_Addr3"
                        End If
                        If mySalesOrder.BillAddress_Addr4 <> "" Then
                            ' Lines four and five follow the same rule. An order that fills only
                            ' lines one and five adds placeholders for those two and nothing for
                            ' lines two to four, and the stored lines two to four are left in
                            ' place.
                            .Parameters.Add(New OracleParameter("BillAddress_Addr4", mySalesOrder.BillAddress_Addr4))
                            strSQL = strSQL & ",BillAddress_Addr4=:BillAddress_Addr4"
                        End If
                        If mySalesOrder.BillAddress_Addr5 <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Addr5", mySalesOrder.BillAddress_Addr5))
                            strSQL = strSQL & ",BillAddress_Addr5=:BillAddress_Addr5"
                        End If
                        If mySalesOrder.BillAddress_City <> "" Then
                            ' City, state, postal code and country are separate columns with
                            ' separate tests. An update that carries only a new postal code
                            ' changes that one column and leaves the city and state stored
                            ' earlier.
                            .Parameters.Add(New OracleParameter("BillAddress_City", mySalesOrder.BillAddress_City))
                            strSQL = strSQL & ",BillAddress_City=:BillAddress_City"
                        End If
                        If mySalesOrder.BillAddress_State <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_State", mySalesOrder.BillAddress_State))
                            strSQL = strSQL & ",BillAddress_State=:BillAddress_State"
                        End If
                        If mySalesOrder.BillAddress_PostalCode <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_PostalCode", mySalesOrder.BillAddress_PostalCode))
                            strSQL = strSQL & ",BillAddress_PostalCode=:BillAddress_PostalCode"
                        End If
                        If mySalesOrder.BillAddress_Country <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Country", mySalesOrder.BillAddress_Country))
                            strSQL = strSQL & ",BillAddress_Country=:BillAddress_Country"
                        End If
                        If mySalesOrder.BillAddress_Note <> "" Then
                            ' BillAddress_Note closes the billing group. The shipping group that
                            ' follows repeats the same ten fields under its own column names, and
                            ' the content of one group never affects the other.
                            .Parameters.Add(New OracleParameter("BillAddress_Note", mySalesOrder.BillAddress_Note))
                            strSQL = strSQL & ",BillAddress_Note=:BillAddress_Note"
                        End If
                        If mySalesOrder.ShipAddress_Addr1 <> "" Then
                            ' An order with billing data but no shipping data leaves every stored
                            ' shipping column unchanged on update, because each empty shipping
                            ' field is left out of the SET list.
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr1", mySalesOrder.ShipAddress_Addr1))
                            strSQL = strSQL & ",ShipAddress_Addr1=:ShipAddress_Addr1"
                        End If
                        If mySalesOrder.ShipAddress_Addr2 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr2", mySalesOrder.ShipAddress_Addr2))
                            strSQL = strSQL & ",ShipAddress_Addr2=:ShipAddress_Addr2"
                        End If
                        If mySalesOrder.ShipAddress_Addr3 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr3", mySalesOrder.ShipAddress_Addr3))
                            strSQL = strSQL & ",ShipAddress_Addr3=:ShipAddress_Addr3"
                        End If
                        If mySalesOrder.ShipAddress_Addr4 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr4", mySalesOrder.ShipAddress_Addr4))
                            strSQL = strSQL & ",ShipAddress_Addr4=:ShipAddress_Addr4"
                        End If
                        If mySalesOrder.ShipAddress_Addr5 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr5", mySalesOrder.ShipAddress_Addr5))
                            strSQL = strSQL & ",ShipAddress_Addr5=:ShipAddress_Addr5"
                        End If
                        If mySalesOrder.ShipAddress_City <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_City", mySalesOrder.ShipAddress_City))
                            strSQL = strSQL & ",ShipAddress_City=:ShipAddress_City"
                        End If
                        If mySalesOrder.ShipAddress_State <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_State", mySalesOrder.ShipAddress_State))
                            strSQL = strSQL & ",ShipAddress_State=:ShipAddress_State"
                        End If
                        If mySalesOrder.ShipAddress_PostalCode <> "" Then
                            ' Postal codes are bound as text, so a code containing letters, spaces
                            ' or a hyphen passes through unchanged, and a code with leading zeros
                            ' keeps them in the parameter.
                            .Parameters.Add(New OracleParameter("ShipAddress_PostalCode", mySalesOrder.ShipAddress_PostalCode))
                            strSQL = strSQL & ",ShipAddress_PostalCode=:ShipAddress_PostalCode"
                        End If
                        If mySalesOrder.ShipAddress_Country <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Country", mySalesOrder.ShipAddress_Country))
                            strSQL = strSQL & ",ShipAddress_Country=:ShipAddress_Country"
                        End If
                        If mySalesOrder.ShipAddress_Note <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Note", mySalesOrder.ShipAddress_Note))
                            strSQL = strSQL & ",ShipAddress_Note=:ShipAddress_Note"
                        End If
                        If mySalesOrder.PONumber <> "" Then
                            ' PONumber is bound as text. If the source later clears a PO number,
                            ' the empty value is left out of the SET list, and the number already
                            ' stored stays in this table.
                            .Parameters.Add(New OracleParameter("PONumber", mySalesOrder.PONumber))
                            strSQL = strSQL & ",PONumber=:PONumber"
                        End If
                        If mySalesOrder.TermsRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("TermsRef_ListID", mySalesOrder.TermsRef_ListID))
                            strSQL = strSQL & ",TermsRef_ListID=:TermsRef_ListID"
                        End If
                        If mySalesOrder.TermsRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("TermsRef_FullName", mySalesOrder.TermsRef_FullName))
                            strSQL = strSQL & ",TermsRef_FullName=:TermsRef_FullName"
                        End If
                        If mySalesOrder.DueDate <> "" Then
                            ' DueDate is converted like the other dates. An update with DueDate
                            ' set and TxnDate empty writes only DueDate and leaves the stored
                            ' TxnDate as it was.
                            .Parameters.Add(New OracleParameter("DueDate", Convert.ToDateTime(mySalesOrder.DueDate)))
                            strSQL = strSQL & ",DueDate=:DueDate"
                        End If
                        If mySalesOrder.SalesRepRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("SalesRepRef_ListID", mySalesOrder.SalesRepRef_ListID))
                            strSQL = strSQL & ",SalesRepRef_ListID=:SalesRepRef_ListID"
                        End If
                        If mySalesOrder.SalesRepRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("SalesRepRef_FullName", mySalesOrder.SalesRepRef_FullName))
                            strSQL = strSQL & ",SalesRepRef_FullName=:SalesRepRef_FullName"
                        End If
                        If mySalesOrder.FOB <> "" Then
                            ' FOB is free text and is bound with no conversion or trimming, so any
                            ' spaces around the source value are kept in the parameter.
                            .Parameters.Add(New OracleParameter("FOB", mySalesOrder.FOB))
                            strSQL = strSQL & ",FOB=:FOB"
                        End If
                        If mySalesOrder.ShipDate <> "" Then
                            ' ShipDate is one of five fields this statement converts with
                            ' Convert.ToDateTime; the others are TimeCreated, TimeModified,
                            ' TxnDate and DueDate. If any one of them fails to parse, the whole
                            ' update for this order is abandoned.
                            .Parameters.Add(New OracleParameter("ShipDate", Convert.ToDateTime(mySalesOrder.ShipDate)))
                            strSQL = strSQL & ",ShipDate=:ShipDate"
                        End If
                        If mySalesOrder.ShipMethodRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ShipMethodRef_ListID", mySalesOrder.ShipMethodRef_ListID))
                            strSQL = strSQL & ",ShipMethodRef_ListID=:ShipMethodRef_ListID"
                        End If
                        If mySalesOrder.ShipMethodRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ShipMethodRef_FullName", mySalesOrder.ShipMethodRef_FullName))
                            strSQL = strSQL & ",ShipMethodRef_FullName=:ShipMethodRef_FullName"
                        End If
                        If mySalesOrder.Subtotal <> "" Then
                            ' Convert.ToDecimal follows the invariant culture, so a period is the
                            ' decimal separator. For example, "1234.50" parses as 1234.5 on any
                            ' machine. A value that
                            ' fails to parse throws and sends the order to the Catch with nothing
                            ' written for it.
                            .Parameters.Add(New OracleParameter("Subtotal", Convert.ToDecimal(mySalesOrder.Subtotal, Globalization.CultureInfo.InvariantCulture)))
                            ' Subtotal is the first of six fields this statement converts to
                            ' decimals, ahead of SalesTaxPercentage, SalesTaxTotal, TotalAmount,
                            ' ExchangeRate and TotalAmountInHomeCurrency. Every one of them uses
                            ' the invariant culture, so, unlike the dates, the result does not
                            ' depend on the regional settings of the machine.
                            strSQL = strSQL & ",Subtotal=:Subtotal"
                        End If
                        If mySalesOrder.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ItemSalesTaxRef_ListID", mySalesOrder.ItemSalesTaxRef_ListID))
                            strSQL = strSQL & ",ItemSalesTaxRef_ListID=:ItemSalesTaxRef_ListID"
                        End If
                        If mySalesOrder.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ItemSalesTaxRef_FullName", mySalesOrder.ItemSalesTaxRef_FullName))
                            strSQL = strSQL & ",ItemSalesTaxRef_FullName=:ItemSalesTaxRef_FullName"
                        End If
                        If mySalesOrder.SalesTaxPercentage <> "" Then
                            ' SalesTaxPercentage is parsed as a plain decimal and stored as given.
                            ' For example, 7.25 stays 7.25 and does not become 0.0725, because
                            ' nothing here divides it by 100.
                            .Parameters.Add(New OracleParameter("SalesTaxPercentage", Convert.ToDecimal(mySalesOrder.SalesTaxPercentage, Globalization.CultureInfo.InvariantCulture)))
                            strSQL = strSQL & ",SalesTaxPercentage=:SalesTaxPercentage"
                        End If
                        If mySalesOrder.SalesTaxTotal <> "" Then
                            ' Convert.ToDecimal with the invariant culture accepts a comma as a
                            ' group separator. For example, 1,234.50 parses as 1234.50, and the
                            ' comma never reaches the database.
                            .Parameters.Add(New OracleParameter("SalesTaxTotal", Convert.ToDecimal(mySalesOrder.SalesTaxTotal, Globalization.CultureInfo.InvariantCulture)))
                            strSQL = strSQL & ",SalesTaxTotal=:SalesTaxTotal"
                        End If
                        If mySalesOrder.TotalAmount <> "" Then
                            ' The same parse accepts leading and trailing spaces and a leading
                            ' minus sign, so " -50.00 " becomes the decimal -50.00. Text
                            ' containing letters throws, and the whole order is skipped.
                            .Parameters.Add(New OracleParameter("TotalAmount", Convert.ToDecimal(mySalesOrder.TotalAmount, Globalization.CultureInfo.InvariantCulture)))
                            strSQL = strSQL & ",TotalAmount=:TotalAmount"
                        End If
                        If mySalesOrder.CurrencyRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_ListID", mySalesOrder.CurrencyRef_ListID))
                            strSQL = strSQL & ",CurrencyRef_ListID=:CurrencyRef_ListID"
                        End If
                        If mySalesOrder.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_FullName", mySalesOrder.CurrencyRef_FullName))
                            strSQL = strSQL & ",CurrencyRef_FullName=:CurrencyRef_FullName"
                        End If
                        If mySalesOrder.ExchangeRate <> "" Then
                            ' ExchangeRate is parsed the same way. A rate such as 1.3562 keeps all
                            ' four decimal places in the parameter; how many of them survive in
                            ' storage depends on the scale of the column.
                            .Parameters.Add(New OracleParameter("ExchangeRate", Convert.ToDecimal(mySalesOrder.ExchangeRate, Globalization.CultureInfo.InvariantCulture)))
                            strSQL = strSQL & ",ExchangeRate=:ExchangeRate"
                        End If
                        If mySalesOrder.TotalAmountInHomeCurrency <> "" Then
                            ' TotalAmountInHomeCurrency is taken as supplied. It is not worked out
                            ' here from TotalAmount and ExchangeRate, so each of the three columns
                            ' holds exactly what the order carried.
                            .Parameters.Add(New OracleParameter("TotalAmountInHomeCurrency", Convert.ToDecimal(mySalesOrder.TotalAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture)))
                            strSQL = strSQL & ",TotalAmountInHomeCurrency=:TotalAmountInHomeCurrency"
                        End If
                        If mySalesOrder.IsManuallyClosed <> "" Then
                            ' Flag fields such as this one are bound as the source text with no
                            ' conversion, so the column receives the string exactly as the order
                            ' holds it.
                            .Parameters.Add(New OracleParameter("IsManuallyClosed", mySalesOrder.IsManuallyClosed))
                            strSQL = strSQL & ",IsManuallyClosed=:IsManuallyClosed"
                        End If
                        If mySalesOrder.IsFullyInvoiced <> "" Then
                            ' The two status flags are tested separately. An update can change
                            ' IsFullyInvoiced without touching the stored IsManuallyClosed value,
                            ' and the reverse.
                            .Parameters.Add(New OracleParameter("IsFullyInvoiced", mySalesOrder.IsFullyInvoiced))
                            strSQL = strSQL & ",IsFullyInvoiced=:IsFullyInvoiced"
                        End If
                        If mySalesOrder.Memo <> "" Then
                            ' Memo length is not checked in this method. A value longer than the
                            ' column allows is rejected by the database when ExecuteNonQuery runs,
                            ' and the order then goes to the Catch with the full statement in the
                            ' log.
                            .Parameters.Add(New OracleParameter("Memo", mySalesOrder.Memo))
                            strSQL = strSQL & ",Memo=:Memo"
                        End If
                        If mySalesOrder.CustomerMsgRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CustomerMsgRef_ListID", mySalesOrder.CustomerMsgRef_ListID))
                            strSQL = strSQL & ",CustomerMsgRef_ListID=:CustomerMsgRef_ListID"
                        End If
                        If mySalesOrder.CustomerMsgRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CustomerMsgRef_FullName", mySalesOrder.CustomerMsgRef_FullName))
                            strSQL = strSQL & ",CustomerMsgRef_FullName=:CustomerMsgRef_FullName"
                        End If
                        If mySalesOrder.IsToBePrinted <> "" Then
                            ' IsToBePrinted and IsToBeEmailed are written only when non-empty. The
                            ' update never supplies a default for either, so a flag missing from
                            ' the source keeps its stored value.
                            .Parameters.Add(New OracleParameter("IsToBePrinted", mySalesOrder.IsToBePrinted))
                            strSQL = strSQL & ",IsToBePrinted=:IsToBePrinted"
                        End If
                        If mySalesOrder.IsToBeEmailed <> "" Then
                            .Parameters.Add(New OracleParameter("IsToBeEmailed", mySalesOrder.IsToBeEmailed))
                            strSQL = strSQL & ",IsToBeEmailed=:IsToBeEmailed"
                        End If
                        If mySalesOrder.IsTaxIncluded <> "" Then
                            .Parameters.Add(New OracleParameter("IsTaxIncluded", mySalesOrder.IsTaxIncluded))
                            strSQL = strSQL & ",IsTaxIncluded=:IsTaxIncluded"
                        End If
                        If mySalesOrder.CustSalesTaxCodeRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CustSalesTaxCodeRef_ListID", mySalesOrder.CustSalesTaxCodeRef_ListID))
                            strSQL = strSQL & ",CustSalesTaxCodeRef_ListID=:CustSalesTaxCodeRef_ListID"
                        End If
                        If mySalesOrder.CustSalesTaxCodeRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CustSalesTaxCodeRef_FullName", mySalesOrder.CustSalesTaxCodeRef_FullName))
                            strSQL = strSQL & ",CustSalesTaxCodeRef_FullName=:CustSalesTaxCodeRef_FullName"
                        End If
                        If mySalesOrder.Other <> "" Then
                            .Parameters.Add(New OracleParameter("Other", mySalesOrder.Other))
                            strSQL = strSQL & ",Other=:Other"
                        End If
                        If mySalesOrder.ExternalGUID <> "" Then
                            ' ExternalGUID is bound as text. Nothing here parses it or checks its
                            ' format, so any string the order holds is sent as it stands.
                            .Parameters.Add(New OracleParameter("ExternalGUID", mySalesOrder.ExternalGUID))
                            strSQL = strSQL & ",ExternalGUID=:ExternalGUID"
                        End If
                        ' CustomField1 to CustomField15 are bound as text with no conversion. An
                        ' empty one keeps the stored value on update and is left out of the column
                        ' list on insert.
                        If mySalesOrder.CustomField1 <> "" Then
                            ' The fifteen custom-field blocks sit between ExternalGUID and LSData.
                            ' An order that fills only CustomField3 and CustomField12 adds exactly
                            ' two placeholders and two parameters, in that order, and the other
                            ' thirteen columns keep their stored values.
                            .Parameters.Add(New OracleParameter("CustomField1", mySalesOrder.CustomField1))
                            strSQL = strSQL & ",CustomField1=:CustomField1"
                        End If
                        If mySalesOrder.CustomField2 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField2", mySalesOrder.CustomField2))
                            strSQL = strSQL & ",CustomField2=:CustomField2"
                        End If
                        If mySalesOrder.CustomField3 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField3", mySalesOrder.CustomField3))
                            strSQL = strSQL & ",CustomField3=:CustomField3"
                        End If
                        If mySalesOrder.CustomField4 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField4", mySalesOrder.CustomField4))
                            strSQL = strSQL & ",CustomField4=:CustomField4"
                        End If
                        If mySalesOrder.CustomField5 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField5", mySalesOrder.CustomField5))
                            strSQL = strSQL & ",CustomField5=:CustomField5"
                        End If
                        If mySalesOrder.CustomField6 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField6", mySalesOrder.CustomField6))
                            strSQL = strSQL & ",CustomField6=:CustomField6"
                        End If
                        If mySalesOrder.CustomField7 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField7", mySalesOrder.CustomField7))
                            strSQL = strSQL & ",CustomField7=:CustomField7"
                        End If
                        If mySalesOrder.CustomField8 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField8", mySalesOrder.CustomField8))
                            strSQL = strSQL & ",CustomField8=:CustomField8"
                        End If
                        If mySalesOrder.CustomField9 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField9", mySalesOrder.CustomField9))
                            strSQL = strSQL & ",CustomField9=:CustomField9"
                        End If
                        If mySalesOrder.CustomField10 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField10", mySalesOrder.CustomField10))
                            strSQL = strSQL & ",CustomField10=:CustomField10"
                        End If
                        If mySalesOrder.CustomField11 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField11", mySalesOrder.CustomField11))
                            strSQL = strSQL & ",CustomField11=:CustomField11"
                        End If
                        If mySalesOrder.CustomField12 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField12", mySalesOrder.CustomField12))
                            strSQL = strSQL & ",CustomField12=:CustomField12"
                        End If
                        If mySalesOrder.CustomField13 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField13", mySalesOrder.CustomField13))
                            strSQL = strSQL & ",CustomField13=:CustomField13"
                        End If
                        If mySalesOrder.CustomField14 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField14", mySalesOrder.CustomField14))
                            strSQL = strSQL & ",CustomField14=:CustomField14"
                        End If
                        If mySalesOrder.CustomField15 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField15", mySalesOrder.CustomField15))
                            strSQL = strSQL & ",CustomField15=:CustomField15"
                        End If
                        ' LSData is the one column written on every update, whatever the order
                        ' holds. Oracle treats an empty string as NULL, so each update leaves this
                        ' column NULL. The insert branch never names LSData, so a new row gets
                        ' whatever the column default is. Because the LSData placeholder sits
                        ' between the optional columns and UserData, its Add has to stay at
                        ' exactly this point.
                        .Parameters.Add(New OracleParameter("LSData", ""))
                        ' Because LSData is appended unconditionally, the SET list always holds at
                        ' least one entry. The statement therefore stays valid even for an order
                        ' that carries nothing but its TxnID.
                        strSQL = strSQL & ",LSData=:LSData"
                        ' The Replace removes a comma only when it directly follows the word Set,
                        ' which happens exactly when TimeCreated was empty. Example: an order with
                        ' only a TxnID yields UPDATE salesorder Set ,LSData=:LSData, which becomes
                        ' UPDATE salesorder Set LSData=:LSData before the WHERE clause is added,
                        ' leaving two parameters.
                        strSQL = strSQL.Replace("UPDATE salesorder Set ,", "UPDATE salesorder Set ")
                        ' UserData comes after LSData in both the SET text and the Add calls, and
                        ' after it only the WHERE clause follows.
                        If mySalesOrder.UserData <> "" Then
                            ' UserData is appended after the Replace. By then the SET list already
                            ' begins with a column name, so its leading comma always has an entry
                            ' in front of it and is never stripped.
                            .Parameters.Add(New OracleParameter("UserData", mySalesOrder.UserData))
                            strSQL = strSQL & ",UserData=:UserData"
                        End If
                        ' TxnID goes last because its placeholder is the last one in the text,
                        ' after the SET list, and positional binding needs the final Add to match
                        ' it. It is the same value the existence check counted, so the WHERE
                        ' clause targets the rows that check found.
                        .Parameters.Add(New OracleParameter("TxnID", If(mySalesOrder.TxnID, "")))
                        ' Full example: with TimeCreated and Memo set, the finished text is UPDATE
                        ' salesorder Set TimeCreated=:TimeCreated,Memo=:Memo,LSData=:LSData WHERE
                        ' TxnID=:TxnID. It carries four parameters, added in that order.
                        strSQL = strSQL & " WHERE TxnID=:TxnID"
                        ' Connection and text are set only after every parameter has been added,
                        ' so the command is complete before it is executed.
                        .Connection = oConnOracle
                        ' Text is the default CommandType of OracleCommand, so strSQL runs as an
                        ' ordinary SQL statement and not as a stored procedure name.
                        .CommandType = CommandType.Text
                        ' strSQL is not changed after this assignment in the update branch. The
                        ' text the Catch logs when ExecuteNonQuery fails is therefore exactly the
                        ' text this command tried to run.
                        .CommandText = strSQL
                    End With
                    ' The row count that ExecuteNonQuery returns is not read, so gRowsUpdated
                    ' counts update statements that ran, not rows that changed.
                    commandOracle.ExecuteNonQuery()
                    ' On success the command is disposed here. If ExecuteNonQuery throws, this
                    ' line is skipped and the Catch disposes the same object instead.
                    commandOracle.Dispose()
                    ' Each order handled in this loop adds one to gRecordSent and, on success, one
                    ' to either gRowsUpdated or gRowsAdded. The shortfall between them counts the
                    ' orders in this call that ended in the Catch.
                    gRowsUpdated += 1
                Else
                    ' Both halves are emptied before each insert, so no text from an earlier
                    ' order's insert carries into this one. The child passes reset them again for
                    ' every child row.
                    strSQLInsertPart1 = ""
                    strSQLInsertPart2 = ""
                    ' The column list and the VALUES list are built side by side in
                    ' strSQLInsertPart1 and strSQLInsertPart2 and joined at the end. Each block
                    ' adds one column name, one placeholder and one parameter, all at the same
                    ' position in their sequences.
                    strSQL = "INSERT INTO salesorder ( "
                    ' Like the update command, the insert command gets its connection and its text
                    ' only after the column list and the value list have been joined.
                    commandOracle = New OracleCommand
                    With commandOracle
                        ' The command has just been created, so after this Clear its parameter
                        ' list starts empty. It ends with exactly one entry per placeholder added
                        ' below, at most eighty-one when every field including TxnID and UserData
                        ' is filled.
                        .Parameters.Clear()
                        ' TxnID is the only entry appended without a leading comma in both the
                        ' column list and the VALUES list; the comma left in front when TxnID is
                        ' empty is trimmed.
                        If mySalesOrder.TxnID <> "" Then
                            ' When TxnID is empty, the column is left out and the new row takes
                            ' the column's default. The first field that is set then becomes the
                            ' first column in the statement.
                            .Parameters.Add(New OracleParameter("TxnID", mySalesOrder.TxnID))
                            strSQLInsertPart1 = strSQLInsertPart1 & "TxnID"
                            strSQLInsertPart2 = strSQLInsertPart2 & ":TxnID"
                        End If
                        ' Dates in the insert go through the same Convert.ToDateTime call as in
                        ' the update, so the same culture and time-zone rules apply, and a failed
                        ' parse skips the insert for this order.
                        If mySalesOrder.TimeCreated <> "" Then
                            ' Worked example of the trim: with TxnID empty and TimeCreated set,
                            ' the two halves begin as ,TimeCreated and ,:TimeCreated, and
                            ' TrimStart turns them into TimeCreated and :TimeCreated.
                            .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(mySalesOrder.TimeCreated)))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",TimeCreated"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:TimeCreated"
                        End If
                        If mySalesOrder.TimeModified <> "" Then
                            .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(mySalesOrder.TimeModified)))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",TimeModified"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:TimeModified"
                        End If
                        If mySalesOrder.EditSequence <> "" Then
                            ' On insert, an empty field means the column is not named at all, so
                            ' the new row gets the column default. Unlike the update, there is no
                            ' earlier stored value for it to keep.
                            .Parameters.Add(New OracleParameter("EditSequence", mySalesOrder.EditSequence))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",EditSequence"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:EditSequence"
                        End If
                        If mySalesOrder.TxnNumber <> "" Then
                            .Parameters.Add(New OracleParameter("TxnNumber", mySalesOrder.TxnNumber))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",TxnNumber"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:TxnNumber"
                        End If
                        If mySalesOrder.CustomerRef_ListID <> "" Then
                            ' The insert lists the fields in the same relative order as the SET
                            ' list of the update. TxnID moves to the front and LSData is not
                            ' included.
                            .Parameters.Add(New OracleParameter("CustomerRef_ListID", mySalesOrder.CustomerRef_ListID))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",CustomerRef_ListID"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomerRef_ListID"
                        End If
                        If mySalesOrder.CustomerRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CustomerRef_FullName", mySalesOrder.CustomerRef_FullName))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",CustomerRef_FullName"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomerRef_FullName"
                        End If
                        If mySalesOrder.ClassRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ClassRef_ListID", mySalesOrder.ClassRef_ListID))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",ClassRef_ListID"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:ClassRef_ListID"
                        End If
                        If mySalesOrder.ClassRef_FullName <> "" Then
                            ' Reference pairs are tested one half at a time on insert too, so a
                            ' new row can hold a ClassRef_ListID with no FullName beside it, or
                            ' the other way round.
                            .Parameters.Add(New OracleParameter("ClassRef_FullName", mySalesOrder.ClassRef_FullName))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",ClassRef_FullName"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:ClassRef_FullName"
                        End If
                        If mySalesOrder.TemplateRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("TemplateRef_ListID", mySalesOrder.TemplateRef_ListID))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",TemplateRef_ListID"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:TemplateRef_ListID"
                        End If
                        If mySalesOrder.TemplateRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("TemplateRef_FullName", mySalesOrder.TemplateRef_FullName))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",TemplateRef_FullName"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:TemplateRef_FullName"
                        End If
                        If mySalesOrder.TxnDate <> "" Then
                            ' TxnDate in the insert goes through the same conversion as TxnDate in
                            ' the update, so a value accepted by one branch is accepted by the
                            ' other on the same machine.
                            .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(mySalesOrder.TxnDate)))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",TxnDate"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:TxnDate"
                        End If
                        If mySalesOrder.RefNumber <> "" Then
                            .Parameters.Add(New OracleParameter("RefNumber", mySalesOrder.RefNumber))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",RefNumber"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:RefNumber"
                        End If
                        If mySalesOrder.BillAddress_Addr1 <> "" Then
                            ' With billing lines one and three filled, the insert names only
                            ' BillAddress_Addr1 and BillAddress_Addr3, and line two takes the
                            ' column default.
                            .Parameters.Add(New OracleParameter("BillAddress_Addr1", mySalesOrder.BillAddress_Addr1))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",BillAddress_Addr1"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:BillAddress_Addr1"
                        End If
                        If mySalesOrder.BillAddress_Addr2 <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Addr2", mySalesOrder.BillAddress_Addr2))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",BillAddress_Addr2"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:BillAddress_Addr2"
                        End If
                        If mySalesOrder.BillAddress_Addr3 <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Addr3", mySalesOrder.BillAddress_Addr3))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",BillAddress_Addr3"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:BillAddress_Addr3"
                        End If
                        If mySalesOrder.BillAddress_Addr4 <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Addr4", mySalesOrder.BillAddress_Addr4))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",BillAddress_Addr4"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:BillAddress_Addr4"
                        End If
                        If mySalesOrder.BillAddress_Addr5 <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Addr5", mySalesOrder.BillAddress_Addr5))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",BillAddress_Addr5"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:BillAddress_Addr5"
                        End If
                        If mySalesOrder.BillAddress_City <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_City", mySalesOrder.BillAddress_City))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",BillAddress_City"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:BillAddress_City"
                        End If
                        If mySalesOrder.BillAddress_State <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_State", mySalesOrder.BillAddress_State))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",BillAddress_State"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:BillAddress_State"
                        End If
                        If mySalesOrder.BillAddress_PostalCode <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_PostalCode", mySalesOrder.BillAddress_PostalCode))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",BillAddress_PostalCode"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:BillAddress_PostalCode"
                        End If
                        If mySalesOrder.BillAddress_Country <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Country", mySalesOrder.BillAddress_Country))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",BillAddress_Country"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:BillAddress_Country"
                        End If
                        If mySalesOrder.BillAddress_Note <> "" Then
                            .Parameters.Add(New OracleParameter("BillAddress_Note", mySalesOrder.BillAddress_Note))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",BillAddress_Note"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:BillAddress_Note"
                        End If
                        If mySalesOrder.ShipAddress_Addr1 <> "" Then
                            ' The shipping group mirrors the billing group column for column. An
                            ' order with only a shipping address inserts no billing address
                            ' columns at all.
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr1", mySalesOrder.ShipAddress_Addr1))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",ShipAddress_Addr1"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:ShipAddress_Addr1"
                        End If
                        If mySalesOrder.ShipAddress_Addr2 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr2", mySalesOrder.ShipAddress_Addr2))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",ShipAddress_Addr2"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:ShipAddress_Addr2"
                        End If
                        If mySalesOrder.ShipAddress_Addr3 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr3", mySalesOrder.ShipAddress_Addr3))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",ShipAddress_Addr3"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:ShipAddress_Addr3"
                        End If
                        If mySalesOrder.ShipAddress_Addr4 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr4", mySalesOrder.ShipAddress_Addr4))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",ShipAddress_Addr4"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:ShipAddress_Addr4"
                        End If
                        If mySalesOrder.ShipAddress_Addr5 <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Addr5", mySalesOrder.ShipAddress_Addr5))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",ShipAddress_Addr5"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:ShipAddress_Addr5"
                        End If
                        If mySalesOrder.ShipAddress_City <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_City", mySalesOrder.ShipAddress_City))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",ShipAddress_City"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:ShipAddress_City"
                        End If
                        If mySalesOrder.ShipAddress_State <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_State", mySalesOrder.ShipAddress_State))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",ShipAddress_State"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:ShipAddress_State"
                        End If
                        If mySalesOrder.ShipAddress_PostalCode <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_PostalCode", mySalesOrder.ShipAddress_PostalCode))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",ShipAddress_PostalCode"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:ShipAddress_PostalCode"
                        End If
                        If mySalesOrder.ShipAddress_Country <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Country", mySalesOrder.ShipAddress_Country))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",ShipAddress_Country"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:ShipAddress_Country"
                        End If
                        If mySalesOrder.ShipAddress_Note <> "" Then
                            .Parameters.Add(New OracleParameter("ShipAddress_Note", mySalesOrder.ShipAddress_Note))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",ShipAddress_Note"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:ShipAddress_Note"
                        End If
                        If mySalesOrder.PONumber <> "" Then
                            .Parameters.Add(New OracleParameter("PONumber", mySalesOrder.PONumber))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",PONumber"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:PONumber"
                        End If
                        If mySalesOrder.TermsRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("TermsRef_ListID", mySalesOrder.TermsRef_ListID))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",TermsRef_ListID"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:TermsRef_ListID"
                        End If
                        If mySalesOrder.TermsRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("TermsRef_FullName", mySalesOrder.TermsRef_FullName))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",TermsRef_FullName"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:TermsRef_FullName"
                        End If
                        If mySalesOrder.DueDate <> "" Then
                            ' DueDate and ShipDate below are the last two date conversions in the
                            ' insert. The same five fields go through Convert.ToDateTime here as
                            ' in the update, so the same values fail in both branches.
                            .Parameters.Add(New OracleParameter("DueDate", Convert.ToDateTime(mySalesOrder.DueDate)))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",DueDate"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:DueDate"
                        End If
                        If mySalesOrder.SalesRepRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("SalesRepRef_ListID", mySalesOrder.SalesRepRef_ListID))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",SalesRepRef_ListID"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:SalesRepRef_ListID"
                        End If
                        If mySalesOrder.SalesRepRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("SalesRepRef_FullName", mySalesOrder.SalesRepRef_FullName))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",SalesRepRef_FullName"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:SalesRepRef_FullName"
                        End If
                        If mySalesOrder.FOB <> "" Then
                            .Parameters.Add(New OracleParameter("FOB", mySalesOrder.FOB))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",FOB"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:FOB"
                        End If
                        If mySalesOrder.ShipDate <> "" Then
                            .Parameters.Add(New OracleParameter("ShipDate", Convert.ToDateTime(mySalesOrder.ShipDate)))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",ShipDate"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:ShipDate"
                        End If
                        If mySalesOrder.ShipMethodRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ShipMethodRef_ListID", mySalesOrder.ShipMethodRef_ListID))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",ShipMethodRef_ListID"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:ShipMethodRef_ListID"
                        End If
                        If mySalesOrder.ShipMethodRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ShipMethodRef_FullName", mySalesOrder.ShipMethodRef_FullName))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",ShipMethodRef_FullName"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:ShipMethodRef_FullName"
                        End If
                        ' The numeric and date conversions all run while the parameters are being
                        ' built, before ExecuteNonQuery. A bad Subtotal, or any other bad value,
                        ' therefore abandons the insert before the statement is sent, and this
                        ' branch never leaves a partial salesorder row behind.
                        If mySalesOrder.Subtotal <> "" Then
                            .Parameters.Add(New OracleParameter("Subtotal", Convert.ToDecimal(mySalesOrder.Subtotal, Globalization.CultureInfo.InvariantCulture)))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",Subtotal"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:Subtotal"
                        End If
                        If mySalesOrder.ItemSalesTaxRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("ItemSalesTaxRef_ListID", mySalesOrder.ItemSalesTaxRef_ListID))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",ItemSalesTaxRef_ListID"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:ItemSalesTaxRef_ListID"
                        End If
                        If mySalesOrder.ItemSalesTaxRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("ItemSalesTaxRef_FullName", mySalesOrder.ItemSalesTaxRef_FullName))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",ItemSalesTaxRef_FullName"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:ItemSalesTaxRef_FullName"
                        End If
                        If mySalesOrder.SalesTaxPercentage <> "" Then
                            ' SalesTaxPercentage is stored as given on insert too. For example,
                            ' 8.875 stays 8.875, and no scaling is applied.
                            .Parameters.Add(New OracleParameter("SalesTaxPercentage", Convert.ToDecimal(mySalesOrder.SalesTaxPercentage, Globalization.CultureInfo.InvariantCulture)))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",SalesTaxPercentage"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:SalesTaxPercentage"
                        End If
                        If mySalesOrder.SalesTaxTotal <> "" Then
                            .Parameters.Add(New OracleParameter("SalesTaxTotal", Convert.ToDecimal(mySalesOrder.SalesTaxTotal, Globalization.CultureInfo.InvariantCulture)))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",SalesTaxTotal"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:SalesTaxTotal"
                        End If
                        If mySalesOrder.TotalAmount <> "" Then
                            ' TotalAmount on insert uses the same invariant parse as on update, so
                            ' 1,234.50 becomes 1234.50 and -50.00 stays negative.
                            .Parameters.Add(New OracleParameter("TotalAmount", Convert.ToDecimal(mySalesOrder.TotalAmount, Globalization.CultureInfo.InvariantCulture)))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",TotalAmount"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:TotalAmount"
                        End If
                        If mySalesOrder.CurrencyRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_ListID", mySalesOrder.CurrencyRef_ListID))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",CurrencyRef_ListID"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:CurrencyRef_ListID"
                        End If
                        If mySalesOrder.CurrencyRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CurrencyRef_FullName", mySalesOrder.CurrencyRef_FullName))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",CurrencyRef_FullName"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:CurrencyRef_FullName"
                        End If
                        If mySalesOrder.ExchangeRate <> "" Then
                            .Parameters.Add(New OracleParameter("ExchangeRate", Convert.ToDecimal(mySalesOrder.ExchangeRate, Globalization.CultureInfo.InvariantCulture)))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",ExchangeRate"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:ExchangeRate"
                        End If
                        If mySalesOrder.TotalAmountInHomeCurrency <> "" Then
                            .Parameters.Add(New OracleParameter("TotalAmountInHomeCurrency", Convert.ToDecimal(mySalesOrder.TotalAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture)))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",TotalAmountInHomeCurrency"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:TotalAmountInHomeCurrency"
                        End If
                        If mySalesOrder.IsManuallyClosed <> "" Then
                            ' IsManuallyClosed on insert is bound as the source text, as it is on
                            ' update, so the new row holds the string exactly as received.
                            .Parameters.Add(New OracleParameter("IsManuallyClosed", mySalesOrder.IsManuallyClosed))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",IsManuallyClosed"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:IsManuallyClosed"
                        End If
                        If mySalesOrder.IsFullyInvoiced <> "" Then
                            .Parameters.Add(New OracleParameter("IsFullyInvoiced", mySalesOrder.IsFullyInvoiced))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",IsFullyInvoiced"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:IsFullyInvoiced"
                        End If
                        If mySalesOrder.Memo <> "" Then
                            ' Memo length is not checked on insert either. An over-long memo makes
                            ' the database reject the INSERT, and no header row is created for
                            ' that order in this run.
                            .Parameters.Add(New OracleParameter("Memo", mySalesOrder.Memo))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",Memo"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:Memo"
                        End If
                        If mySalesOrder.CustomerMsgRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CustomerMsgRef_ListID", mySalesOrder.CustomerMsgRef_ListID))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",CustomerMsgRef_ListID"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomerMsgRef_ListID"
                        End If
                        If mySalesOrder.CustomerMsgRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CustomerMsgRef_FullName", mySalesOrder.CustomerMsgRef_FullName))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",CustomerMsgRef_FullName"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomerMsgRef_FullName"
                        End If
                        If mySalesOrder.IsToBePrinted <> "" Then
                            .Parameters.Add(New OracleParameter("IsToBePrinted", mySalesOrder.IsToBePrinted))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",IsToBePrinted"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:IsToBePrinted"
                        End If
                        If mySalesOrder.IsToBeEmailed <> "" Then
                            .Parameters.Add(New OracleParameter("IsToBeEmailed", mySalesOrder.IsToBeEmailed))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",IsToBeEmailed"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:IsToBeEmailed"
                        End If
                        If mySalesOrder.IsTaxIncluded <> "" Then
                            .Parameters.Add(New OracleParameter("IsTaxIncluded", mySalesOrder.IsTaxIncluded))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",IsTaxIncluded"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:IsTaxIncluded"
                        End If
                        If mySalesOrder.CustSalesTaxCodeRef_ListID <> "" Then
                            .Parameters.Add(New OracleParameter("CustSalesTaxCodeRef_ListID", mySalesOrder.CustSalesTaxCodeRef_ListID))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",CustSalesTaxCodeRef_ListID"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:CustSalesTaxCodeRef_ListID"
                        End If
                        If mySalesOrder.CustSalesTaxCodeRef_FullName <> "" Then
                            .Parameters.Add(New OracleParameter("CustSalesTaxCodeRef_FullName", mySalesOrder.CustSalesTaxCodeRef_FullName))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",CustSalesTaxCodeRef_FullName"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:CustSalesTaxCodeRef_FullName"
                        End If
                        If mySalesOrder.Other <> "" Then
                            .Parameters.Add(New OracleParameter("Other", mySalesOrder.Other))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",Other"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:Other"
                        End If
                        If mySalesOrder.ExternalGUID <> "" Then
                            .Parameters.Add(New OracleParameter("ExternalGUID", mySalesOrder.ExternalGUID))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",ExternalGUID"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:ExternalGUID"
                        End If
                        If mySalesOrder.CustomField1 <> "" Then
                            ' An empty custom field on insert is not named, so it takes the column
                            ' default. A later update cannot blank it either, because the update
                            ' also skips empty fields.
                            .Parameters.Add(New OracleParameter("CustomField1", mySalesOrder.CustomField1))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField1"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField1"
                        End If
                        If mySalesOrder.CustomField2 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField2", mySalesOrder.CustomField2))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField2"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField2"
                        End If
                        If mySalesOrder.CustomField3 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField3", mySalesOrder.CustomField3))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField3"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField3"
                        End If
                        If mySalesOrder.CustomField4 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField4", mySalesOrder.CustomField4))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField4"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField4"
                        End If
                        If mySalesOrder.CustomField5 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField5", mySalesOrder.CustomField5))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField5"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField5"
                        End If
                        If mySalesOrder.CustomField6 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField6", mySalesOrder.CustomField6))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField6"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField6"
                        End If
                        If mySalesOrder.CustomField7 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField7", mySalesOrder.CustomField7))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField7"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField7"
                        End If
                        If mySalesOrder.CustomField8 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField8", mySalesOrder.CustomField8))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField8"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField8"
                        End If
                        If mySalesOrder.CustomField9 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField9", mySalesOrder.CustomField9))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField9"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField9"
                        End If
                        If mySalesOrder.CustomField10 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField10", mySalesOrder.CustomField10))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField10"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField10"
                        End If
                        If mySalesOrder.CustomField11 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField11", mySalesOrder.CustomField11))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField11"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField11"
                        End If
                        If mySalesOrder.CustomField12 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField12", mySalesOrder.CustomField12))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField12"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField12"
                        End If
                        If mySalesOrder.CustomField13 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField13", mySalesOrder.CustomField13))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField13"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField13"
                        End If
                        If mySalesOrder.CustomField14 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField14", mySalesOrder.CustomField14))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField14"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField14"
                        End If
                        If mySalesOrder.CustomField15 <> "" Then
                            .Parameters.Add(New OracleParameter("CustomField15", mySalesOrder.CustomField15))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField15"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField15"
                        End If
                        ' UserData is the last column in the insert. Unlike the update branch,
                        ' there is no LSData entry anywhere in this list.
                        If mySalesOrder.UserData <> "" Then
                            ' UserData is the last optional column on insert. With every field
                            ' filled, it is the eighty-first entry, after TxnID, sixty-four
                            ' standard fields and fifteen custom fields.
                            .Parameters.Add(New OracleParameter("UserData", mySalesOrder.UserData))
                            strSQLInsertPart1 = strSQLInsertPart1 & ",UserData"
                            strSQLInsertPart2 = strSQLInsertPart2 & ",:UserData"
                        End If
                        ' Example: an order with only TxnID, TxnDate and TotalAmount filled
                        ' produces INSERT INTO salesorder ( TxnID,TxnDate,TotalAmount ) VALUES (
                        ' :TxnID,:TxnDate,:TotalAmount ), with three parameters added in that
                        ' order. Columns that are not named take their table defaults.
                        strSQL = strSQL & strSQLInsertPart1.TrimStart(","c) & " ) VALUES ( " & strSQLInsertPart2.TrimStart(","c) & " )"
                        ' The insert runs on oConnOracle, the same connection the count used, so
                        ' both statements for an order go to the same database.
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = strSQL
                    End With
                    ' A rejected insert, such as one that breaks a table constraint, throws here.
                    ' gRowsAdded is then skipped, and the Catch logs the complete INSERT text with
                    ' its placeholders.
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                    ' Counted only after the insert returns, so a failed order adds to gRecordSent
                    ' but not to gRowsAdded.
                    gRowsAdded += 1
                End If

            Catch ex As Exception
                ' The log line carries the sales order's TxnID and the SQL text built so far. That
                ' is the full statement if ExecuteNonQuery failed, a partial one if a conversion
                ' threw first, and empty if the existence check failed. Bound values never appear
                ' in the text, only their placeholders. The loop then continues with the next
                ' order, so one bad order does not stop the rest.
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
                ' String concatenation with + treats a Nothing TxnID as empty, so the message is
                ' still built when the order has no TxnID.
                glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" + mySalesOrder.TxnID + ". " + strSQL + " " + ex.Message, gMyName, False)
                ' NewError is passed only TableNameQB and the exception message. The TxnID and the
                ' SQL text are recorded only in the log entry above.
                NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
            End Try
        Next
        ' Child tables are written only after every header row has been tried. There are three
        ' separate passes over the same list: linked transactions, then direct lines, then item
        ' groups with their lines. A child pass does not check whether the order's own header row
        ' was written, so an order whose header failed above can still get child rows here.
        If gSupportSubTablesPopulate = True Then
            ' This loop walks the same list again from the start. Every order is visited,
            ' including those whose header row failed in the loop above.
            For Each mySalesOrder As SalesOrder In _salesOrderList
                ' An order with no linked transactions gets only the delete, in the Else branch
                ' below. Rows already stored for it in linkedtxnret are removed, and cancel is
                ' not checked for that order in this pass.
                If mySalesOrder.linkedTxnList.Count > 0 Then
                    ' Each order has its own Try in this pass. A failure in one order's linked
                    ' transactions is logged, and the next order is still processed.
                    Try
                        ' In the child passes, cancel is checked only for orders that have rows in
                        ' the list being written, and only once per order, not once per row.
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            ' Leaving here skips the direct-line and item-group passes for every
                            ' order. Linked transactions of the orders earlier in the list have
                            ' already been rewritten by then.
                            Exit Sub
                        End If
                        ' The delete runs inside the Try, before any insert for this order, and
                        ' uses the order's TxnID. If the delete throws, none of this order's
                        ' linked transactions are inserted. If an insert below throws, nothing in
                        ' the Catch restores what the delete removed.
                        DeleteChildRecordFromDB("linkedtxnret", mySalesOrder.TxnID)
                        ' This status text is raised once per order that has linked transactions.
                        ' Orders that take the delete-only branch raise no status at all in this
                        ' pass.
                        RaiseEvent StatusEvent("Sending to database: LinkedTxn")
                        ' Update database.  Loop through the record set returned and update the database.
                        Dim cc1 As Long = 0
                        ' cc1 and cc2 restart for every order, so RecordEvent in this pass reports
                        ' the position within this order's linked transactions, not within the
                        ' whole run.
                        Dim cc2 As Long = mySalesOrder.linkedTxnList.Count
                        For Each myLinkedTxn As LinkedTxn In mySalesOrder.linkedTxnList
                            ' cc1 is incremented before RecordEvent, so progress starts at 1. For
                            ' example, three linked transactions report 1 of 3, 2 of 3 and 3 of 3.
                            cc1 = cc1 + 1
                            RaiseEvent RecordEvent(cc1, cc2)
                            ' Both halves and strSQL are reset for every linked transaction, so
                            ' each INSERT names only the non-empty fields of that one row.
                            strSQLInsertPart1 = ""
                            strSQLInsertPart2 = ""
                            strSQL = "INSERT INTO linkedtxnret ( "
                            ' Each linked transaction gets its own command object, which is
                            ' disposed after it runs. The field then holds the next one.
                            commandOracle = New OracleCommand
                            With commandOracle
                                .Parameters.Clear()
                                ' The linked transaction's TxnID goes first and has no leading
                                ' comma in either list; a leading comma is trimmed.
                                If myLinkedTxn.TxnID <> "" Then
                                    ' This TxnID comes from myLinkedTxn. It is separate from the
                                    ' sales order's TxnID, which is used only for the delete and
                                    ' the log.
                                    .Parameters.Add(New OracleParameter("TxnID", myLinkedTxn.TxnID))
                                    strSQLInsertPart1 = strSQLInsertPart1 & "TxnID"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ":TxnID"
                                End If
                                If myLinkedTxn.TxnType <> "" Then
                                    ' TxnType and LinkType are bound as text with no conversion.
                                    .Parameters.Add(New OracleParameter("TxnType", myLinkedTxn.TxnType))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",TxnType"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:TxnType"
                                End If
                                If myLinkedTxn.TxnDate <> "" Then
                                    ' The TxnDate of a linked transaction goes through
                                    ' Convert.ToDateTime with the current culture. A date that
                                    ' does not parse stops this linked transaction and the rest of
                                    ' this order's list.
                                    .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(myLinkedTxn.TxnDate)))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",TxnDate"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:TxnDate"
                                End If
                                If myLinkedTxn.RefNumber <> "" Then
                                    .Parameters.Add(New OracleParameter("RefNumber", myLinkedTxn.RefNumber))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",RefNumber"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:RefNumber"
                                End If
                                If myLinkedTxn.LinkType <> "" Then
                                    .Parameters.Add(New OracleParameter("LinkType", myLinkedTxn.LinkType))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",LinkType"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:LinkType"
                                End If
                                If myLinkedTxn.Amount <> "" Then
                                    ' Amount is parsed with the invariant culture, so 250.00
                                    ' becomes 250.00. A value that fails to parse ends this
                                    ' order's linked-transaction inserts at this row.
                                    .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(myLinkedTxn.Amount, Globalization.CultureInfo.InvariantCulture)))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",Amount"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:Amount"
                                End If
                                ' The parent key is taken from the linked-transaction object
                                ' itself. mySalesOrder.TxnID is used in this pass only for the
                                ' delete and the log.
                                If myLinkedTxn.PARENT_IDKEY <> "" Then
                                    ' PARENT_IDKEY is written only when set. A linked transaction
                                    ' without one is inserted with the column default in that
                                    ' column.
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", myLinkedTxn.PARENT_IDKEY))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",PARENT_IDKEY"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:PARENT_IDKEY"
                                End If
                                ' A SeqNum of -1 is treated as absent and the column is left out.
                                ' Any other value, including 0, is written. The value is bound as
                                ' its string form, so if the column is numeric, Oracle does the
                                ' conversion.
                                If myLinkedTxn.SeqNum <> -1 Then
                                    ' SeqNum is bound in text form, so 4 goes in as "4". Values
                                    ' below -1 also pass the test and are written; for example, -2
                                    ' goes in as "-2".
                                    .Parameters.Add(New OracleParameter("SeqNum", myLinkedTxn.SeqNum.ToString))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",SeqNum"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:SeqNum"
                                End If
                                ' Example: a linked transaction with TxnID, TxnType, Amount and a
                                ' SeqNum of 0 gives INSERT INTO linkedtxnret (
                                ' TxnID,TxnType,Amount,SeqNum ) VALUES (
                                ' :TxnID,:TxnType,:Amount,:SeqNum ). The 0 is written because only
                                ' -1 is left out.
                                strSQL = strSQL & strSQLInsertPart1.TrimStart(","c) & " ) VALUES ( " & strSQLInsertPart2.TrimStart(","c) & " )"
                                ' Each linked transaction runs on oConnOracle, the same connection
                                ' as the header statements. A linkedtxnret row can hold up to
                                ' eight bound values.
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = strSQL
                            End With
                            ' Each linked transaction is its own statement. If one fails, control
                            ' leaves the inner loop for the Catch, so later linked transactions of
                            ' the same order are not inserted, while the ones before it have
                            ' already been executed. The pass then moves on to the next order.
                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()
                        Next
                    Catch ex As Exception
                        ' The TxnID logged is the sales order's, not the linked transaction's, and
                        ' strSQL holds the child statement that was being built or run when the
                        ' failure happened.
                        If commandOracle IsNot Nothing Then commandOracle.Dispose()
                        ' The message has the same shape in all four Catch blocks. The table named
                        ' in strSQL is what shows which pass failed.
                        glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" + mySalesOrder.TxnID + ". " + strSQL + " " + ex.Message, gMyName, False)
                        ' NewError receives the same arguments in every Catch in this method, so
                        ' the failures it records do not say which pass produced them.
                        NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
                    End Try
                Else
                    ' This delete is outside any Try. An exception thrown by it is not handled in
                    ' this method: it leaves OraclePopulate, and the remaining orders and passes
                    ' are not processed.
                    DeleteChildRecordFromDB("linkedtxnret", mySalesOrder.TxnID)
                End If
            Next
            ' The direct-line pass starts only after the linked-transaction pass has visited every
            ' order in the list.
            For Each mySalesOrder As SalesOrder In _salesOrderList
                ' An order with no direct lines gets only the delete in this pass, so any lines
                ' already stored under its TxnID are removed.
                If mySalesOrder.salesOrderLineRetList.Count > 0 Then
                    ' As in the previous pass, one Try covers one order, so a failing order does
                    ' not stop the lines of the orders after it.
                    Try
                        ' Cancel is checked once per order that has direct lines. Once an order's
                        ' lines start, all of them run unless one throws.
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            Exit Sub
                        End If
                        ' Same pattern as the linked-transaction pass: the order's direct lines
                        ' are deleted by its TxnID, then reinserted one statement at a time inside
                        ' a single Try.
                        DeleteChildRecordFromDB("salesorderlineret", mySalesOrder.TxnID)
                        ' The status is raised after the delete and before the first line, once
                        ' for each order that has lines.
                        RaiseEvent StatusEvent("Sending to database: SalesOrderLineRet")
                        ' Update database.  Loop through the record set returned and update the database.
                        Dim cc1 As Long = 0
                        ' Progress in this pass counts the direct lines of one order and restarts
                        ' at the next order.
                        Dim cc2 As Long = mySalesOrder.salesOrderLineRetList.Count
                        ' Lines are inserted in list order. SeqNum, when present, comes from each
                        ' line object and is not derived from the position in this loop.
                        For Each mySalesOrderLineRet As SalesOrderLineRet In mySalesOrder.salesOrderLineRetList
                            ' cc1 restarts for each order. An order with five lines reports 1 of 5
                            ' through 5 of 5, and the next order starts again at 1.
                            cc1 = cc1 + 1
                            RaiseEvent RecordEvent(cc1, cc2)
                            strSQLInsertPart1 = ""
                            strSQLInsertPart2 = ""
                            ' The direct-line inserts target salesorderlineret, the same table
                            ' that the item-group pass later fills with group lines.
                            strSQL = "INSERT INTO salesorderlineret ( "
                            commandOracle = New OracleCommand
                            With commandOracle
                                .Parameters.Clear()
                                If mySalesOrderLineRet.TxnLineID <> "" Then
                                    ' TxnLineID is the first entry and has no leading comma. When
                                    ' it is empty, the trim removes the comma from whichever field
                                    ' comes next.
                                    .Parameters.Add(New OracleParameter("TxnLineID", mySalesOrderLineRet.TxnLineID))
                                    strSQLInsertPart1 = strSQLInsertPart1 & "TxnLineID"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ":TxnLineID"
                                End If
                                If mySalesOrderLineRet.ItemRef_ListID <> "" Then
                                    ' Each half of the item reference is optional. A line carrying
                                    ' only ItemRef_FullName is inserted with the ListID column at
                                    ' its default.
                                    .Parameters.Add(New OracleParameter("ItemRef_ListID", mySalesOrderLineRet.ItemRef_ListID))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",ItemRef_ListID"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:ItemRef_ListID"
                                End If
                                If mySalesOrderLineRet.ItemRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemRef_FullName", mySalesOrderLineRet.ItemRef_FullName))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",ItemRef_FullName"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:ItemRef_FullName"
                                End If
                                ' The source field is Desc, but the column and the placeholder are
                                ' Description. The parameter name only has to match the
                                ' placeholder for readability, since binding is by position.
                                If mySalesOrderLineRet.Desc <> "" Then
                                    .Parameters.Add(New OracleParameter("Description", mySalesOrderLineRet.Desc))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",Description"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:Description"
                                End If
                                If mySalesOrderLineRet.Quantity <> "" Then
                                    ' Quantity, Rate, RatePercent, Amount and Invoiced all go
                                    ' through Convert.ToDecimal. A value that will not parse ends
                                    ' this order's line pass at that line, and the lines after it
                                    ' are not inserted.
                                    .Parameters.Add(New OracleParameter("Quantity", Convert.ToDecimal(mySalesOrderLineRet.Quantity, Globalization.CultureInfo.InvariantCulture)))
                                    ' Example: a Quantity of 2.5 becomes the decimal 2.5. A line
                                    ' can carry up to five decimal fields: Quantity, Rate,
                                    ' RatePercent, Amount and Invoiced.
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",Quantity"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:Quantity"
                                End If
                                If mySalesOrderLineRet.UnitOfMeasure <> "" Then
                                    ' UnitOfMeasure is bound as text.
                                    .Parameters.Add(New OracleParameter("UnitOfMeasure", mySalesOrderLineRet.UnitOfMeasure))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",UnitOfMeasure"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:UnitOfMeasure"
                                End If
                                If mySalesOrderLineRet.OverrideUOMSetRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("OverrideUOMSetRef_ListID", mySalesOrderLineRet.OverrideUOMSetRef_ListID))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",OverrideUOMSetRef_ListID"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:OverrideUOMSetRef_ListID"
                                End If
                                If mySalesOrderLineRet.OverrideUOMSetRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("OverrideUOMSetRef_FullName", mySalesOrderLineRet.OverrideUOMSetRef_FullName))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",OverrideUOMSetRef_FullName"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:OverrideUOMSetRef_FullName"
                                End If
                                If mySalesOrderLineRet.Rate <> "" Then
                                    ' Rate and RatePercent are separate columns with separate
                                    ' tests. A line can carry both, either or neither, and each is
                                    ' parsed on its own.
                                    .Parameters.Add(New OracleParameter("Rate", Convert.ToDecimal(mySalesOrderLineRet.Rate, Globalization.CultureInfo.InvariantCulture)))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",Rate"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:Rate"
                                End If
                                If mySalesOrderLineRet.RatePercent <> "" Then
                                    .Parameters.Add(New OracleParameter("RatePercent", Convert.ToDecimal(mySalesOrderLineRet.RatePercent, Globalization.CultureInfo.InvariantCulture)))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",RatePercent"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:RatePercent"
                                End If
                                If mySalesOrderLineRet.ClassRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("ClassRef_ListID", mySalesOrderLineRet.ClassRef_ListID))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",ClassRef_ListID"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:ClassRef_ListID"
                                End If
                                If mySalesOrderLineRet.ClassRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("ClassRef_FullName", mySalesOrderLineRet.ClassRef_FullName))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",ClassRef_FullName"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:ClassRef_FullName"
                                End If
                                If mySalesOrderLineRet.Amount <> "" Then
                                    ' Amount on a line is taken as supplied and is not computed
                                    ' from Quantity and Rate. A line with Quantity 2, Rate 10.00
                                    ' and Amount 25.00 stores 25.00.
                                    .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(mySalesOrderLineRet.Amount, Globalization.CultureInfo.InvariantCulture)))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",Amount"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:Amount"
                                End If
                                If mySalesOrderLineRet.InvSiteRef_ListID <> "" Then
                                    ' The inventory site and the location within it are two
                                    ' independent optional pairs. A line can name a site with no
                                    ' location.
                                    .Parameters.Add(New OracleParameter("InvSiteRef_ListID", mySalesOrderLineRet.InvSiteRef_ListID))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",InvSiteRef_ListID"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:InvSiteRef_ListID"
                                End If
                                If mySalesOrderLineRet.InvSiteRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("InvSiteRef_FullName", mySalesOrderLineRet.InvSiteRef_FullName))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",InvSiteRef_FullName"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:InvSiteRef_FullName"
                                End If
                                If mySalesOrderLineRet.InvSiteLocRef_ListID <> "" Then
                                    .Parameters.Add(New OracleParameter("InvSiteLocRef_ListID", mySalesOrderLineRet.InvSiteLocRef_ListID))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",InvSiteLocRef_ListID"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:InvSiteLocRef_ListID"
                                End If
                                If mySalesOrderLineRet.InvSiteLocRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("InvSiteLocRef_FullName", mySalesOrderLineRet.InvSiteLocRef_FullName))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",InvSiteLocRef_FullName"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:InvSiteLocRef_FullName"
                                End If
                                If mySalesOrderLineRet.SerialNumber <> "" Then
                                    ' SerialNumber and LotNumber are bound as text, with no check
                                    ' that they belong to the item named on the line.
                                    .Parameters.Add(New OracleParameter("SerialNumber", mySalesOrderLineRet.SerialNumber))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",SerialNumber"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:SerialNumber"
                                End If
                                If mySalesOrderLineRet.LotNumber <> "" Then
                                    .Parameters.Add(New OracleParameter("LotNumber", mySalesOrderLineRet.LotNumber))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",LotNumber"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:LotNumber"
                                End If
                                If mySalesOrderLineRet.SalesTaxCodeRef_ListID <> "" Then
                                    ' The line's tax code pair is separate from the order-level
                                    ' CustSalesTaxCodeRef pair. Each line stores its own.
                                    .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", mySalesOrderLineRet.SalesTaxCodeRef_ListID))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",SalesTaxCodeRef_ListID"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:SalesTaxCodeRef_ListID"
                                End If
                                If mySalesOrderLineRet.SalesTaxCodeRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", mySalesOrderLineRet.SalesTaxCodeRef_FullName))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",SalesTaxCodeRef_FullName"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:SalesTaxCodeRef_FullName"
                                End If
                                If mySalesOrderLineRet.Invoiced <> "" Then
                                    ' Invoiced is converted to a decimal, while IsManuallyClosed
                                    ' just below is bound as text.
                                    .Parameters.Add(New OracleParameter("Invoiced", Convert.ToDecimal(mySalesOrderLineRet.Invoiced, Globalization.CultureInfo.InvariantCulture)))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",Invoiced"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:Invoiced"
                                End If
                                If mySalesOrderLineRet.IsManuallyClosed <> "" Then
                                    ' IsManuallyClosed on a line is bound as text, the same as on
                                    ' the order header.
                                    .Parameters.Add(New OracleParameter("IsManuallyClosed", mySalesOrderLineRet.IsManuallyClosed))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",IsManuallyClosed"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:IsManuallyClosed"
                                End If
                                If mySalesOrderLineRet.Other1 <> "" Then
                                    ' Other1 and Other2 are free text with no conversion or length
                                    ' check in this method.
                                    .Parameters.Add(New OracleParameter("Other1", mySalesOrderLineRet.Other1))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",Other1"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:Other1"
                                End If
                                If mySalesOrderLineRet.Other2 <> "" Then
                                    .Parameters.Add(New OracleParameter("Other2", mySalesOrderLineRet.Other2))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",Other2"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:Other2"
                                End If
                                If mySalesOrderLineRet.CustomField1 <> "" Then
                                    ' The fifteen custom fields of a line follow the same
                                    ' per-field rule as the header's custom fields.
                                    .Parameters.Add(New OracleParameter("CustomField1", mySalesOrderLineRet.CustomField1))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField1"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField1"
                                End If
                                If mySalesOrderLineRet.CustomField2 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField2", mySalesOrderLineRet.CustomField2))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField2"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField2"
                                End If
                                If mySalesOrderLineRet.CustomField3 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField3", mySalesOrderLineRet.CustomField3))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField3"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField3"
                                End If
                                If mySalesOrderLineRet.CustomField4 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField4", mySalesOrderLineRet.CustomField4))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField4"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField4"
                                End If
                                If mySalesOrderLineRet.CustomField5 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField5", mySalesOrderLineRet.CustomField5))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField5"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField5"
                                End If
                                If mySalesOrderLineRet.CustomField6 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField6", mySalesOrderLineRet.CustomField6))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField6"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField6"
                                End If
                                If mySalesOrderLineRet.CustomField7 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField7", mySalesOrderLineRet.CustomField7))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField7"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField7"
                                End If
                                If mySalesOrderLineRet.CustomField8 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField8", mySalesOrderLineRet.CustomField8))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField8"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField8"
                                End If
                                If mySalesOrderLineRet.CustomField9 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField9", mySalesOrderLineRet.CustomField9))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField9"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField9"
                                End If
                                If mySalesOrderLineRet.CustomField10 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField10", mySalesOrderLineRet.CustomField10))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField10"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField10"
                                End If
                                If mySalesOrderLineRet.CustomField11 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField11", mySalesOrderLineRet.CustomField11))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField11"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField11"
                                End If
                                If mySalesOrderLineRet.CustomField12 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField12", mySalesOrderLineRet.CustomField12))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField12"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField12"
                                End If
                                If mySalesOrderLineRet.CustomField13 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField13", mySalesOrderLineRet.CustomField13))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField13"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField13"
                                End If
                                If mySalesOrderLineRet.CustomField14 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField14", mySalesOrderLineRet.CustomField14))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField14"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField14"
                                End If
                                If mySalesOrderLineRet.CustomField15 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField15", mySalesOrderLineRet.CustomField15))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField15"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField15"
                                End If
                                If mySalesOrderLineRet.PARENT_IDKEY <> "" Then
                                    ' The line's PARENT_IDKEY comes from the line object and not
                                    ' from the sales order being processed.
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", mySalesOrderLineRet.PARENT_IDKEY))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",PARENT_IDKEY"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:PARENT_IDKEY"
                                End If
                                ' GroupPARENT_IDKEY is written only when set. Lines that come
                                ' straight from the order and lines that come from an item group
                                ' both reach salesorderlineret through this same column list.
                                If mySalesOrderLineRet.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("GroupPARENT_IDKEY", mySalesOrderLineRet.GroupPARENT_IDKEY))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",GroupPARENT_IDKEY"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:GroupPARENT_IDKEY"
                                End If
                                If mySalesOrderLineRet.SeqNum <> -1 Then
                                    ' SeqNum follows the same -1 rule as linked transactions, so a
                                    ' line with SeqNum 0 is written with 0.
                                    .Parameters.Add(New OracleParameter("SeqNum", mySalesOrderLineRet.SeqNum.ToString))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",SeqNum"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:SeqNum"
                                End If
                                ' Example, with SeqNum at -1: a line with only ItemRef_ListID,
                                ' Quantity and Amount gives INSERT INTO salesorderlineret (
                                ' ItemRef_ListID,Quantity,Amount ) VALUES (
                                ' :ItemRef_ListID,:Quantity,:Amount ). A line with every field set
                                ' names forty-three columns.
                                strSQL = strSQL & strSQLInsertPart1.TrimStart(","c) & " ) VALUES ( " & strSQLInsertPart2.TrimStart(","c) & " )"
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = strSQL
                            End With
                            ' No transaction is started in this method, and ODP.NET commits each
                            ' statement on its own when none is active. Lines inserted before a
                            ' failing line therefore stay in the table.
                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()
                        Next
                    Catch ex As Exception
                        If commandOracle IsNot Nothing Then commandOracle.Dispose()
                        ' The TxnID logged is the sales order's, and strSQL holds the line insert
                        ' that was being built or run.
                        glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" + mySalesOrder.TxnID + ". " + strSQL + " " + ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
                    End Try
                Else
                    ' Like the delete-only branch of the linked pass, this delete runs outside any
                    ' Try, so an exception from it leaves the method.
                    DeleteChildRecordFromDB("salesorderlineret", mySalesOrder.TxnID)
                End If
            Next
            ' Item groups are written after the direct lines. Both this pass and the line pass
            ' above insert into salesorderlineret, so swapping the order of the passes changes
            ' which rows already exist when each delete runs.
            For Each mySalesOrder As SalesOrder In _salesOrderList
                ' An order with no item groups gets only the group-row delete, in the Else
                ' branch, not the per-group line delete below. Its stored group rows are removed,
                ' but lines already stored under its old groups are left as they were.
                If mySalesOrder.salesOrderLineGroupRetList.Count > 0 Then
                    ' One Try per order covers its group rows, the per-group line deletes and the
                    ' group line inserts.
                    Try
                        If gCancel Then
                            RaiseEvent CancelEvent()
                            ' Leaving here skips the item groups of this order and of every later
                            ' order. Groups of the orders before it are already written.
                            Exit Sub
                        End If
                        ' Group rows are deleted by the order's TxnID before they are reinserted.
                        ' Each group's own lines are handled separately, after the group row is
                        ' written.
                        DeleteChildRecordFromDB("salesorderlinegroupret", mySalesOrder.TxnID)
                        ' Raised once per order that has item groups, after the group-row delete.
                        RaiseEvent StatusEvent("Sending to database: SalesOrderLineGroupRet")
                        ' Update database.  Loop through the record set returned and update the database.
                        Dim cc1 As Long = 0
                        ' cc2 counts groups only. An order with two groups of four lines each
                        ' reports 1 of 2 and then 2 of 2.
                        Dim cc2 As Long = mySalesOrder.salesOrderLineGroupRetList.Count
                        For Each mySalesOrderLineGroupRet As SalesOrderLineGroupRet In mySalesOrder.salesOrderLineGroupRetList
                            cc1 = cc1 + 1
                            ' Progress here counts groups only; the lines inside each group raise
                            ' no RecordEvent.
                            RaiseEvent RecordEvent(cc1, cc2)
                            strSQLInsertPart1 = ""
                            strSQLInsertPart2 = ""
                            ' Each group row is its own INSERT into salesorderlinegroupret, built
                            ' from at most twenty-five fields.
                            strSQL = "INSERT INTO salesorderlinegroupret ( "
                            commandOracle = New OracleCommand
                            With commandOracle
                                .Parameters.Clear()
                                ' The group's TxnLineID is the first column, and it is also the
                                ' key passed to the delete that clears this group's lines below.
                                If mySalesOrderLineGroupRet.TxnLineID <> "" Then
                                    ' An empty TxnLineID leaves the column out of the group row
                                    ' and is also passed, unchanged, to the line delete after the
                                    ' group insert.
                                    .Parameters.Add(New OracleParameter("TxnLineID", mySalesOrderLineGroupRet.TxnLineID))
                                    strSQLInsertPart1 = strSQLInsertPart1 & "TxnLineID"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ":TxnLineID"
                                End If
                                If mySalesOrderLineGroupRet.ItemGroupRef_ListID <> "" Then
                                    ' Each half of the item-group reference is optional, like the
                                    ' other reference pairs.
                                    .Parameters.Add(New OracleParameter("ItemGroupRef_ListID", mySalesOrderLineGroupRet.ItemGroupRef_ListID))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",ItemGroupRef_ListID"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:ItemGroupRef_ListID"
                                End If
                                If mySalesOrderLineGroupRet.ItemGroupRef_FullName <> "" Then
                                    .Parameters.Add(New OracleParameter("ItemGroupRef_FullName", mySalesOrderLineGroupRet.ItemGroupRef_FullName))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",ItemGroupRef_FullName"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:ItemGroupRef_FullName"
                                End If
                                If mySalesOrderLineGroupRet.Desc <> "" Then
                                    .Parameters.Add(New OracleParameter("Description", mySalesOrderLineGroupRet.Desc))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",Description"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:Description"
                                End If
                                If mySalesOrderLineGroupRet.Quantity <> "" Then
                                    ' The group Quantity is parsed with the invariant culture, so
                                    ' 3 becomes 3 and 1.5 becomes 1.5.
                                    .Parameters.Add(New OracleParameter("Quantity", Convert.ToDecimal(mySalesOrderLineGroupRet.Quantity, Globalization.CultureInfo.InvariantCulture)))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",Quantity"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:Quantity"
                                End If
                                ' IsPrintItemsInGroup is bound as text, like the other flag
                                ' fields.
                                If mySalesOrderLineGroupRet.IsPrintItemsInGroup <> "" Then
                                    .Parameters.Add(New OracleParameter("IsPrintItemsInGroup", mySalesOrderLineGroupRet.IsPrintItemsInGroup))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",IsPrintItemsInGroup"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:IsPrintItemsInGroup"
                                End If
                                If mySalesOrderLineGroupRet.TotalAmount <> "" Then
                                    ' The group TotalAmount is taken as supplied. It is not summed
                                    ' here from the group's lines.
                                    .Parameters.Add(New OracleParameter("TotalAmount", Convert.ToDecimal(mySalesOrderLineGroupRet.TotalAmount, Globalization.CultureInfo.InvariantCulture)))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",TotalAmount"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:TotalAmount"
                                End If
                                If mySalesOrderLineGroupRet.CustomField1 <> "" Then
                                    ' A group has its own fifteen custom fields, separate from
                                    ' those of its lines.
                                    .Parameters.Add(New OracleParameter("CustomField1", mySalesOrderLineGroupRet.CustomField1))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField1"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField1"
                                End If
                                If mySalesOrderLineGroupRet.CustomField2 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField2", mySalesOrderLineGroupRet.CustomField2))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField2"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField2"
                                End If
                                If mySalesOrderLineGroupRet.CustomField3 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField3", mySalesOrderLineGroupRet.CustomField3))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField3"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField3"
                                End If
                                If mySalesOrderLineGroupRet.CustomField4 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField4", mySalesOrderLineGroupRet.CustomField4))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField4"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField4"
                                End If
                                If mySalesOrderLineGroupRet.CustomField5 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField5", mySalesOrderLineGroupRet.CustomField5))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField5"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField5"
                                End If
                                If mySalesOrderLineGroupRet.CustomField6 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField6", mySalesOrderLineGroupRet.CustomField6))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField6"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField6"
                                End If
                                If mySalesOrderLineGroupRet.CustomField7 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField7", mySalesOrderLineGroupRet.CustomField7))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField7"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField7"
                                End If
                                If mySalesOrderLineGroupRet.CustomField8 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField8", mySalesOrderLineGroupRet.CustomField8))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField8"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField8"
                                End If
                                If mySalesOrderLineGroupRet.CustomField9 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField9", mySalesOrderLineGroupRet.CustomField9))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField9"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField9"
                                End If
                                If mySalesOrderLineGroupRet.CustomField10 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField10", mySalesOrderLineGroupRet.CustomField10))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField10"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField10"
                                End If
                                If mySalesOrderLineGroupRet.CustomField11 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField11", mySalesOrderLineGroupRet.CustomField11))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField11"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField11"
                                End If
                                If mySalesOrderLineGroupRet.CustomField12 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField12", mySalesOrderLineGroupRet.CustomField12))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField12"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField12"
                                End If
                                If mySalesOrderLineGroupRet.CustomField13 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField13", mySalesOrderLineGroupRet.CustomField13))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField13"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField13"
                                End If
                                If mySalesOrderLineGroupRet.CustomField14 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField14", mySalesOrderLineGroupRet.CustomField14))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField14"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField14"
                                End If
                                If mySalesOrderLineGroupRet.CustomField15 <> "" Then
                                    .Parameters.Add(New OracleParameter("CustomField15", mySalesOrderLineGroupRet.CustomField15))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField15"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField15"
                                End If
                                If mySalesOrderLineGroupRet.PARENT_IDKEY <> "" Then
                                    ' The group row can carry both PARENT_IDKEY and
                                    ' GroupPARENT_IDKEY, each written only when set.
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY", mySalesOrderLineGroupRet.PARENT_IDKEY))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",PARENT_IDKEY"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:PARENT_IDKEY"
                                End If
                                If mySalesOrderLineGroupRet.GroupPARENT_IDKEY <> "" Then
                                    .Parameters.Add(New OracleParameter("GroupPARENT_IDKEY", mySalesOrderLineGroupRet.GroupPARENT_IDKEY))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",GroupPARENT_IDKEY"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:GroupPARENT_IDKEY"
                                End If
                                If mySalesOrderLineGroupRet.SeqNum <> -1 Then
                                    ' SeqNum is bound in text form and left out only at -1.
                                    .Parameters.Add(New OracleParameter("SeqNum", mySalesOrderLineGroupRet.SeqNum.ToString))
                                    strSQLInsertPart1 = strSQLInsertPart1 & ",SeqNum"
                                    strSQLInsertPart2 = strSQLInsertPart2 & ",:SeqNum"
                                End If
                                ' Example, with SeqNum at -1: a group with TxnLineID,
                                ' ItemGroupRef_FullName and Quantity gives INSERT INTO
                                ' salesorderlinegroupret (
                                ' TxnLineID,ItemGroupRef_FullName,Quantity ) VALUES (
                                ' :TxnLineID,:ItemGroupRef_FullName,:Quantity ).
                                strSQL = strSQL & strSQLInsertPart1.TrimStart(","c) & " ) VALUES ( " & strSQLInsertPart2.TrimStart(","c) & " )"
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = strSQL
                            End With

                            ' The group row is written before its lines, and both are inside the
                            ' same Try. A failure on any group or any group line ends the pass for
                            ' the rest of this order's groups.
                            commandOracle.ExecuteNonQuery()
                            ' The group command is disposed before the line delete and the line
                            ' inserts reuse the field.
                            commandOracle.Dispose()
                            'populate group sub table
                            DeleteChildRecordFromDB("salesorderlineret", mySalesOrderLineGroupRet.TxnLineID)
                            ' The lines inside a group are written with no RecordEvent and no
                            ' cancel check. Once a group starts, all its lines run to the end
                            ' unless one of them throws. The delete just above is keyed by the
                            ' group's TxnLineID, not the order's TxnID, and it runs for every
                            ' group even when the group has no lines.
                            For Each mySalesOrderLineRet As SalesOrderLineRet In mySalesOrderLineGroupRet.salesOrderLineRetList
                                ' Both halves and strSQL are reset for every group line, so the
                                ' log shows the line that failed.
                                strSQLInsertPart1 = ""
                                strSQLInsertPart2 = ""
                                strSQL = "INSERT INTO salesorderlineret ( "
                                ' Each group line gets a fresh command, disposed after it runs.
                                commandOracle = New OracleCommand
                                With commandOracle
                                    .Parameters.Clear()
                                    ' These inserts repeat the column list of the direct-line
                                    ' pass. A column added there has to be added here too, or
                                    ' lines that come from a group will not carry it.
                                    If mySalesOrderLineRet.TxnLineID <> "" Then
                                        .Parameters.Add(New OracleParameter("TxnLineID", mySalesOrderLineRet.TxnLineID))
                                        strSQLInsertPart1 = strSQLInsertPart1 & "TxnLineID"
                                        strSQLInsertPart2 = strSQLInsertPart2 & ":TxnLineID"
                                    End If
                                    If mySalesOrderLineRet.ItemRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("ItemRef_ListID", mySalesOrderLineRet.ItemRef_ListID))
                                        strSQLInsertPart1 = strSQLInsertPart1 & ",ItemRef_ListID"
                                        strSQLInsertPart2 = strSQLInsertPart2 & ",:ItemRef_ListID"
                                    End If
                                    If mySalesOrderLineRet.ItemRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("ItemRef_FullName", mySalesOrderLineRet.ItemRef_FullName))
                                        strSQLInsertPart1 = strSQLInsertPart1 & ",ItemRef_FullName"
                                        strSQLInsertPart2 = strSQLInsertPart2 & ",:ItemRef_FullName"
                                    End If
                                    If mySalesOrderLineRet.Desc <> "" Then
                                        .Parameters.Add(New OracleParameter("Description", mySalesOrderLineRet.Desc))
                                        strSQLInsertPart1 = strSQLInsertPart1 & ",Description"
                                        strSQLInsertPart2 = strSQLInsertPart2 & ",:Description"
                                    End If
                                    If mySalesOrderLineRet.Quantity <> "" Then
                                        ' Quantity of a group line uses the same invariant parse
                                        ' as a direct line.
                                        .Parameters.Add(New OracleParameter("Quantity", Convert.ToDecimal(mySalesOrderLineRet.Quantity, Globalization.CultureInfo.InvariantCulture)))
                                        strSQLInsertPart1 = strSQLInsertPart1 & ",Quantity"
                                        strSQLInsertPart2 = strSQLInsertPart2 & ",:Quantity"
                                    End If
                                    If mySalesOrderLineRet.UnitOfMeasure <> "" Then
                                        .Parameters.Add(New OracleParameter("UnitOfMeasure", mySalesOrderLineRet.UnitOfMeasure))
                                        strSQLInsertPart1 = strSQLInsertPart1 & ",UnitOfMeasure"
                                        strSQLInsertPart2 = strSQLInsertPart2 & ",:UnitOfMeasure"
                                    End If
                                    If mySalesOrderLineRet.OverrideUOMSetRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("OverrideUOMSetRef_ListID", mySalesOrderLineRet.OverrideUOMSetRef_ListID))
                                        strSQLInsertPart1 = strSQLInsertPart1 & ",OverrideUOMSetRef_ListID"
                                        strSQLInsertPart2 = strSQLInsertPart2 & ",:OverrideUOMSetRef_ListID"
                                    End If
                                    If mySalesOrderLineRet.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("OverrideUOMSetRef_FullName", mySalesOrderLineRet.OverrideUOMSetRef_FullName))
                                        strSQLInsertPart1 = strSQLInsertPart1 & ",OverrideUOMSetRef_FullName"
                                        strSQLInsertPart2 = strSQLInsertPart2 & ",:OverrideUOMSetRef_FullName"
                                    End If
                                    If mySalesOrderLineRet.Rate <> "" Then
                                        ' Rate of a group line is parsed on its own, with the same
                                        ' rules as on a direct line.
                                        .Parameters.Add(New OracleParameter("Rate", Convert.ToDecimal(mySalesOrderLineRet.Rate, Globalization.CultureInfo.InvariantCulture)))
                                        strSQLInsertPart1 = strSQLInsertPart1 & ",Rate"
                                        strSQLInsertPart2 = strSQLInsertPart2 & ",:Rate"
                                    End If
                                    If mySalesOrderLineRet.RatePercent <> "" Then
                                        .Parameters.Add(New OracleParameter("RatePercent", Convert.ToDecimal(mySalesOrderLineRet.RatePercent, Globalization.CultureInfo.InvariantCulture)))
                                        strSQLInsertPart1 = strSQLInsertPart1 & ",RatePercent"
                                        strSQLInsertPart2 = strSQLInsertPart2 & ",:RatePercent"
                                    End If
                                    If mySalesOrderLineRet.ClassRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("ClassRef_ListID", mySalesOrderLineRet.ClassRef_ListID))
                                        strSQLInsertPart1 = strSQLInsertPart1 & ",ClassRef_ListID"
                                        strSQLInsertPart2 = strSQLInsertPart2 & ",:ClassRef_ListID"
                                    End If
                                    If mySalesOrderLineRet.ClassRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("ClassRef_FullName", mySalesOrderLineRet.ClassRef_FullName))
                                        strSQLInsertPart1 = strSQLInsertPart1 & ",ClassRef_FullName"
                                        strSQLInsertPart2 = strSQLInsertPart2 & ",:ClassRef_FullName"
                                    End If
                                    If mySalesOrderLineRet.Amount <> "" Then
                                        ' Amount of a group line is stored as supplied.
                                        .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(mySalesOrderLineRet.Amount, Globalization.CultureInfo.InvariantCulture)))
                                        strSQLInsertPart1 = strSQLInsertPart1 & ",Amount"
                                        strSQLInsertPart2 = strSQLInsertPart2 & ",:Amount"
                                    End If
                                    If mySalesOrderLineRet.InvSiteRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("InvSiteRef_ListID", mySalesOrderLineRet.InvSiteRef_ListID))
                                        strSQLInsertPart1 = strSQLInsertPart1 & ",InvSiteRef_ListID"
                                        strSQLInsertPart2 = strSQLInsertPart2 & ",:InvSiteRef_ListID"
                                    End If
                                    If mySalesOrderLineRet.InvSiteRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("InvSiteRef_FullName", mySalesOrderLineRet.InvSiteRef_FullName))
                                        strSQLInsertPart1 = strSQLInsertPart1 & ",InvSiteRef_FullName"
                                        strSQLInsertPart2 = strSQLInsertPart2 & ",:InvSiteRef_FullName"
                                    End If
                                    If mySalesOrderLineRet.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("InvSiteLocRef_ListID", mySalesOrderLineRet.InvSiteLocRef_ListID))
                                        strSQLInsertPart1 = strSQLInsertPart1 & ",InvSiteLocRef_ListID"
                                        strSQLInsertPart2 = strSQLInsertPart2 & ",:InvSiteLocRef_ListID"
                                    End If
                                    If mySalesOrderLineRet.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("InvSiteLocRef_FullName", mySalesOrderLineRet.InvSiteLocRef_FullName))
                                        strSQLInsertPart1 = strSQLInsertPart1 & ",InvSiteLocRef_FullName"
                                        strSQLInsertPart2 = strSQLInsertPart2 & ",:InvSiteLocRef_FullName"
                                    End If
                                    If mySalesOrderLineRet.SerialNumber <> "" Then
                                        .Parameters.Add(New OracleParameter("SerialNumber", mySalesOrderLineRet.SerialNumber))
                                        strSQLInsertPart1 = strSQLInsertPart1 & ",SerialNumber"
                                        strSQLInsertPart2 = strSQLInsertPart2 & ",:SerialNumber"
                                    End If
                                    If mySalesOrderLineRet.LotNumber <> "" Then
                                        .Parameters.Add(New OracleParameter("LotNumber", mySalesOrderLineRet.LotNumber))
                                        strSQLInsertPart1 = strSQLInsertPart1 & ",LotNumber"
                                        strSQLInsertPart2 = strSQLInsertPart2 & ",:LotNumber"
                                    End If
                                    If mySalesOrderLineRet.SalesTaxCodeRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", mySalesOrderLineRet.SalesTaxCodeRef_ListID))
                                        strSQLInsertPart1 = strSQLInsertPart1 & ",SalesTaxCodeRef_ListID"
                                        strSQLInsertPart2 = strSQLInsertPart2 & ",:SalesTaxCodeRef_ListID"
                                    End If
                                    If mySalesOrderLineRet.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", mySalesOrderLineRet.SalesTaxCodeRef_FullName))
                                        strSQLInsertPart1 = strSQLInsertPart1 & ",SalesTaxCodeRef_FullName"
                                        strSQLInsertPart2 = strSQLInsertPart2 & ",:SalesTaxCodeRef_FullName"
                                    End If
                                    If mySalesOrderLineRet.Invoiced <> "" Then
                                        ' Invoiced is a decimal here too, as in the direct-line
                                        ' pass.
                                        .Parameters.Add(New OracleParameter("Invoiced", Convert.ToDecimal(mySalesOrderLineRet.Invoiced, Globalization.CultureInfo.InvariantCulture)))
                                        strSQLInsertPart1 = strSQLInsertPart1 & ",Invoiced"
                                        strSQLInsertPart2 = strSQLInsertPart2 & ",:Invoiced"
                                    End If
                                    If mySalesOrderLineRet.IsManuallyClosed <> "" Then
                                        .Parameters.Add(New OracleParameter("IsManuallyClosed", mySalesOrderLineRet.IsManuallyClosed))
                                        strSQLInsertPart1 = strSQLInsertPart1 & ",IsManuallyClosed"
                                        strSQLInsertPart2 = strSQLInsertPart2 & ",:IsManuallyClosed"
                                    End If
                                    If mySalesOrderLineRet.Other1 <> "" Then
                                        .Parameters.Add(New OracleParameter("Other1", mySalesOrderLineRet.Other1))
                                        strSQLInsertPart1 = strSQLInsertPart1 & ",Other1"
                                        strSQLInsertPart2 = strSQLInsertPart2 & ",:Other1"
                                    End If
                                    If mySalesOrderLineRet.Other2 <> "" Then
                                        .Parameters.Add(New OracleParameter("Other2", mySalesOrderLineRet.Other2))
                                        strSQLInsertPart1 = strSQLInsertPart1 & ",Other2"
                                        strSQLInsertPart2 = strSQLInsertPart2 & ",:Other2"
                                    End If
                                    If mySalesOrderLineRet.CustomField1 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField1", mySalesOrderLineRet.CustomField1))
                                        strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField1"
                                        strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField1"
                                    End If
                                    If mySalesOrderLineRet.CustomField2 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField2", mySalesOrderLineRet.CustomField2))
                                        strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField2"
                                        strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField2"
                                    End If
                                    If mySalesOrderLineRet.CustomField3 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField3", mySalesOrderLineRet.CustomField3))
                                        strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField3"
                                        strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField3"
                                    End If
                                    If mySalesOrderLineRet.CustomField4 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField4", mySalesOrderLineRet.CustomField4))
                                        strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField4"
                                        strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField4"
                                    End If
                                    If mySalesOrderLineRet.CustomField5 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField5", mySalesOrderLineRet.CustomField5))
                                        strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField5"
                                        strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField5"
                                    End If
                                    If mySalesOrderLineRet.CustomField6 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField6", mySalesOrderLineRet.CustomField6))
                                        strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField6"
                                        strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField6"
                                    End If
                                    If mySalesOrderLineRet.CustomField7 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField7", mySalesOrderLineRet.CustomField7))
                                        strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField7"
                                        strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField7"
                                    End If
                                    If mySalesOrderLineRet.CustomField8 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField8", mySalesOrderLineRet.CustomField8))
                                        strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField8"
                                        strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField8"
                                    End If
                                    If mySalesOrderLineRet.CustomField9 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField9", mySalesOrderLineRet.CustomField9))
                                        strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField9"
                                        strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField9"
                                    End If
                                    If mySalesOrderLineRet.CustomField10 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField10", mySalesOrderLineRet.CustomField10))
                                        strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField10"
                                        strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField10"
                                    End If
                                    If mySalesOrderLineRet.CustomField11 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField11", mySalesOrderLineRet.CustomField11))
                                        strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField11"
                                        strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField11"
                                    End If
                                    If mySalesOrderLineRet.CustomField12 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField12", mySalesOrderLineRet.CustomField12))
                                        strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField12"
                                        strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField12"
                                    End If
                                    If mySalesOrderLineRet.CustomField13 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField13", mySalesOrderLineRet.CustomField13))
                                        strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField13"
                                        strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField13"
                                    End If
                                    If mySalesOrderLineRet.CustomField14 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField14", mySalesOrderLineRet.CustomField14))
                                        strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField14"
                                        strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField14"
                                    End If
                                    If mySalesOrderLineRet.CustomField15 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField15", mySalesOrderLineRet.CustomField15))
                                        strSQLInsertPart1 = strSQLInsertPart1 & ",CustomField15"
                                        strSQLInsertPart2 = strSQLInsertPart2 & ",:CustomField15"
                                    End If
                                    If mySalesOrderLineRet.PARENT_IDKEY <> "" Then
                                        .Parameters.Add(New OracleParameter("PARENT_IDKEY", mySalesOrderLineRet.PARENT_IDKEY))
                                        strSQLInsertPart1 = strSQLInsertPart1 & ",PARENT_IDKEY"
                                        strSQLInsertPart2 = strSQLInsertPart2 & ",:PARENT_IDKEY"
                                    End If
                                    If mySalesOrderLineRet.GroupPARENT_IDKEY <> "" Then
                                        ' Nothing in this loop copies the group's TxnLineID into
                                        ' the line. GroupPARENT_IDKEY is whatever the line object
                                        ' holds.
                                        .Parameters.Add(New OracleParameter("GroupPARENT_IDKEY", mySalesOrderLineRet.GroupPARENT_IDKEY))
                                        strSQLInsertPart1 = strSQLInsertPart1 & ",GroupPARENT_IDKEY"
                                        strSQLInsertPart2 = strSQLInsertPart2 & ",:GroupPARENT_IDKEY"
                                    End If
                                    If mySalesOrderLineRet.SeqNum <> -1 Then
                                        ' SeqNum of a group line follows the same -1 rule, so 0 is
                                        ' written.
                                        .Parameters.Add(New OracleParameter("SeqNum", mySalesOrderLineRet.SeqNum.ToString))
                                        strSQLInsertPart1 = strSQLInsertPart1 & ",SeqNum"
                                        strSQLInsertPart2 = strSQLInsertPart2 & ",:SeqNum"
                                    End If
                                    ' Example: a group line with TxnLineID, ItemRef_ListID, Amount
                                    ' and a SeqNum of 2 gives INSERT INTO salesorderlineret (
                                    ' TxnLineID,ItemRef_ListID,Amount,SeqNum ) VALUES (
                                    ' :TxnLineID,:ItemRef_ListID,:Amount,:SeqNum ), with SeqNum
                                    ' bound as the string "2".
                                    strSQL = strSQL & strSQLInsertPart1.TrimStart(","c) & " ) VALUES ( " & strSQLInsertPart2.TrimStart(","c) & " )"
                                    .Connection = oConnOracle
                                    .CommandType = CommandType.Text
                                    .CommandText = strSQL
                                End With
                                ' Each statement commits on its own, so the group rows and lines
                                ' already written for this order stay in the table when a later
                                ' one throws.
                                commandOracle.ExecuteNonQuery()
                                commandOracle.Dispose()
                            Next
                        Next
                    Catch ex As Exception
                        ' strSQL here is whichever statement was built last: the group insert, or
                        ' one of the inserts for that group's lines. The TxnID is always the sales
                        ' order's.
                        If commandOracle IsNot Nothing Then commandOracle.Dispose()
                        ' The logged TxnID is the sales order's, even when the failing statement
                        ' belongs to a group line.
                        glog.LogEntry(gError, "Error Populating Oracle  db. TxnID:" + mySalesOrder.TxnID + ". " + strSQL + " " + ex.Message, gMyName, False)
                        ' NewError records this failure with the same arguments as the other
                        ' passes.
                        NewError(TableNameQB, "Populating Oracle  db", ex.Message, "")
                    End Try
                Else
                    ' This delete runs outside any Try, so an exception from it leaves the method
                    ' with the remaining orders unprocessed.
                    DeleteChildRecordFromDB("salesorderlinegroupret", mySalesOrder.TxnID)
                End If
            Next
        End If
    End Sub
End Class
