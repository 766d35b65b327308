Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports Oracle.ManagedDataAccess.Client
Imports MySql.Data.MySqlClient
Partial Public Class Invoices

#Region "Oracle Methods"
    ''' <summary>
    ''' Writes each invoice in the list to the invoice table. When sub-table support is on, it then
    ''' replaces the invoice's linked transactions, lines and line groups. The work runs in four
    ''' separate passes over the same list, so every header is written before any child row. A
    ''' failure on one invoice is logged and the loop moves on. A cancel request ends the whole
    ''' method, including any pass not yet started.
    ''' </summary>
    Private Sub OraclePopulate(ByVal _invoiceList As List(Of Invoice))
        ' These builders are shared by every statement in the method. Each is reset before a
        ' statement is built, because a missed reset would carry the previous row's columns into
        ' the next one.
        Dim mySelectQuery As String = ""
        ' mySQLQuery holds the complete text of whichever header or child statement is being
        ' built. The UPDATE appends its SET entries to it directly. Each INSERT assigns only its
        ' opening "INSERT INTO table ( " here and gets the column and placeholder lists in one
        ' concatenation at the end, after every optional column has been decided.
        Dim mySQLQuery As String = ""
        ' myWhat is the comma-separated column list of an INSERT, for example "TxnID,TxnDate".
        ' Only the insert paths read it. The UPDATE writes its column names straight into
        ' mySQLQuery, so text left here by an earlier insert has no effect on an update.
        Dim myWhat As String = ""
        ' myValues holds the colon-prefixed placeholders, such as ":TxnID,:TxnDate", one for each
        ' entry in myWhat. Both strings are appended inside the same If block, so the n-th column
        ' always meets the n-th placeholder. If a block appended only one of them, every later
        ' column would be paired with the wrong value.
        Dim myValues As String = ""
        ' Holds the row count from the lookup below and is only assigned when that lookup runs. A
        ' value above zero sends the invoice down the update path; anything else sends it to the
        ' insert path.
        Dim found As Object = 0
        ' First pass: header rows. Each invoice has its own Try, so an exception on one invoice
        ' does not stop the others.
        For Each invT1 As Invoice In _invoiceList
            ' The Try covers the cancel check, the progress events, the optional lookup and
            ' whichever write path is chosen. An exception from any of them, including a Convert
            ' call that cannot parse its text, lands in the Catch at the end of this loop body,
            ' where invT1 is still in scope for the log message.
            Try
                ' Cancellation is checked once per invoice, before any work on it. An invoice
                ' already being written finishes its statement first. Exit Sub also skips every
                ' child-row pass below.
                If gCancel = True Then
                    ' CancelEvent is raised before leaving so that listeners learn the run stopped
                    ' early. The invoice being checked is not counted, because gRecordSent is
                    ' incremented only in the Else branch below. The last RecordEvent therefore
                    ' shows the invoices reached before the cancel.
                    RaiseEvent CancelEvent()
                    ' Exit Sub inside a Try with no Finally leaves at once, and the Catch does not
                    ' run. The previous invoice's command was already disposed, either right after
                    ' it executed or in the Catch.
                    Exit Sub
                Else
                    ' Counted before the write is attempted, so invoices that later fail in the
                    ' Catch are included in the progress figure.
                    gRecordSent += 1
                    ' Each write path assigns its own prefix to mySQLQuery before appending, so
                    ' nothing reads this empty value. Clearing it here only stops the previous
                    ' invoice's text from lingering while the lookup runs.
                    mySQLQuery = ""
                    ' The status text is the same for every header; only the counts in the next
                    ' event change from invoice to invoice. RaiseEvent does nothing when no
                    ' handler is attached, so the method also runs without a listener.
                    RaiseEvent StatusEvent("Sending to database: Invoice")
                    ' gRecordSent is not reset in this method, so the reported position continues
                    ' from whatever value it held before the call. gtotalRecord is read as it
                    ' stands and never changed here. For example, starting from 0 with a total of
                    ' 10, the third invoice reports 3 of 10.
                    RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                    ' The existence lookup runs only under these settings or during a refresh.
                    ' When it is skipped, found is not reassigned for this invoice.
                    If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                        ' COUNT(*) always returns exactly one row, so ExecuteScalar yields a
                        ' number here, zero when no row matches.
                        mySelectQuery = "SELECT COUNT(*) FROM invoice WHERE TxnID = :TxnID"
                        ' The TxnID reaches the lookup as a bound parameter, not as text spliced
                        ' into the SQL, so its characters are passed to the database as data. A
                        ' new command is created on the shared connection for this single query.
                        commandOracle = New OracleCommand(mySelectQuery, oConnOracle)
                        ' With a single placeholder, positional and named binding give the same
                        ' result. The parameter name is written without the colon that the SQL
                        ' text puts in front of it.
                        commandOracle.Parameters.Add(New OracleParameter("TxnID", invT1.TxnID))
                        ' The count comes back boxed in an Object, so the comparison that follows
                        ' is resolved at run time.
                        found = commandOracle.ExecuteScalar
                        ' The lookup command is disposed as soon as its count has been read. This
                        ' happens before commandOracle is pointed at the UPDATE or INSERT command
                        ' built below.
                        commandOracle.Dispose()
                    End If
                    ' Any count above zero takes the update path, including a TxnID stored more
                    ' than once. The UPDATE then changes every row with that TxnID.
                    If found > 0 Then
                        ' Only non-empty fields go into SET, so an empty value leaves the stored
                        ' column as it was instead of clearing it. Every column after the first
                        ' carries its own leading comma.
                        mySQLQuery = "UPDATE invoice Set "
                        ' The command starts with no text and no connection. Both are attached
                        ' only after every parameter has been added and the SET list is complete.
                        commandOracle = New OracleCommand()
                        ' OracleCommand binds by position unless BindByName is set. Each
                        ' Parameters.Add below must therefore stay in the same order as its
                        ' placeholder in the text. Moving one block, or adding a column to the SQL
                        ' without its parameter at the same point, shifts every later value into
                        ' the wrong column.
                        With commandOracle
                            ' A newly created command has an empty parameter collection, so this
                            ' Clear removes nothing. From here on, the collection's order is
                            ' exactly the order of the Add calls below, and that is the order
                            ' positional binding uses.
                            .Parameters.Clear()
                            ' Date fields arrive as strings and are parsed with Convert.ToDateTime
                            ' under the current culture. An unparsable value throws before
                            ' anything is executed, so the Catch logs the invoice and no update is
                            ' made for it.
                            If invT1.TimeCreated <> "" Then
                                ' The guard above uses VB string comparison, under which Nothing
                                ' compares equal to an empty string. A property that was never
                                ' assigned is therefore skipped in the same way as an empty one,
                                ' and only a non-empty value reaches Convert.ToDateTime.
                                .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(invT1.TimeCreated)))
                                ' TimeCreated is the only SET entry written without a leading
                                ' comma. When it is empty, the first entry appended brings its own
                                ' comma, for example "UPDATE invoice Set
                                ' ,TimeModified=:TimeModified", and the Replace after LSData
                                ' removes that comma.
                                mySQLQuery += "TimeCreated =:TimeCreated"
                            End If
                            If invT1.TimeModified <> "" Then
                                ' TimeModified uses the same current-culture parse as TimeCreated.
                                ' The same text can therefore parse differently, or not at all,
                                ' under another culture, and a throw abandons this invoice's
                                ' UPDATE before it runs.
                                .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(invT1.TimeModified)))
                                mySQLQuery += ",TimeModified=:TimeModified"
                            End If
                            If invT1.EditSequence <> "" Then
                                ' EditSequence is copied as text. The WHERE clause matches on
                                ' TxnID alone, so the stored EditSequence is never compared and
                                ' the row is overwritten whatever value it held.
                                .Parameters.Add(New OracleParameter("EditSequence", invT1.EditSequence))
                                mySQLQuery += ",EditSequence=:EditSequence"
                            End If
                            ' TxnNumber, EditSequence and the reference IDs are bound as the
                            ' strings they arrive as, without conversion.
                            If invT1.TxnNumber <> "" Then
                                .Parameters.Add(New OracleParameter("TxnNumber", invT1.TxnNumber))
                                mySQLQuery += ",TxnNumber=:TxnNumber"
                            End If
                            If invT1.CustomerRef_ListID <> "" Then
                                ' Each reference is stored as a ListID column and a FullName
                                ' column, and the two are guarded separately. If only the FullName
                                ' is non-empty, the UPDATE changes that column and leaves the
                                ' stored ListID as it was.
                                .Parameters.Add(New OracleParameter("CustomerRef_ListID", invT1.CustomerRef_ListID))
                                mySQLQuery += ",CustomerRef_ListID=:CustomerRef_ListID"
                            End If
                            If invT1.CustomerRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("CustomerRef_FullName", invT1.CustomerRef_FullName))
                                mySQLQuery += ",CustomerRef_FullName=:CustomerRef_FullName"
                            End If
                            If invT1.ClassRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("ClassRef_ListID", invT1.ClassRef_ListID))
                                mySQLQuery += ",ClassRef_ListID=:ClassRef_ListID"
                            End If
                            If invT1.ClassRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("ClassRef_FullName", invT1.ClassRef_FullName))
                                mySQLQuery += ",ClassRef_FullName=:ClassRef_FullName"
                            End If
                            If invT1.ARAccountRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("ARAccountRef_ListID", invT1.ARAccountRef_ListID))
                                mySQLQuery += ",ARAccountRef_ListID=:ARAccountRef_ListID"
                            End If
                            If invT1.ARAccountRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("ARAccountRef_FullName", invT1.ARAccountRef_FullName))
                                mySQLQuery += ",ARAccountRef_FullName=:ARAccountRef_FullName"
                            End If
                            If invT1.TemplateRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("TemplateRef_ListID", invT1.TemplateRef_ListID))
                                mySQLQuery += ",TemplateRef_ListID=:TemplateRef_ListID"
                            End If
                            If invT1.TemplateRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("TemplateRef_FullName", invT1.TemplateRef_FullName))
                                mySQLQuery += ",TemplateRef_FullName=:TemplateRef_FullName"
                            End If
                            If invT1.TxnDate <> "" Then
                                ' TxnDate goes through the same Convert.ToDateTime call, so a
                                ' DateTime value is bound, not the original text.
                                .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(invT1.TxnDate)))
                                mySQLQuery += ",TxnDate=:TxnDate"
                            End If
                            If invT1.RefNumber <> "" Then
                                ' RefNumber is bound as text without trimming, so leading or
                                ' trailing spaces in the source value are stored as they are.
                                .Parameters.Add(New OracleParameter("RefNumber", invT1.RefNumber))
                                mySQLQuery += ",RefNumber=:RefNumber"
                            End If
                            If invT1.BillAddress_Addr1 <> "" Then
                                .Parameters.Add(New OracleParameter(",BillAddress_Addr1", invT1.BillAddress_Addr1))
                                ' Each address line has its own column and its own guard. If a
                                ' stored address had three lines and the incoming one has two,
                                ' Addr3 is empty and left out of the SET, so the stored third line
                                ' remains next to the two new ones.
                                mySQLQuery += ",BillAddress_Addr1=:BillAddress_Addr1"
                            End If
                            If invT1.BillAddress_Addr2 <> "" Then
                                .Parameters.Add(New OracleParameter("BillAddress_Addr2", invT1.BillAddress_Addr2))
                                mySQLQuery += ",BillAddress_Addr2=:BillAddress_Addr2"
                            End If
                            If invT1.BillAddress_Addr3 <> "" Then
                                .Parameters.Add(New OracleParameter("BillAddress_Addr3", invT1.BillAddress_Addr3))
                                mySQLQuery += ",BillAddress_Addr3=:BillAddress_Addr3"
                            End If
                            If invT1.BillAddress_Addr4 <> "" Then
                                .Parameters.Add(New OracleParameter("BillAddress_Addr4", invT1.BillAddress_Addr4))
                                mySQLQuery += ",BillAddress_Addr4=:BillAddress_Addr4"
                            End If
                            If invT1.BillAddress_Addr5 <> "" Then
                                .Parameters.Add(New OracleParameter("BillAddress_Addr5", invT1.BillAddress_Addr5))
                                mySQLQuery += ",BillAddress_Addr5=:BillAddress_Addr5"
                            End If
                            If invT1.BillAddress_City <> "" Then
                                .Parameters.Add(New OracleParameter("BillAddress_City", invT1.BillAddress_City))
                                mySQLQuery += ",BillAddress_City=:BillAddress_City"
                            End If
                            If invT1.BillAddress_State <> "" Then
                                .Parameters.Add(New OracleParameter("BillAddress_State", invT1.BillAddress_State))
                                mySQLQuery += ",BillAddress_State=:BillAddress_State"
                            End If
                            If invT1.BillAddress_PostalCode <> "" Then
                                .Parameters.Add(New OracleParameter("BillAddress_PostalCode", invT1.BillAddress_PostalCode))
                                mySQLQuery += ",BillAddress_PostalCode=:BillAddress_PostalCode"
                            End If
                            If invT1.BillAddress_Country <> "" Then
                                .Parameters.Add(New OracleParameter("BillAddress_Country", invT1.BillAddress_Country))
                                mySQLQuery += ",BillAddress_Country=:BillAddress_Country"
                            End If
                            If invT1.BillAddress_Note <> "" Then
                                .Parameters.Add(New OracleParameter("BillAddress_Note", invT1.BillAddress_Note))
                                mySQLQuery += ",BillAddress_Note=:BillAddress_Note"
                            End If
                            If invT1.ShipAddress_Addr1 <> "" Then
                                ' The ship address block writes the same ten columns as the bill
                                ' address block: Addr1 to Addr5, City, State, PostalCode, Country
                                ' and Note. Each is written only when non-empty.
                                .Parameters.Add(New OracleParameter("ShipAddress_Addr1", invT1.ShipAddress_Addr1))
                                mySQLQuery += ",ShipAddress_Addr1=:ShipAddress_Addr1"
                            End If
                            If invT1.ShipAddress_Addr2 <> "" Then
                                .Parameters.Add(New OracleParameter("ShipAddress_Addr2", invT1.ShipAddress_Addr2))
                                mySQLQuery += ",ShipAddress_Addr2=:ShipAddress_Addr2"
                            End If
                            If invT1.ShipAddress_Addr3 <> "" Then
                                .Parameters.Add(New OracleParameter("ShipAddress_Addr3", invT1.ShipAddress_Addr3))
                                mySQLQuery += ",ShipAddress_Addr3=:ShipAddress_Addr3"
                            End If
                            If invT1.ShipAddress_Addr4 <> "" Then
                                .Parameters.Add(New OracleParameter("ShipAddress_Addr4", invT1.ShipAddress_Addr4))
                                mySQLQuery += ",ShipAddress_Addr4=:ShipAddress_Addr4"
                            End If
                            If invT1.ShipAddress_Addr5 <> "" Then
                                .Parameters.Add(New OracleParameter("ShipAddress_Addr5", invT1.ShipAddress_Addr5))
                                mySQLQuery += ",ShipAddress_Addr5=:ShipAddress_Addr5"
                            End If
                            If invT1.ShipAddress_City <> "" Then
                                .Parameters.Add(New OracleParameter("ShipAddress_City", invT1.ShipAddress_City))
                                mySQLQuery += ",ShipAddress_City=:ShipAddress_City"
                            End If
                            If invT1.ShipAddress_State <> "" Then
                                .Parameters.Add(New OracleParameter("ShipAddress_State", invT1.ShipAddress_State))
                                mySQLQuery += ",ShipAddress_State=:ShipAddress_State"
                            End If
                            If invT1.ShipAddress_PostalCode <> "" Then
                                .Parameters.Add(New OracleParameter("ShipAddress_PostalCode", invT1.ShipAddress_PostalCode))
                                mySQLQuery += ",ShipAddress_PostalCode=:ShipAddress_PostalCode"
                            End If
                            If invT1.ShipAddress_Country <> "" Then
                                .Parameters.Add(New OracleParameter("ShipAddress_Country", invT1.ShipAddress_Country))
                                mySQLQuery += ",ShipAddress_Country=:ShipAddress_Country"
                            End If
                            If invT1.ShipAddress_Note <> "" Then
                                .Parameters.Add(New OracleParameter("ShipAddress_Note", invT1.ShipAddress_Note))
                                mySQLQuery += ",ShipAddress_Note=:ShipAddress_Note"
                            End If
                            ' Flag fields such as IsPending are bound as the text received, not
                            ' converted to a boolean or a number.
                            If invT1.IsPending <> "" Then
                                .Parameters.Add(New OracleParameter("IsPending", invT1.IsPending))
                                mySQLQuery += ",IsPending=:IsPending"
                            End If
                            If invT1.IsFinanceCharge <> "" Then
                                ' IsFinanceCharge, like IsPending, is bound as whatever text
                                ' arrived, so the column receives exactly the source spelling of
                                ' the flag.
                                .Parameters.Add(New OracleParameter("IsFinanceCharge", invT1.IsFinanceCharge))
                                mySQLQuery += ",IsFinanceCharge=:IsFinanceCharge"
                            End If
                            If invT1.PONumber <> "" Then
                                .Parameters.Add(New OracleParameter("PONumber", invT1.PONumber))
                                mySQLQuery += ",PONumber=:PONumber"
                            End If
                            If invT1.TermsRef_ListID <> "" Then
                                ' TermsRef is another ListID and FullName pair with separate
                                ' guards, so either column can change without the other.
                                .Parameters.Add(New OracleParameter("TermsRef_ListID", invT1.TermsRef_ListID))
                                mySQLQuery += ",TermsRef_ListID=:TermsRef_ListID"
                            End If
                            If invT1.TermsRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("TermsRef_FullName", invT1.TermsRef_FullName))
                                mySQLQuery += ",TermsRef_FullName=:TermsRef_FullName"
                            End If
                            If invT1.DueDate <> "" Then
                                ' DueDate is parsed like the other dates. If the parse throws, the
                                ' parameters already added to this command go unused, because the
                                ' statement never executes and the Catch disposes the command.
                                .Parameters.Add(New OracleParameter("DueDate", Convert.ToDateTime(invT1.DueDate)))
                                mySQLQuery += ",DueDate=:DueDate"
                            End If
                            If invT1.SalesRepRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("SalesRepRef_ListID", invT1.SalesRepRef_ListID))
                                mySQLQuery += ",SalesRepRef_ListID=:SalesRepRef_ListID"
                            End If
                            If invT1.SalesRepRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("SalesRepRef_FullName", invT1.SalesRepRef_FullName))
                                mySQLQuery += ",SalesRepRef_FullName=:SalesRepRef_FullName"
                            End If
                            If invT1.FOB <> "" Then
                                ' FOB is bound as free text with no conversion.
                                .Parameters.Add(New OracleParameter("FOB", invT1.FOB))
                                mySQLQuery += ",FOB=:FOB"
                            End If
                            If invT1.ShipDate <> "" Then
                                .Parameters.Add(New OracleParameter("ShipDate", Convert.ToDateTime(invT1.ShipDate)))
                                mySQLQuery += ",ShipDate=:ShipDate"
                            End If
                            If invT1.ShipMethodRef_ListID <> "" Then
                                ' ShipMethodRef is another reference pair whose halves are written
                                ' independently.
                                .Parameters.Add(New OracleParameter("ShipMethodRef_ListID", invT1.ShipMethodRef_ListID))
                                mySQLQuery += ",ShipMethodRef_ListID=:ShipMethodRef_ListID"
                            End If
                            If invT1.ShipMethodRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("ShipMethodRef_FullName", invT1.ShipMethodRef_FullName))
                                mySQLQuery += ",ShipMethodRef_FullName=:ShipMethodRef_FullName"
                            End If
                            ' Amounts are parsed with Convert.ToDecimal under the invariant
                            ' culture. For example, "1234.50" reads as 1234.5 on any machine.
                            If invT1.Subtotal <> "" Then
                                .Parameters.Add(New OracleParameter("Subtotal", Convert.ToDecimal(invT1.Subtotal, Globalization.CultureInfo.InvariantCulture)))
                                ' Because the parse uses the invariant culture, a comma is read as
                                ' a thousands separator, not a decimal mark. So "1,250.00" becomes
                                ' 1250, and "12,5" becomes 125.
                                mySQLQuery += ",Subtotal=:Subtotal"
                            End If
                            If invT1.ItemSalesTaxRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("ItemSalesTaxRef_ListID", invT1.ItemSalesTaxRef_ListID))
                                ' The sales tax item reference is a ListID and FullName pair,
                                ' guarded separately like the other references.
                                mySQLQuery += ",ItemSalesTaxRef_ListID=:ItemSalesTaxRef_ListID"
                            End If
                            If invT1.ItemSalesTaxRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("ItemSalesTaxRef_FullName", invT1.ItemSalesTaxRef_FullName))
                                mySQLQuery += ",ItemSalesTaxRef_FullName=:ItemSalesTaxRef_FullName"
                            End If
                            ' The percentage is stored as given and is not divided by 100: "8.25"
                            ' is written as 8.25.
                            If invT1.SalesTaxPercentage <> "" Then
                                .Parameters.Add(New OracleParameter("SalesTaxPercentage", Convert.ToDecimal(invT1.SalesTaxPercentage, Globalization.CultureInfo.InvariantCulture)))
                                mySQLQuery += ",SalesTaxPercentage=:SalesTaxPercentage"
                            End If
                            If invT1.SalesTaxTotal <> "" Then
                                .Parameters.Add(New OracleParameter("SalesTaxTotal", Convert.ToDecimal(invT1.SalesTaxTotal, Globalization.CultureInfo.InvariantCulture)))
                                ' SalesTaxTotal is written as given and is not recomputed from
                                ' Subtotal and SalesTaxPercentage, so the three columns hold
                                ' whatever values the invoice object carried.
                                mySQLQuery += ",SalesTaxTotal=:SalesTaxTotal"
                            End If
                            If invT1.AppliedAmount <> "" Then
                                ' AppliedAmount and BalanceRemaining accept a leading sign, so
                                ' "-25.00" is stored as -25. Text that is not a plain number, for
                                ' example one with a currency symbol, throws, and the invoice goes
                                ' to the Catch.
                                .Parameters.Add(New OracleParameter("AppliedAmount", Convert.ToDecimal(invT1.AppliedAmount, Globalization.CultureInfo.InvariantCulture)))
                                mySQLQuery += ",AppliedAmount=:AppliedAmount"
                            End If
                            If invT1.BalanceRemaining <> "" Then
                                .Parameters.Add(New OracleParameter("BalanceRemaining", Convert.ToDecimal(invT1.BalanceRemaining, Globalization.CultureInfo.InvariantCulture)))
                                mySQLQuery += ",BalanceRemaining=:BalanceRemaining"
                            End If
                            If invT1.CurrencyRef_ListID <> "" Then
                                ' CurrencyRef is written as a ListID and FullName pair, each part
                                ' only when present.
                                .Parameters.Add(New OracleParameter("CurrencyRef_ListID", invT1.CurrencyRef_ListID))
                                mySQLQuery += ",CurrencyRef_ListID=:CurrencyRef_ListID"
                            End If
                            If invT1.CurrencyRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("CurrencyRef_FullName", invT1.CurrencyRef_FullName))
                                mySQLQuery += ",CurrencyRef_FullName=:CurrencyRef_FullName"
                            End If
                            ' The exchange rate follows the same invariant-culture decimal parse
                            ' as the amounts above.
                            If invT1.ExchangeRate <> "" Then
                                .Parameters.Add(New OracleParameter("ExchangeRate", Convert.ToDecimal(invT1.ExchangeRate, Globalization.CultureInfo.InvariantCulture)))
                                mySQLQuery += ",ExchangeRate=:ExchangeRate"
                            End If
                            If invT1.BalRemainingInHomeCurrency <> "" Then
                                ' BalRemainingInHomeCurrency is taken from the object as given and
                                ' is not derived here from BalanceRemaining and ExchangeRate. A
                                ' balance of 100 with a rate of 1.5 is stored with whatever
                                ' home-currency figure arrived, not a 150 computed in this method.
                                .Parameters.Add(New OracleParameter("BalRemainingInHomeCurrency", Convert.ToDecimal(invT1.BalRemainingInHomeCurrency, Globalization.CultureInfo.InvariantCulture)))
                                mySQLQuery += ",BalRemainingInHomeCurrency=:BalRemainingInHomeCurrency"
                            End If
                            If invT1.Memo <> "" Then
                                ' Memo is bound as text, and this method makes no length check on
                                ' it.
                                .Parameters.Add(New OracleParameter("Memo", invT1.Memo))
                                mySQLQuery += ",Memo=:Memo"
                            End If
                            If invT1.IsPaid <> "" Then
                                ' IsPaid is another flag bound as its source text.
                                .Parameters.Add(New OracleParameter("IsPaid", invT1.IsPaid))
                                mySQLQuery += ",IsPaid=:IsPaid"
                            End If
                            If invT1.CustomerMsgRef_ListID <> "" Then
                                ' CustomerMsgRef is a reference pair, guarded like the others.
                                .Parameters.Add(New OracleParameter("CustomerMsgRef_ListID", invT1.CustomerMsgRef_ListID))
                                mySQLQuery += ",CustomerMsgRef_ListID=:CustomerMsgRef_ListID"
                            End If
                            If invT1.CustomerMsgRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("CustomerMsgRef_FullName", invT1.CustomerMsgRef_FullName))
                                mySQLQuery += ",CustomerMsgRef_FullName=:CustomerMsgRef_FullName"
                            End If
                            If invT1.IsToBePrinted <> "" Then
                                ' IsToBePrinted and IsToBeEmailed are separate text flags with
                                ' separate guards, so one can change while the other keeps its
                                ' stored value.
                                .Parameters.Add(New OracleParameter("IsToBePrinted", invT1.IsToBePrinted))
                                mySQLQuery += ",IsToBePrinted=:IsToBePrinted"
                            End If
                            If invT1.IsToBeEmailed <> "" Then
                                .Parameters.Add(New OracleParameter("IsToBeEmailed", invT1.IsToBeEmailed))
                                mySQLQuery += ",IsToBeEmailed=:IsToBeEmailed"
                            End If
                            If invT1.IsTaxIncluded <> "" Then
                                .Parameters.Add(New OracleParameter("IsTaxIncluded", invT1.IsTaxIncluded))
                                mySQLQuery += ",IsTaxIncluded=:IsTaxIncluded"
                            End If
                            If invT1.CustSalesTaxCodeRef_ListID <> "" Then
                                ' CustSalesTaxCodeRef is written as a ListID and FullName pair,
                                ' each only when non-empty.
                                .Parameters.Add(New OracleParameter("CustSalesTaxCodeRef_ListID", invT1.CustSalesTaxCodeRef_ListID))
                                mySQLQuery += ",CustSalesTaxCodeRef_ListID=:CustSalesTaxCodeRef_ListID"
                            End If
                            If invT1.CustSalesTaxCodeRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("CustSalesTaxCodeRef_FullName", invT1.CustSalesTaxCodeRef_FullName))
                                mySQLQuery += ",CustSalesTaxCodeRef_FullName=:CustSalesTaxCodeRef_FullName"
                            End If
                            If invT1.SuggestedDiscountAmount <> "" Then
                                ' SuggestedDiscountAmount uses the same invariant-culture decimal
                                ' parse as the other amounts.
                                .Parameters.Add(New OracleParameter("SuggestedDiscountAmount", Convert.ToDecimal(invT1.SuggestedDiscountAmount, Globalization.CultureInfo.InvariantCulture)))
                                mySQLQuery += ",SuggestedDiscountAmount=:SuggestedDiscountAmount"
                            End If
                            If invT1.SuggestedDiscountDate <> "" Then
                                .Parameters.Add(New OracleParameter("SuggestedDiscountDate", Convert.ToDateTime(invT1.SuggestedDiscountDate)))
                                mySQLQuery += ",SuggestedDiscountDate=:SuggestedDiscountDate"
                            End If
                            If invT1.Other <> "" Then
                                .Parameters.Add(New OracleParameter("Other", invT1.Other))
                                mySQLQuery += ",Other=:Other"
                            End If
                            If invT1.ExternalGUID <> "" Then
                                ' ExternalGUID is bound as plain text and is not parsed as a Guid,
                                ' so any non-empty text is accepted here.
                                .Parameters.Add(New OracleParameter("ExternalGUID", invT1.ExternalGUID))
                                mySQLQuery += ",ExternalGUID=:ExternalGUID"
                            End If
                            ' Custom fields 1 to 15 each go to their own column only when
                            ' non-empty. On update, a custom field that is now empty keeps its
                            ' previously stored value.
                            If invT1.CustomField1 <> "" Then
                                ' Custom fields are bound as text, whatever their content.
                                .Parameters.Add(New OracleParameter("CustomField1", invT1.CustomField1))
                                mySQLQuery += ",CustomField1=:CustomField1"
                            End If
                            If invT1.CustomField2 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField2", invT1.CustomField2))
                                mySQLQuery += ",CustomField2=:CustomField2"
                            End If
                            If invT1.CustomField3 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField3", invT1.CustomField3))
                                mySQLQuery += ",CustomField3=:CustomField3"
                            End If
                            If invT1.CustomField4 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField4", invT1.CustomField4))
                                mySQLQuery += ",CustomField4=:CustomField4"
                            End If
                            If invT1.CustomField5 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField5", invT1.CustomField5))
                                mySQLQuery += ",CustomField5=:CustomField5"
                            End If
                            If invT1.CustomField6 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField6", invT1.CustomField6))
                                mySQLQuery += ",CustomField6=:CustomField6"
                            End If
                            If invT1.CustomField7 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField7", invT1.CustomField7))
                                mySQLQuery += ",CustomField7=:CustomField7"
                            End If
                            If invT1.CustomField8 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField8", invT1.CustomField8))
                                mySQLQuery += ",CustomField8=:CustomField8"
                            End If
                            If invT1.CustomField9 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField9", invT1.CustomField9))
                                mySQLQuery += ",CustomField9=:CustomField9"
                            End If
                            If invT1.CustomField10 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField10", invT1.CustomField10))
                                mySQLQuery += ",CustomField10=:CustomField10"
                            End If
                            If invT1.CustomField11 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField11", invT1.CustomField11))
                                mySQLQuery += ",CustomField11=:CustomField11"
                            End If
                            If invT1.CustomField12 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField12", invT1.CustomField12))
                                mySQLQuery += ",CustomField12=:CustomField12"
                            End If
                            If invT1.CustomField13 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField13", invT1.CustomField13))
                                mySQLQuery += ",CustomField13=:CustomField13"
                            End If
                            If invT1.CustomField14 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField14", invT1.CustomField14))
                                mySQLQuery += ",CustomField14=:CustomField14"
                            End If
                            If invT1.CustomField15 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField15", invT1.CustomField15))
                                mySQLQuery += ",CustomField15=:CustomField15"
                            End If
                            ' LSData is always part of the SET, whatever the other fields hold.
                            ' Its position here, after the custom fields and before UserData and
                            ' TxnID, fixes its bind position.
                            .Parameters.Add(New OracleParameter("LSData", ""))
                            ' LSData is bound by position like every other value. Its place
                            ' between the custom fields and UserData has to move together in the
                            ' text and in the parameter collection.
                            mySQLQuery += ",LSData=:LSData"
                            ' Replace is case-sensitive and matches exactly, so this search text
                            ' must equal the prefix assigned when the UPDATE starts, or the stray
                            ' comma stays. Example: with TimeCreated empty and only TimeModified
                            ' set, "UPDATE invoice Set ,TimeModified=:TimeModified,LSData=:LSData"
                            ' becomes "UPDATE invoice Set
                            ' TimeModified=:TimeModified,LSData=:LSData". With every field empty,
                            ' only LSData remains in the SET.
                            mySQLQuery = mySQLQuery.Replace("UPDATE invoice Set ,", "UPDATE invoice Set ")
                            ' UserData is written only when the object carries a value, so an
                            ' update never clears a stored UserData.
                            If invT1.UserData <> "" Then
                                ' UserData is appended after the Replace. The SET list already
                                ' ends with LSData at that point, so the leading comma here is
                                ' always correct.
                                .Parameters.Add(New OracleParameter("UserData", invT1.UserData))
                                mySQLQuery += ",UserData=:UserData"
                            End If
                            ' TxnID is bound last because its placeholder sits in the WHERE clause
                            ' at the end of the text. With positional binding it has to follow
                            ' every SET value.
                            .Parameters.Add(New OracleParameter("TxnID", If(invT1.TxnID, "")))
                            ' If(invT1.TxnID, "") substitutes an empty string when TxnID is
                            ' Nothing, so a value is always bound for the WHERE placeholder.
                            mySQLQuery += " WHERE TxnID=:TxnID"
                            ' oConnOracle is shared by every statement in this method. It must
                            ' already be open, because ExecuteNonQuery does not open it.
                            .Connection = oConnOracle
                            ' Text is the default command type. Setting it here makes the SQL
                            ' string itself what gets executed.
                            .CommandType = CommandType.Text
                            ' Example: with only TimeModified and Memo non-empty, the text is
                            ' "UPDATE invoice Set
                            ' TimeModified=:TimeModified,Memo=:Memo,LSData=:LSData WHERE
                            ' TxnID=:TxnID", with four parameters in that same order.
                            .CommandText = mySQLQuery
                        End With
                        ' The affected-row count is not read, so the counter below counts UPDATE
                        ' statements run, not rows changed.
                        commandOracle.ExecuteNonQuery()
                        ' The command is disposed right after execution and before the counter. If
                        ' ExecuteNonQuery throws, this line is skipped and the Catch disposes the
                        ' command instead.
                        commandOracle.Dispose()
                        ' Reached only when the statement did not throw. A failed update is not
                        ' counted here.
                        GlobalVariable.gRowsUpdated = GlobalVariable.gRowsUpdated + 1
                    Else
                        ' Insert path. Columns with empty values are left out of the INSERT, so
                        ' the table supplies whatever it holds for a missing column.
                        myWhat = ""
                        myValues = ""
                        ' The column list (myWhat) and the placeholder list (myValues) are built
                        ' in step with Parameters.Add. All three must stay in the same order for
                        ' positional binding.
                        mySQLQuery = "INSERT INTO invoice ( "
                        ' Unless the lookup ran for an earlier invoice, found still holds the 0 it
                        ' was declared with, so control reaches this branch. A fresh command is
                        ' created for the INSERT on each invoice that takes this path.
                        commandOracle = New OracleCommand()
                        With commandOracle
                            ' As on the update path, the Clear acts on an empty collection. The
                            ' Add calls below alone fix the bind order.
                            .Parameters.Clear()
                            ' TxnID comes first in both lists with no leading comma, and every
                            ' later column supplies its own.
                            If invT1.TxnID <> "" Then
                                ' The invoice's TxnID is the same value the lookup searches for. A
                                ' later run that performs the lookup finds this row and takes the
                                ' update path.
                                .Parameters.Add(New OracleParameter("TxnID", invT1.TxnID))
                                myWhat += "TxnID"
                                myValues += ":TxnID"
                            End If
                            ' Dates and decimals are parsed the same way as on the update path. A
                            ' bad value throws before the INSERT runs.
                            If invT1.TimeCreated <> "" Then
                                ' Each block adds the parameter, the column and the placeholder
                                ' together, so the collection, myWhat and myValues grow in
                                ' lockstep. For a row with TxnID, TimeCreated and Memo, each holds
                                ' three entries in that order.
                                .Parameters.Add(New OracleParameter("TimeCreated", Convert.ToDateTime(invT1.TimeCreated)))
                                myWhat += ",TimeCreated"
                                myValues += ",:TimeCreated"
                            End If
                            If invT1.TimeModified <> "" Then
                                .Parameters.Add(New OracleParameter("TimeModified", Convert.ToDateTime(invT1.TimeModified)))
                                myWhat += ",TimeModified"
                                myValues += ",:TimeModified"
                            End If
                            If invT1.EditSequence <> "" Then
                                .Parameters.Add(New OracleParameter("EditSequence", invT1.EditSequence))
                                myWhat += ",EditSequence"
                                myValues += ",:EditSequence"
                            End If
                            If invT1.TxnNumber <> "" Then
                                ' TxnNumber is inserted as the text received.
                                .Parameters.Add(New OracleParameter("TxnNumber", invT1.TxnNumber))
                                myWhat += ",TxnNumber"
                                myValues += ",:TxnNumber"
                            End If
                            If invT1.CustomerRef_ListID <> "" Then
                                ' On insert, an empty ListID or FullName is simply absent from the
                                ' column list, so a new row can carry one half of a reference pair
                                ' without the other.
                                .Parameters.Add(New OracleParameter("CustomerRef_ListID", invT1.CustomerRef_ListID))
                                myWhat += ",CustomerRef_ListID"
                                myValues += ",:CustomerRef_ListID"
                            End If
                            If invT1.CustomerRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("CustomerRef_FullName", invT1.CustomerRef_FullName))
                                myWhat += ",CustomerRef_FullName"
                                myValues += ",:CustomerRef_FullName"
                            End If
                            If invT1.ClassRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("ClassRef_ListID", invT1.ClassRef_ListID))
                                myWhat += ",ClassRef_ListID"
                                myValues += ",:ClassRef_ListID"
                            End If
                            If invT1.ClassRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("ClassRef_FullName", invT1.ClassRef_FullName))
                                myWhat += ",ClassRef_FullName"
                                myValues += ",:ClassRef_FullName"
                            End If
                            If invT1.ARAccountRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("ARAccountRef_ListID", invT1.ARAccountRef_ListID))
                                myWhat += ",ARAccountRef_ListID"
                                myValues += ",:ARAccountRef_ListID"
                            End If
                            If invT1.ARAccountRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("ARAccountRef_FullName", invT1.ARAccountRef_FullName))
                                myWhat += ",ARAccountRef_FullName"
                                myValues += ",:ARAccountRef_FullName"
                            End If
                            If invT1.TemplateRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("TemplateRef_ListID", invT1.TemplateRef_ListID))
                                myWhat += ",TemplateRef_ListID"
                                myValues += ",:TemplateRef_ListID"
                            End If
                            If invT1.TemplateRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("TemplateRef_FullName", invT1.TemplateRef_FullName))
                                myWhat += ",TemplateRef_FullName"
                                myValues += ",:TemplateRef_FullName"
                            End If
                            If invT1.TxnDate <> "" Then
                                ' TxnDate is parsed with the same current-culture
                                ' Convert.ToDateTime as on the update path.
                                .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(invT1.TxnDate)))
                                myWhat += ",TxnDate"
                                myValues += ",:TxnDate"
                            End If
                            If invT1.RefNumber <> "" Then
                                .Parameters.Add(New OracleParameter("RefNumber", invT1.RefNumber))
                                myWhat += ",RefNumber"
                                myValues += ",:RefNumber"
                            End If
                            If invT1.BillAddress_Addr1 <> "" Then
                                .Parameters.Add(New OracleParameter(",BillAddress_Addr1", invT1.BillAddress_Addr1))
                                myWhat += ",BillAddress_Addr1"
                                myValues += ",:BillAddress_Addr1"
                            End If
                            If invT1.BillAddress_Addr2 <> "" Then
                                ' Address lines are inserted one column each, so a two-line
                                ' address adds only the Addr1 and Addr2 columns to the list.
                                .Parameters.Add(New OracleParameter("BillAddress_Addr2", invT1.BillAddress_Addr2))
                                myWhat += ",BillAddress_Addr2"
                                myValues += ",:BillAddress_Addr2"
                            End If
                            If invT1.BillAddress_Addr3 <> "" Then
                                .Parameters.Add(New OracleParameter("BillAddress_Addr3", invT1.BillAddress_Addr3))
                                myWhat += ",BillAddress_Addr3"
                                myValues += ",:BillAddress_Addr3"
                            End If
                            If invT1.BillAddress_Addr4 <> "" Then
                                .Parameters.Add(New OracleParameter("BillAddress_Addr4", invT1.BillAddress_Addr4))
                                myWhat += ",BillAddress_Addr4"
                                myValues += ",:BillAddress_Addr4"
                            End If
                            If invT1.BillAddress_Addr5 <> "" Then
                                .Parameters.Add(New OracleParameter("BillAddress_Addr5", invT1.BillAddress_Addr5))
                                myWhat += ",BillAddress_Addr5"
                                myValues += ",:BillAddress_Addr5"
                            End If
                            If invT1.BillAddress_City <> "" Then
                                .Parameters.Add(New OracleParameter("BillAddress_City", invT1.BillAddress_City))
                                myWhat += ",BillAddress_City"
                                myValues += ",:BillAddress_City"
                            End If
                            If invT1.BillAddress_State <> "" Then
                                .Parameters.Add(New OracleParameter("BillAddress_State", invT1.BillAddress_State))
                                myWhat += ",BillAddress_State"
                                myValues += ",:BillAddress_State"
                            End If
                            If invT1.BillAddress_PostalCode <> "" Then
                                .Parameters.Add(New OracleParameter("BillAddress_PostalCode", invT1.BillAddress_PostalCode))
                                myWhat += ",BillAddress_PostalCode"
                                myValues += ",:BillAddress_PostalCode"
                            End If
                            If invT1.BillAddress_Country <> "" Then
                                .Parameters.Add(New OracleParameter("BillAddress_Country", invT1.BillAddress_Country))
                                myWhat += ",BillAddress_Country"
                                myValues += ",:BillAddress_Country"
                            End If
                            If invT1.BillAddress_Note <> "" Then
                                .Parameters.Add(New OracleParameter("BillAddress_Note", invT1.BillAddress_Note))
                                myWhat += ",BillAddress_Note"
                                myValues += ",:BillAddress_Note"
                            End If
                            If invT1.ShipAddress_Addr1 <> "" Then
                                ' The ship address lines follow the same per-column rule as the
                                ' bill address.
                                .Parameters.Add(New OracleParameter("ShipAddress_Addr1", invT1.ShipAddress_Addr1))
                                myWhat += ",ShipAddress_Addr1"
                                myValues += ",:ShipAddress_Addr1"
                            End If
                            If invT1.ShipAddress_Addr2 <> "" Then
                                .Parameters.Add(New OracleParameter("ShipAddress_Addr2", invT1.ShipAddress_Addr2))
                                myWhat += ",ShipAddress_Addr2"
                                myValues += ",:ShipAddress_Addr2"
                            End If
                            If invT1.ShipAddress_Addr3 <> "" Then
                                .Parameters.Add(New OracleParameter("ShipAddress_Addr3", invT1.ShipAddress_Addr3))
                                myWhat += ",ShipAddress_Addr3"
                                myValues += ",:ShipAddress_Addr3"
                            End If
                            If invT1.ShipAddress_Addr4 <> "" Then
                                .Parameters.Add(New OracleParameter("ShipAddress_Addr4", invT1.ShipAddress_Addr4))
                                myWhat += ",ShipAddress_Addr4"
                                myValues += ",:ShipAddress_Addr4"
                            End If
                            If invT1.ShipAddress_Addr5 <> "" Then
                                .Parameters.Add(New OracleParameter("ShipAddress_Addr5", invT1.ShipAddress_Addr5))
                                myWhat += ",ShipAddress_Addr5"
                                myValues += ",:ShipAddress_Addr5"
                            End If
                            If invT1.ShipAddress_City <> "" Then
                                .Parameters.Add(New OracleParameter("ShipAddress_City", invT1.ShipAddress_City))
                                myWhat += ",ShipAddress_City"
                                myValues += ",:ShipAddress_City"
                            End If
                            If invT1.ShipAddress_State <> "" Then
                                .Parameters.Add(New OracleParameter("ShipAddress_State", invT1.ShipAddress_State))
                                myWhat += ",ShipAddress_State"
                                myValues += ",:ShipAddress_State"
                            End If
                            If invT1.ShipAddress_PostalCode <> "" Then
                                .Parameters.Add(New OracleParameter("ShipAddress_PostalCode", invT1.ShipAddress_PostalCode))
                                myWhat += ",ShipAddress_PostalCode"
                                myValues += ",:ShipAddress_PostalCode"
                            End If
                            If invT1.ShipAddress_Country <> "" Then
                                .Parameters.Add(New OracleParameter("ShipAddress_Country", invT1.ShipAddress_Country))
                                myWhat += ",ShipAddress_Country"
                                myValues += ",:ShipAddress_Country"
                            End If
                            If invT1.ShipAddress_Note <> "" Then
                                .Parameters.Add(New OracleParameter("ShipAddress_Note", invT1.ShipAddress_Note))
                                myWhat += ",ShipAddress_Note"
                                myValues += ",:ShipAddress_Note"
                            End If
                            If invT1.IsPending <> "" Then
                                ' IsPending is inserted as its source text, the same as on the
                                ' update path.
                                .Parameters.Add(New OracleParameter("IsPending", invT1.IsPending))
                                myWhat += ",IsPending"
                                myValues += ",:IsPending"
                            End If
                            If invT1.IsFinanceCharge <> "" Then
                                .Parameters.Add(New OracleParameter("IsFinanceCharge", invT1.IsFinanceCharge))
                                myWhat += ",IsFinanceCharge"
                                myValues += ",:IsFinanceCharge"
                            End If
                            If invT1.PONumber <> "" Then
                                .Parameters.Add(New OracleParameter("PONumber", invT1.PONumber))
                                myWhat += ",PONumber"
                                myValues += ",:PONumber"
                            End If
                            If invT1.TermsRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("TermsRef_ListID", invT1.TermsRef_ListID))
                                myWhat += ",TermsRef_ListID"
                                myValues += ",:TermsRef_ListID"
                            End If
                            If invT1.TermsRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("TermsRef_FullName", invT1.TermsRef_FullName))
                                myWhat += ",TermsRef_FullName"
                                myValues += ",:TermsRef_FullName"
                            End If
                            If invT1.DueDate <> "" Then
                                ' DueDate, ShipDate and SuggestedDiscountDate on this path are
                                ' parsed like TxnDate, so any one of them can end the invoice's
                                ' INSERT before it runs.
                                .Parameters.Add(New OracleParameter("DueDate", Convert.ToDateTime(invT1.DueDate)))
                                myWhat += ",DueDate"
                                myValues += ",:DueDate"
                            End If
                            If invT1.SalesRepRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("SalesRepRef_ListID", invT1.SalesRepRef_ListID))
                                myWhat += ",SalesRepRef_ListID"
                                myValues += ",:SalesRepRef_ListID"
                            End If
                            If invT1.SalesRepRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("SalesRepRef_FullName", invT1.SalesRepRef_FullName))
                                myWhat += ",SalesRepRef_FullName"
                                myValues += ",:SalesRepRef_FullName"
                            End If
                            If invT1.FOB <> "" Then
                                .Parameters.Add(New OracleParameter("FOB", invT1.FOB))
                                myWhat += ",FOB"
                                myValues += ",:FOB"
                            End If
                            If invT1.ShipDate <> "" Then
                                .Parameters.Add(New OracleParameter("ShipDate", Convert.ToDateTime(invT1.ShipDate)))
                                myWhat += ",ShipDate"
                                myValues += ",:ShipDate"
                            End If
                            If invT1.ShipMethodRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("ShipMethodRef_ListID", invT1.ShipMethodRef_ListID))
                                myWhat += ",ShipMethodRef_ListID"
                                myValues += ",:ShipMethodRef_ListID"
                            End If
                            If invT1.ShipMethodRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("ShipMethodRef_FullName", invT1.ShipMethodRef_FullName))
                                myWhat += ",ShipMethodRef_FullName"
                                myValues += ",:ShipMethodRef_FullName"
                            End If
                            ' Same invariant-culture decimal parse as in the update.
                            If invT1.Subtotal <> "" Then
                                ' Subtotal is bound as a Decimal parsed under the invariant
                                ' culture, so "99.90" reads as 99.9 whatever the machine's
                                ' regional settings.
                                .Parameters.Add(New OracleParameter("Subtotal", Convert.ToDecimal(invT1.Subtotal, Globalization.CultureInfo.InvariantCulture)))
                                myWhat += ",Subtotal"
                                myValues += ",:Subtotal"
                            End If
                            If invT1.ItemSalesTaxRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("ItemSalesTaxRef_ListID", invT1.ItemSalesTaxRef_ListID))
                                myWhat += ",ItemSalesTaxRef_ListID"
                                myValues += ",:ItemSalesTaxRef_ListID"
                            End If
                            If invT1.ItemSalesTaxRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("ItemSalesTaxRef_FullName", invT1.ItemSalesTaxRef_FullName))
                                myWhat += ",ItemSalesTaxRef_FullName"
                                myValues += ",:ItemSalesTaxRef_FullName"
                            End If
                            If invT1.SalesTaxPercentage <> "" Then
                                ' SalesTaxPercentage is inserted unscaled, exactly as on the
                                ' update path.
                                .Parameters.Add(New OracleParameter("SalesTaxPercentage", Convert.ToDecimal(invT1.SalesTaxPercentage, Globalization.CultureInfo.InvariantCulture)))
                                myWhat += ",SalesTaxPercentage"
                                myValues += ",:SalesTaxPercentage"
                            End If
                            If invT1.SalesTaxTotal <> "" Then
                                .Parameters.Add(New OracleParameter("SalesTaxTotal", Convert.ToDecimal(invT1.SalesTaxTotal, Globalization.CultureInfo.InvariantCulture)))
                                myWhat += ",SalesTaxTotal"
                                myValues += ",:SalesTaxTotal"
                            End If
                            If invT1.AppliedAmount <> "" Then
                                .Parameters.Add(New OracleParameter("AppliedAmount", Convert.ToDecimal(invT1.AppliedAmount, Globalization.CultureInfo.InvariantCulture)))
                                myWhat += ",AppliedAmount"
                                myValues += ",:AppliedAmount"
                            End If
                            If invT1.BalanceRemaining <> "" Then
                                .Parameters.Add(New OracleParameter("BalanceRemaining", Convert.ToDecimal(invT1.BalanceRemaining, Globalization.CultureInfo.InvariantCulture)))
                                myWhat += ",BalanceRemaining"
                                myValues += ",:BalanceRemaining"
                            End If
                            If invT1.CurrencyRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("CurrencyRef_ListID", invT1.CurrencyRef_ListID))
                                myWhat += ",CurrencyRef_ListID"
                                myValues += ",:CurrencyRef_ListID"
                            End If
                            If invT1.CurrencyRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("CurrencyRef_FullName", invT1.CurrencyRef_FullName))
                                myWhat += ",CurrencyRef_FullName"
                                myValues += ",:CurrencyRef_FullName"
                            End If
                            If invT1.ExchangeRate <> "" Then
                                ' ExchangeRate is parsed independently of the currency references,
                                ' so a row can receive a rate while CurrencyRef_ListID and
                                ' CurrencyRef_FullName are absent.
                                .Parameters.Add(New OracleParameter("ExchangeRate", Convert.ToDecimal(invT1.ExchangeRate, Globalization.CultureInfo.InvariantCulture)))
                                myWhat += ",ExchangeRate"
                                myValues += ",:ExchangeRate"
                            End If
                            If invT1.BalRemainingInHomeCurrency <> "" Then
                                ' BalRemainingInHomeCurrency is inserted as given, with no
                                ' calculation from the other amounts.
                                .Parameters.Add(New OracleParameter("BalRemainingInHomeCurrency", Convert.ToDecimal(invT1.BalRemainingInHomeCurrency, Globalization.CultureInfo.InvariantCulture)))
                                myWhat += ",BalRemainingInHomeCurrency"
                                myValues += ",:BalRemainingInHomeCurrency"
                            End If
                            If invT1.Memo <> "" Then
                                ' Memo is inserted as text with no length check in this method.
                                .Parameters.Add(New OracleParameter("Memo", invT1.Memo))
                                myWhat += ",Memo"
                                myValues += ",:Memo"
                            End If
                            If invT1.IsPaid <> "" Then
                                .Parameters.Add(New OracleParameter("IsPaid", invT1.IsPaid))
                                myWhat += ",IsPaid"
                                myValues += ",:IsPaid"
                            End If
                            If invT1.CustomerMsgRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("CustomerMsgRef_ListID", invT1.CustomerMsgRef_ListID))
                                myWhat += ",CustomerMsgRef_ListID"
                                myValues += ",:CustomerMsgRef_ListID"
                            End If
                            If invT1.CustomerMsgRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("CustomerMsgRef_FullName", invT1.CustomerMsgRef_FullName))
                                myWhat += ",CustomerMsgRef_FullName"
                                myValues += ",:CustomerMsgRef_FullName"
                            End If
                            If invT1.IsToBePrinted <> "" Then
                                .Parameters.Add(New OracleParameter("IsToBePrinted", invT1.IsToBePrinted))
                                myWhat += ",IsToBePrinted"
                                myValues += ",:IsToBePrinted"
                            End If
                            If invT1.IsToBeEmailed <> "" Then
                                .Parameters.Add(New OracleParameter("IsToBeEmailed", invT1.IsToBeEmailed))
                                myWhat += ",IsToBeEmailed"
                                myValues += ",:IsToBeEmailed"
                            End If
                            If invT1.IsTaxIncluded <> "" Then
                                .Parameters.Add(New OracleParameter("IsTaxIncluded", invT1.IsTaxIncluded))
                                myWhat += ",IsTaxIncluded"
                                myValues += ",:IsTaxIncluded"
                            End If
                            If invT1.CustSalesTaxCodeRef_ListID <> "" Then
                                .Parameters.Add(New OracleParameter("CustSalesTaxCodeRef_ListID", invT1.CustSalesTaxCodeRef_ListID))
                                myWhat += ",CustSalesTaxCodeRef_ListID"
                                myValues += ",:CustSalesTaxCodeRef_ListID"
                            End If
                            If invT1.CustSalesTaxCodeRef_FullName <> "" Then
                                .Parameters.Add(New OracleParameter("CustSalesTaxCodeRef_FullName", invT1.CustSalesTaxCodeRef_FullName))
                                myWhat += ",CustSalesTaxCodeRef_FullName"
                                myValues += ",:CustSalesTaxCodeRef_FullName"
                            End If
                            If invT1.SuggestedDiscountAmount <> "" Then
                                ' SuggestedDiscountAmount uses the same invariant-culture decimal
                                ' parse as the other amounts.
                                .Parameters.Add(New OracleParameter("SuggestedDiscountAmount", Convert.ToDecimal(invT1.SuggestedDiscountAmount, Globalization.CultureInfo.InvariantCulture)))
                                myWhat += ",SuggestedDiscountAmount"
                                myValues += ",:SuggestedDiscountAmount"
                            End If
                            If invT1.SuggestedDiscountDate <> "" Then
                                .Parameters.Add(New OracleParameter("SuggestedDiscountDate", Convert.ToDateTime(invT1.SuggestedDiscountDate)))
                                myWhat += ",SuggestedDiscountDate"
                                myValues += ",:SuggestedDiscountDate"
                            End If
                            If invT1.Other <> "" Then
                                .Parameters.Add(New OracleParameter("Other", invT1.Other))
                                myWhat += ",Other"
                                myValues += ",:Other"
                            End If
                            If invT1.ExternalGUID <> "" Then
                                .Parameters.Add(New OracleParameter("ExternalGUID", invT1.ExternalGUID))
                                myWhat += ",ExternalGUID"
                                myValues += ",:ExternalGUID"
                            End If
                            If invT1.CustomField1 <> "" Then
                                ' Each custom field is optional on insert, so a new row receives
                                ' only those of CustomField1 to CustomField15 that carry text.
                                .Parameters.Add(New OracleParameter("CustomField1", invT1.CustomField1))
                                myWhat += ",CustomField1"
                                myValues += ",:CustomField1"
                            End If
                            If invT1.CustomField2 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField2", invT1.CustomField2))
                                myWhat += ",CustomField2"
                                myValues += ",:CustomField2"
                            End If
                            If invT1.CustomField3 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField3", invT1.CustomField3))
                                myWhat += ",CustomField3"
                                myValues += ",:CustomField3"
                            End If
                            If invT1.CustomField4 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField4", invT1.CustomField4))
                                myWhat += ",CustomField4"
                                myValues += ",:CustomField4"
                            End If
                            If invT1.CustomField5 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField5", invT1.CustomField5))
                                myWhat += ",CustomField5"
                                myValues += ",:CustomField5"
                            End If
                            If invT1.CustomField6 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField6", invT1.CustomField6))
                                myWhat += ",CustomField6"
                                myValues += ",:CustomField6"
                            End If
                            If invT1.CustomField7 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField7", invT1.CustomField7))
                                myWhat += ",CustomField7"
                                myValues += ",:CustomField7"
                            End If
                            If invT1.CustomField8 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField8", invT1.CustomField8))
                                myWhat += ",CustomField8"
                                myValues += ",:CustomField8"
                            End If
                            If invT1.CustomField9 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField9", invT1.CustomField9))
                                myWhat += ",CustomField9"
                                myValues += ",:CustomField9"
                            End If
                            If invT1.CustomField10 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField10", invT1.CustomField10))
                                myWhat += ",CustomField10"
                                myValues += ",:CustomField10"
                            End If
                            If invT1.CustomField11 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField11", invT1.CustomField11))
                                myWhat += ",CustomField11"
                                myValues += ",:CustomField11"
                            End If
                            If invT1.CustomField12 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField12", invT1.CustomField12))
                                myWhat += ",CustomField12"
                                myValues += ",:CustomField12"
                            End If
                            If invT1.CustomField13 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField13", invT1.CustomField13))
                                myWhat += ",CustomField13"
                                myValues += ",:CustomField13"
                            End If
                            If invT1.CustomField14 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField14", invT1.CustomField14))
                                myWhat += ",CustomField14"
                                myValues += ",:CustomField14"
                            End If
                            If invT1.CustomField15 <> "" Then
                                .Parameters.Add(New OracleParameter("CustomField15", invT1.CustomField15))
                                myWhat += ",CustomField15"
                                myValues += ",:CustomField15"
                            End If
                            ' Unlike the update, the insert does not write LSData. A new row gets
                            ' that column only from the table's own definition.
                            If invT1.UserData <> "" Then
                                ' UserData is the last optional column, so it is also the last
                                ' entry in myWhat, in myValues and in the parameter collection
                                ' whenever it is present.
                                .Parameters.Add(New OracleParameter("UserData", invT1.UserData))
                                myWhat += ",UserData"
                                myValues += ",:UserData"
                            End If
                            ' Example: with only TxnID and TxnDate set, the text becomes INSERT
                            ' INTO invoice ( TxnID,TxnDate ) VALUES ( :TxnID,:TxnDate ), with the
                            ' two parameters in that order.
                            mySQLQuery += myWhat & " ) VALUES ( " & myValues & " )"
                            ' The INSERT runs on the same shared connection as the lookup, which
                            ' must already be open.
                            .Connection = oConnOracle
                            .CommandType = CommandType.Text
                            .CommandText = mySQLQuery
                        End With
                        ' When the lookup was skipped, this INSERT runs without checking whether a
                        ' row with this TxnID already exists. The table's own definition decides
                        ' what a second row does, and any error goes to the Catch.
                        commandOracle.ExecuteNonQuery()
                        ' Disposed before the counter, as on the update path. A throw from the
                        ' execute skips this line, and the Catch disposes the command.
                        commandOracle.Dispose()
                        ' Counted only after the INSERT returns without throwing.
                        GlobalVariable.gRowsAdded = GlobalVariable.gRowsAdded + 1
                    End If
                End If
            Catch ex As Exception
                ' The TxnID goes into the log text so the failing invoice can be found. The error
                ' is also recorded through NewError, and the loop continues with the next invoice.
                ' Nothing this method already ran for the invoice is undone.
                If commandOracle IsNot Nothing Then commandOracle.Dispose()
                ' The log line carries the TxnID. The NewError call below gets only the table
                ' name, a fixed context text and ex.Message, so the error record on its own does
                ' not say which invoice failed.
                glog.LogEntry(gError, "Error Populating Oracle db. TxnID:" & invT1.TxnID & ". " & ex.Message, gMyName, False)
                ' The Catch absorbs the exception, so the caller receives no error from this
                ' invoice. The only traces are this record and the log line above.
                NewError(TableNameQB, "Populating Oracle db", ex.Message, "", Nothing)
            End Try
        Next
        ' The child passes run only when sub-table support is on; otherwise stored child rows are
        ' left untouched. They run after all headers, and they do not check whether an invoice's
        ' header was written.
        If gSupportSubTablesPopulate = True Then
            ' Second pass: linked transactions.
            For Each invT2 As Invoice In _invoiceList
                ' Invoices with no linked transactions get only the delete, so any linked rows
                ' stored earlier for them are removed.
                If invT2.linkedTxnList.Count > 0 Then
                    ' This Try is entered only for invoices that have linked transactions. The
                    ' delete for the other invoices, in the Else branch, is outside any Try.
                    Try
                        ' Cancellation is checked once per invoice in each pass. Any later pass
                        ' does not run after a cancel.
                        If gCancel = True Then
                            ' The cancel check sits inside the branch for invoices with children.
                            ' Invoices without linked transactions still get their delete after
                            ' gCancel is set, until the next invoice that has children is reached.
                            RaiseEvent CancelEvent()
                            ' Leaving here skips the rest of this pass and both later passes. Rows
                            ' already written for earlier invoices stay in place.
                            Exit Sub
                        Else
                            ' Old rows are deleted before the new ones are inserted. If an insert
                            ' then throws, this invoice keeps only the rows inserted before the
                            ' error.
                            DeleteChildRecordFromDB("linkedtxnret", invT2.TxnID)
                            ' StatusEvent is raised once per invoice in this pass, after the
                            ' delete and before that invoice's first insert.
                            RaiseEvent StatusEvent("Sending to database: LinkedTxn")
                            ' Progress restarts at 1 for each invoice, with n its own child count.
                            ' RecordEvent therefore reports the position within the current
                            ' invoice's rows, not within the whole run.
                            Dim i As Long = 0
                            ' n is read from Count once, before the loop. When no insert throws,
                            ' it equals the number of RecordEvent calls made for this invoice.
                            Dim n As Long = invT2.linkedTxnList.Count
                            For Each invL As LinkedTxn In invT2.linkedTxnList
                                i = i + 1
                                ' For an invoice with three linked transactions, the events carry
                                ' (1,3), (2,3) and (3,3). If the second insert throws, the third
                                ' event is not raised.
                                RaiseEvent RecordEvent(i, n)
                                myWhat = ""
                                myValues = ""
                                ' The text is rebuilt from the table prefix for every linked row.
                                ' Each row's column set depends only on its own non-empty fields.
                                mySQLQuery = "INSERT INTO linkedtxnret ( "
                                commandOracle = New OracleCommand()
                                With commandOracle
                                    .Parameters.Clear()
                                    ' This TxnID is the linked transaction's own value from invL,
                                    ' not the invoice's TxnID.
                                    If invL.TxnID <> "" Then
                                        ' Each linked row is its own INSERT on its own command, so
                                        ' one invoice's rows are written one statement at a time.
                                        .Parameters.Add(New OracleParameter("TxnID", invL.TxnID))
                                        myWhat += "TxnID"
                                        myValues += ":TxnID"
                                    End If
                                    If invL.TxnType <> "" Then
                                        .Parameters.Add(New OracleParameter("TxnType", invL.TxnType))
                                        myWhat += ",TxnType"
                                        myValues += ",:TxnType"
                                    End If
                                    If invL.TxnDate <> "" Then
                                        ' Same culture-dependent date parse as the header. A bad
                                        ' date ends this invoice's linked rows at this point.
                                        .Parameters.Add(New OracleParameter("TxnDate", Convert.ToDateTime(invL.TxnDate)))
                                        myWhat += ",TxnDate"
                                        myValues += ",:TxnDate"
                                    End If
                                    If invL.RefNumber <> "" Then
                                        .Parameters.Add(New OracleParameter("RefNumber", invL.RefNumber))
                                        myWhat += ",RefNumber"
                                        myValues += ",:RefNumber"
                                    End If
                                    If invL.LinkType <> "" Then
                                        .Parameters.Add(New OracleParameter("LinkType", invL.LinkType))
                                        myWhat += ",LinkType"
                                        myValues += ",:LinkType"
                                    End If
                                    If invL.Amount <> "" Then
                                        ' Amount uses the invariant-culture decimal parse. An
                                        ' unparsable amount throws before this row's INSERT runs.
                                        .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(invL.Amount, Globalization.CultureInfo.InvariantCulture)))
                                        myWhat += ",Amount"
                                        myValues += ",:Amount"
                                    End If
                                    ' PARENT_IDKEY is taken from the child object as it stands;
                                    ' this method does not fill it from the invoice.
                                    If invL.PARENT_IDKEY <> "" Then
                                        .Parameters.Add(New OracleParameter("PARENT_IDKEY", invL.PARENT_IDKEY))
                                        myWhat += ",PARENT_IDKEY"
                                        myValues += ",:PARENT_IDKEY"
                                    End If
                                    ' -1 marks SeqNum as unset, and the column is then left out.
                                    ' Any other value, including 0, is written as its string form,
                                    ' for example 3 becomes "3".
                                    If invL.SeqNum <> -1 Then
                                        ' SeqNum is bound as a string parameter, so any conversion
                                        ' to the column's type is left to the database.
                                        .Parameters.Add(New OracleParameter("SeqNum", invL.SeqNum.ToString))
                                        myWhat += ",SeqNum"
                                        myValues += ",:SeqNum"
                                    End If
                                    ' Example: a linked row with TxnID, TxnType and Amount set
                                    ' becomes INSERT INTO linkedtxnret ( TxnID,TxnType,Amount )
                                    ' VALUES ( :TxnID,:TxnType,:Amount ).
                                    mySQLQuery += myWhat & " ) VALUES ( " & myValues & " )"
                                    ' The same open connection serves the header pass and every
                                    ' child insert.
                                    .Connection = oConnOracle
                                    .CommandType = CommandType.Text
                                    .CommandText = mySQLQuery
                                End With
                                ' A throw here skips this command's Dispose on the next line and
                                ' goes to the Catch, which disposes it.
                                commandOracle.ExecuteNonQuery()
                                ' The command is disposed before the next linked row creates a new
                                ' one.
                                commandOracle.Dispose()
                            Next
                        End If
                    Catch ex As Exception
                        ' A failure stops only the remaining linked rows of this invoice. The next
                        ' invoice still gets its own delete and inserts.
                        If commandOracle IsNot Nothing Then commandOracle.Dispose()
                        ' The entry names the invoice's TxnID, not the linked transaction's own
                        ' TxnID, so the failing row is identified only through the invoice it
                        ' belongs to.
                        glog.LogEntry(gError, "Error Populating Oracle db. TxnID:" & invT2.TxnID & ". " & ex.Message, gMyName, False)
                        ' After the Catch, the loop continues with the next invoice. Its cancel
                        ' check and delete run as usual.
                        NewError(TableNameQB, "Populating Oracle db", ex.Message, "", Nothing)
                    End Try
                Else
                    ' This delete is outside any Try in this method, so an exception from it
                    ' leaves OraclePopulate and reaches the caller, and the remaining invoices and
                    ' passes are skipped. No cancel check runs in this branch.
                    DeleteChildRecordFromDB("linkedtxnret", invT2.TxnID)
                End If
            Next
            ' Third pass: invoice lines that are not inside a group.
            For Each invT3 As Invoice In _invoiceList
                ' An invoice with no lines gets only the delete, so its previously stored lines
                ' are removed.
                If invT3.invoiceLineRetList.Count > 0 Then
                    ' The Try covers the cancel check, the delete and every line insert for this
                    ' invoice.
                    Try
                        If gCancel = True Then
                            ' Raising CancelEvent here happens after the header pass and any
                            ' earlier child passes have completed for all invoices.
                            RaiseEvent CancelEvent()
                            ' Exiting here leaves the fourth pass unstarted for every invoice.
                            Exit Sub
                        Else
                            ' Deletion here is keyed by the invoice's TxnID, and it runs before
                            ' any of this invoice's lines are inserted.
                            DeleteChildRecordFromDB("invoicelineret", invT3.TxnID)
                            ' The status text changes from the linked-transaction label to this
                            ' one, telling listeners which pass is running.
                            RaiseEvent StatusEvent("Sending to database: InvoiceLineRet")
                            Dim i As Long = 0
                            ' n counts only the lines directly on the invoice. Lines nested in
                            ' groups are written in the fourth pass and are not part of this
                            ' figure.
                            Dim n As Long = invT3.invoiceLineRetList.Count
                            ' One INSERT per line. Each line's own empty fields are left out
                            ' independently of the other lines.
                            For Each invL As InvoiceLineRet In invT3.invoiceLineRetList
                                i = i + 1
                                ' The position restarts at 1 for each invoice's lines, in the same
                                ' way as in the linked pass.
                                RaiseEvent RecordEvent(i, n)
                                myWhat = ""
                                myValues = ""
                                ' Each line gets a fresh prefix and fresh column lists, so text
                                ' from the previous line cannot leak into this statement.
                                mySQLQuery = "INSERT INTO invoicelineret ( "
                                commandOracle = New OracleCommand()
                                With commandOracle
                                    .Parameters.Clear()
                                    If invL.TxnLineID <> "" Then
                                        ' TxnLineID opens each line's column list. The fourth pass
                                        ' uses a group's TxnLineID as the key when it clears that
                                        ' group's nested lines from this same table.
                                        .Parameters.Add(New OracleParameter("TxnLineID", invL.TxnLineID))
                                        myWhat += "TxnLineID"
                                        myValues += ":TxnLineID"
                                    End If
                                    If invL.ItemRef_ListID <> "" Then
                                        ' ItemRef is written as a ListID and FullName pair, each
                                        ' part only when non-empty.
                                        .Parameters.Add(New OracleParameter("ItemRef_ListID", invL.ItemRef_ListID))
                                        myWhat += ",ItemRef_ListID"
                                        myValues += ",:ItemRef_ListID"
                                    End If
                                    If invL.ItemRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("ItemRef_FullName", invL.ItemRef_FullName))
                                        myWhat += ",ItemRef_FullName"
                                        myValues += ",:ItemRef_FullName"
                                    End If
                                    ' The property Desc is written to the column Description, and
                                    ' the parameter uses the column's name.
                                    If invL.Desc <> "" Then
                                        .Parameters.Add(New OracleParameter("Description", invL.Desc))
                                        myWhat += ",Description"
                                        myValues += ",:Description"
                                    End If
                                    ' Quantity, Rate, RatePercent, Amount and TaxAmount use the
                                    ' same invariant-culture decimal parse as the header amounts.
                                    If invL.Quantity <> "" Then
                                        ' Quantity is parsed under the invariant culture: "2.5" is
                                        ' stored as 2.5, and "-1" as -1. A negative quantity is
                                        ' not rejected here.
                                        .Parameters.Add(New OracleParameter("Quantity", Convert.ToDecimal(invL.Quantity, Globalization.CultureInfo.InvariantCulture)))
                                        myWhat += ",Quantity"
                                        myValues += ",:Quantity"
                                    End If
                                    If invL.UnitOfMeasure <> "" Then
                                        ' UnitOfMeasure is bound as text.
                                        .Parameters.Add(New OracleParameter("UnitOfMeasure", invL.UnitOfMeasure))
                                        myWhat += ",UnitOfMeasure"
                                        myValues += ",:UnitOfMeasure"
                                    End If
                                    If invL.OverrideUOMSetRef_ListID <> "" Then
                                        ' OverrideUOMSetRef is another reference pair whose halves
                                        ' are written independently.
                                        .Parameters.Add(New OracleParameter("OverrideUOMSetRef_ListID", invL.OverrideUOMSetRef_ListID))
                                        myWhat += ",OverrideUOMSetRef_ListID"
                                        myValues += ",:OverrideUOMSetRef_ListID"
                                    End If
                                    If invL.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("OverrideUOMSetRef_FullName", invL.OverrideUOMSetRef_FullName))
                                        myWhat += ",OverrideUOMSetRef_FullName"
                                        myValues += ",:OverrideUOMSetRef_FullName"
                                    End If
                                    If invL.Rate <> "" Then
                                        ' Rate and RatePercent are separate columns with separate
                                        ' guards, so a line can carry either, both or neither. No
                                        ' check here makes them exclusive.
                                        .Parameters.Add(New OracleParameter("Rate", Convert.ToDecimal(invL.Rate, Globalization.CultureInfo.InvariantCulture)))
                                        myWhat += ",Rate"
                                        myValues += ",:Rate"
                                    End If
                                    ' RatePercent is stored as given, not scaled: "10" is written
                                    ' as 10.
                                    If invL.RatePercent <> "" Then
                                        .Parameters.Add(New OracleParameter("RatePercent", Convert.ToDecimal(invL.RatePercent, Globalization.CultureInfo.InvariantCulture)))
                                        myWhat += ",RatePercent"
                                        myValues += ",:RatePercent"
                                    End If
                                    If invL.ClassRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("ClassRef_ListID", invL.ClassRef_ListID))
                                        myWhat += ",ClassRef_ListID"
                                        myValues += ",:ClassRef_ListID"
                                    End If
                                    If invL.ClassRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("ClassRef_FullName", invL.ClassRef_FullName))
                                        myWhat += ",ClassRef_FullName"
                                        myValues += ",:ClassRef_FullName"
                                    End If
                                    If invL.Amount <> "" Then
                                        ' Amount is stored as received and not recomputed from
                                        ' Quantity and Rate. A line with Quantity 2 and Rate 10
                                        ' stores whatever Amount it carried.
                                        .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(invL.Amount, Globalization.CultureInfo.InvariantCulture)))
                                        myWhat += ",Amount"
                                        myValues += ",:Amount"
                                    End If
                                    If invL.TaxAmount <> "" Then
                                        ' TaxAmount uses the same invariant-culture parse as
                                        ' Amount.
                                        .Parameters.Add(New OracleParameter("TaxAmount", Convert.ToDecimal(invL.TaxAmount, Globalization.CultureInfo.InvariantCulture)))
                                        myWhat += ",TaxAmount"
                                        myValues += ",:TaxAmount"
                                    End If
                                    If invL.InvSiteRef_ListID <> "" Then
                                        ' The site and site-location references are two more
                                        ' ListID and FullName pairs, each part written only when
                                        ' non-empty.
                                        .Parameters.Add(New OracleParameter("InvSiteRef_ListID", invL.InvSiteRef_ListID))
                                        myWhat += ",InvSiteRef_ListID"
                                        myValues += ",:InvSiteRef_ListID"
                                    End If
                                    If invL.InvSiteRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("InvSiteRef_FullName", invL.InvSiteRef_FullName))
                                        myWhat += ",InvSiteRef_FullName"
                                        myValues += ",:InvSiteRef_FullName"
                                    End If
                                    If invL.InvSiteLocRef_ListID <> "" Then
                                        .Parameters.Add(New OracleParameter("InvSiteLocRef_ListID", invL.InvSiteLocRef_ListID))
                                        myWhat += ",InvSiteLocRef_ListID"
                                        myValues += ",:InvSiteLocRef_ListID"
                                    End If
                                    If invL.InvSiteLocRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("InvSiteLocRef_FullName", invL.InvSiteLocRef_FullName))
                                        myWhat += ",InvSiteLocRef_FullName"
                                        myValues += ",:InvSiteLocRef_FullName"
                                    End If
                                    If invL.SerialNumber <> "" Then
                                        ' SerialNumber and LotNumber are bound as text with no
                                        ' format check.
                                        .Parameters.Add(New OracleParameter("SerialNumber", invL.SerialNumber))
                                        myWhat += ",SerialNumber"
                                        myValues += ",:SerialNumber"
                                    End If
                                    If invL.LotNumber <> "" Then
                                        .Parameters.Add(New OracleParameter("LotNumber", invL.LotNumber))
                                        myWhat += ",LotNumber"
                                        myValues += ",:LotNumber"
                                    End If
                                    ' ServiceDate uses the same current-culture date parse. A bad
                                    ' value throws before this line's INSERT runs.
                                    If invL.ServiceDate <> "" Then
                                        .Parameters.Add(New OracleParameter("ServiceDate", Convert.ToDateTime(invL.ServiceDate)))
                                        myWhat += ",ServiceDate"
                                        myValues += ",:ServiceDate"
                                    End If
                                    If invL.SalesTaxCodeRef_ListID <> "" Then
                                        ' SalesTaxCodeRef is a reference pair, guarded like the
                                        ' others.
                                        .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", invL.SalesTaxCodeRef_ListID))
                                        myWhat += ",SalesTaxCodeRef_ListID"
                                        myValues += ",:SalesTaxCodeRef_ListID"
                                    End If
                                    If invL.SalesTaxCodeRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", invL.SalesTaxCodeRef_FullName))
                                        myWhat += ",SalesTaxCodeRef_FullName"
                                        myValues += ",:SalesTaxCodeRef_FullName"
                                    End If
                                    If invL.IsTaxable <> "" Then
                                        ' IsTaxable is bound as the text received, like the header
                                        ' flags.
                                        .Parameters.Add(New OracleParameter("IsTaxable", invL.IsTaxable))
                                        myWhat += ",IsTaxable"
                                        myValues += ",:IsTaxable"
                                    End If
                                    If invL.Other1 <> "" Then
                                        ' Other1 and Other2 are free-text columns, written only
                                        ' when non-empty.
                                        .Parameters.Add(New OracleParameter("Other1", invL.Other1))
                                        myWhat += ",Other1"
                                        myValues += ",:Other1"
                                    End If
                                    If invL.Other2 <> "" Then
                                        .Parameters.Add(New OracleParameter("Other2", invL.Other2))
                                        myWhat += ",Other2"
                                        myValues += ",:Other2"
                                    End If
                                    If invL.LinkToTxn_TxnID <> "" Then
                                        ' The LinkToTxn pair is copied as text. No check here
                                        ' confirms that the named transaction or line exists.
                                        .Parameters.Add(New OracleParameter("LinkToTxn_TxnID", invL.LinkToTxn_TxnID))
                                        myWhat += ",LinkToTxn_TxnID"
                                        myValues += ",:LinkToTxn_TxnID"
                                    End If
                                    If invL.LinkToTxn_TxnLineID <> "" Then
                                        .Parameters.Add(New OracleParameter("LinkToTxn_TxnLineID", invL.LinkToTxn_TxnLineID))
                                        myWhat += ",LinkToTxn_TxnLineID"
                                        myValues += ",:LinkToTxn_TxnLineID"
                                    End If
                                    If invL.CustomField1 <> "" Then
                                        ' Line custom fields follow the header rule: each is
                                        ' written only when it carries text.
                                        .Parameters.Add(New OracleParameter("CustomField1", invL.CustomField1))
                                        myWhat += ",CustomField1"
                                        myValues += ",:CustomField1"
                                    End If
                                    If invL.CustomField2 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField2", invL.CustomField2))
                                        myWhat += ",CustomField2"
                                        myValues += ",:CustomField2"
                                    End If
                                    If invL.CustomField3 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField3", invL.CustomField3))
                                        myWhat += ",CustomField3"
                                        myValues += ",:CustomField3"
                                    End If
                                    If invL.CustomField4 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField4", invL.CustomField4))
                                        myWhat += ",CustomField4"
                                        myValues += ",:CustomField4"
                                    End If
                                    If invL.CustomField5 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField5", invL.CustomField5))
                                        myWhat += ",CustomField5"
                                        myValues += ",:CustomField5"
                                    End If
                                    If invL.CustomField6 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField6", invL.CustomField6))
                                        myWhat += ",CustomField6"
                                        myValues += ",:CustomField6"
                                    End If
                                    If invL.CustomField7 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField7", invL.CustomField7))
                                        myWhat += ",CustomField7"
                                        myValues += ",:CustomField7"
                                    End If
                                    If invL.CustomField8 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField8", invL.CustomField8))
                                        myWhat += ",CustomField8"
                                        myValues += ",:CustomField8"
                                    End If
                                    If invL.CustomField9 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField9", invL.CustomField9))
                                        myWhat += ",CustomField9"
                                        myValues += ",:CustomField9"
                                    End If
                                    If invL.CustomField10 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField10", invL.CustomField10))
                                        myWhat += ",CustomField10"
                                        myValues += ",:CustomField10"
                                    End If
                                    If invL.CustomField11 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField11", invL.CustomField11))
                                        myWhat += ",CustomField11"
                                        myValues += ",:CustomField11"
                                    End If
                                    If invL.CustomField12 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField12", invL.CustomField12))
                                        myWhat += ",CustomField12"
                                        myValues += ",:CustomField12"
                                    End If
                                    If invL.CustomField13 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField13", invL.CustomField13))
                                        myWhat += ",CustomField13"
                                        myValues += ",:CustomField13"
                                    End If
                                    If invL.CustomField14 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField14", invL.CustomField14))
                                        myWhat += ",CustomField14"
                                        myValues += ",:CustomField14"
                                    End If
                                    If invL.CustomField15 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField15", invL.CustomField15))
                                        myWhat += ",CustomField15"
                                        myValues += ",:CustomField15"
                                    End If
                                    If invL.PARENT_IDKEY <> "" Then
                                        ' PARENT_IDKEY comes from the line object as it stands.
                                        ' This method does not fill it from the invoice.
                                        .Parameters.Add(New OracleParameter("PARENT_IDKEY", invL.PARENT_IDKEY))
                                        myWhat += ",PARENT_IDKEY"
                                        myValues += ",:PARENT_IDKEY"
                                    End If
                                    If invL.GroupPARENT_IDKEY <> "" Then
                                        ' For lines in this pass, GroupPARENT_IDKEY is written
                                        ' only when the line itself carries a value.
                                        .Parameters.Add(New OracleParameter("GroupPARENT_IDKEY", invL.GroupPARENT_IDKEY))
                                        myWhat += ",GroupPARENT_IDKEY"
                                        myValues += ",:GroupPARENT_IDKEY"
                                    End If
                                    ' Same SeqNum rule as the linked rows: -1 leaves the column
                                    ' out, and any other value is written as text.
                                    If invL.SeqNum <> -1 Then
                                        ' SeqNum is bound as its string form, the same as in the
                                        ' linked rows.
                                        .Parameters.Add(New OracleParameter("SeqNum", invL.SeqNum.ToString))
                                        myWhat += ",SeqNum"
                                        myValues += ",:SeqNum"
                                    End If
                                    ' The text is built fresh for every line, so two lines of the
                                    ' same invoice can insert different column sets.
                                    mySQLQuery += myWhat & " ) VALUES ( " & myValues & " )"
                                    ' The connection is attached after all parameters, as in every
                                    ' other statement in this method.
                                    .Connection = oConnOracle
                                    .CommandType = CommandType.Text
                                    .CommandText = mySQLQuery
                                End With
                                ' A throw here skips this line's Dispose and the invoice's
                                ' remaining lines, and the Catch handles both.
                                commandOracle.ExecuteNonQuery()
                                ' The command is disposed before the next line creates a new one.
                                commandOracle.Dispose()
                            Next
                        End If
                    Catch ex As Exception
                        ' The error entry names the invoice, not the line. The lines of this
                        ' invoice that follow the failing one are not inserted.
                        If commandOracle IsNot Nothing Then commandOracle.Dispose()
                        ' The log names the invoice's TxnID. The failing line's TxnLineID is not
                        ' recorded.
                        glog.LogEntry(gError, "Error Populating Oracle db. TxnID:" & invT3.TxnID & ". " & ex.Message, gMyName, False)
                        ' As in the other passes, the loop moves on to the next invoice after
                        ' recording the error.
                        NewError(TableNameQB, "Populating Oracle db", ex.Message, "", Nothing)
                    End Try
                Else
                    ' This delete also sits outside any Try, so an exception here ends the method
                    ' and reaches the caller. No cancel check runs in this branch.
                    DeleteChildRecordFromDB("invoicelineret", invT3.TxnID)
                End If
            Next
            ' Fourth pass: line groups, each followed by the lines it contains.
            For Each invT4 As Invoice In _invoiceList
                ' An invoice with no groups gets only the delete, so its stored groups are
                ' removed.
                If invT4.invoiceLineGroupRetList.Count > 0 Then
                    ' The Try covers the group delete, every group insert and every nested line
                    ' insert for this invoice, so a single Catch serves all of them.
                    Try
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            ' Leaving here stops the fourth pass. Groups already written for
                            ' earlier invoices stay.
                            Exit Sub
                        Else
                            ' Group rows are cleared by the invoice's TxnID before any group of
                            ' this invoice is inserted.
                            DeleteChildRecordFromDB("invoicelinegroupret", invT4.TxnID)
                            ' The status text names only the group table, although nested lines
                            ' are written under it as well.
                            RaiseEvent StatusEvent("Sending to database: InvoiceLineGroupRet")
                            Dim i As Long = 0
                            ' n counts groups, not the lines nested inside them.
                            Dim n As Long = invT4.invoiceLineGroupRetList.Count
                            For Each invL As InvoiceLineGroupRet In invT4.invoiceLineGroupRetList
                                i = i + 1
                                ' Progress counts groups only. Lines nested in a group do not
                                ' raise RecordEvent.
                                RaiseEvent RecordEvent(i, n)
                                ' Each group starts with empty column lists and builds its own
                                ' INSERT.
                                myWhat = ""
                                myValues = ""
                                mySQLQuery = "INSERT INTO invoicelinegroupret ( "
                                commandOracle = New OracleCommand()
                                With commandOracle
                                    .Parameters.Clear()
                                    If invL.TxnLineID <> "" Then
                                        ' The group's TxnLineID is also the key passed to the
                                        ' nested-line delete after this group's row is inserted.
                                        .Parameters.Add(New OracleParameter("TxnLineID", invL.TxnLineID))
                                        myWhat += "TxnLineID"
                                        myValues += ":TxnLineID"
                                    End If
                                    If invL.ItemGroupRef_ListID <> "" Then
                                        ' ItemGroupRef is written as a ListID and FullName pair,
                                        ' guarded separately.
                                        .Parameters.Add(New OracleParameter("ItemGroupRef_ListID", invL.ItemGroupRef_ListID))
                                        myWhat += ",ItemGroupRef_ListID"
                                        myValues += ",:ItemGroupRef_ListID"
                                    End If
                                    If invL.ItemGroupRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("ItemGroupRef_FullName", invL.ItemGroupRef_FullName))
                                        myWhat += ",ItemGroupRef_FullName"
                                        myValues += ",:ItemGroupRef_FullName"
                                    End If
                                    If invL.Desc <> "" Then
                                        ' As with lines, the property Desc is written to the
                                        ' Description column.
                                        .Parameters.Add(New OracleParameter("Description", invL.Desc))
                                        myWhat += ",Description"
                                        myValues += ",:Description"
                                    End If
                                    If invL.Quantity <> "" Then
                                        ' The group's Quantity uses the invariant-culture decimal
                                        ' parse.
                                        .Parameters.Add(New OracleParameter("Quantity", Convert.ToDecimal(invL.Quantity, Globalization.CultureInfo.InvariantCulture)))
                                        myWhat += ",Quantity"
                                        myValues += ",:Quantity"
                                    End If
                                    If invL.UnitOfMeasure <> "" Then
                                        .Parameters.Add(New OracleParameter("UnitOfMeasure", invL.UnitOfMeasure))
                                        myWhat += ",UnitOfMeasure"
                                        myValues += ",:UnitOfMeasure"
                                    End If
                                    If invL.OverrideUOMSetRef_ListID <> "" Then
                                        ' The group's OverrideUOMSetRef pair is written only where
                                        ' each part is non-empty.
                                        .Parameters.Add(New OracleParameter("OverrideUOMSetRef_ListID", invL.OverrideUOMSetRef_ListID))
                                        myWhat += ",OverrideUOMSetRef_ListID"
                                        myValues += ",:OverrideUOMSetRef_ListID"
                                    End If
                                    If invL.OverrideUOMSetRef_FullName <> "" Then
                                        .Parameters.Add(New OracleParameter("OverrideUOMSetRef_FullName", invL.OverrideUOMSetRef_FullName))
                                        myWhat += ",OverrideUOMSetRef_FullName"
                                        myValues += ",:OverrideUOMSetRef_FullName"
                                    End If
                                    ' IsPrintItemsInGroup is bound as the text received, like the
                                    ' header flags.
                                    If invL.IsPrintItemsInGroup <> "" Then
                                        .Parameters.Add(New OracleParameter("IsPrintItemsInGroup", invL.IsPrintItemsInGroup))
                                        myWhat += ",IsPrintItemsInGroup"
                                        myValues += ",:IsPrintItemsInGroup"
                                    End If
                                    ' TotalAmount uses the same invariant-culture decimal parse as
                                    ' the other amounts.
                                    If invL.TotalAmount <> "" Then
                                        .Parameters.Add(New OracleParameter("TotalAmount", Convert.ToDecimal(invL.TotalAmount, Globalization.CultureInfo.InvariantCulture)))
                                        myWhat += ",TotalAmount"
                                        myValues += ",:TotalAmount"
                                    End If
                                    If invL.CustomField1 <> "" Then
                                        ' Group custom fields follow the same rule as lines and
                                        ' headers.
                                        .Parameters.Add(New OracleParameter("CustomField1", invL.CustomField1))
                                        myWhat += ",CustomField1"
                                        myValues += ",:CustomField1"
                                    End If
                                    If invL.CustomField2 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField2", invL.CustomField2))
                                        myWhat += ",CustomField2"
                                        myValues += ",:CustomField2"
                                    End If
                                    If invL.CustomField3 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField3", invL.CustomField3))
                                        myWhat += ",CustomField3"
                                        myValues += ",:CustomField3"
                                    End If
                                    If invL.CustomField4 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField4", invL.CustomField4))
                                        myWhat += ",CustomField4"
                                        myValues += ",:CustomField4"
                                    End If
                                    If invL.CustomField5 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField5", invL.CustomField5))
                                        myWhat += ",CustomField5"
                                        myValues += ",:CustomField5"
                                    End If
                                    If invL.CustomField6 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField6", invL.CustomField6))
                                        myWhat += ",CustomField6"
                                        myValues += ",:CustomField6"
                                    End If
                                    If invL.CustomField7 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField7", invL.CustomField7))
                                        myWhat += ",CustomField7"
                                        myValues += ",:CustomField7"
                                    End If
                                    If invL.CustomField8 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField8", invL.CustomField8))
                                        myWhat += ",CustomField8"
                                        myValues += ",:CustomField8"
                                    End If
                                    If invL.CustomField9 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField9", invL.CustomField9))
                                        myWhat += ",CustomField9"
                                        myValues += ",:CustomField9"
                                    End If
                                    If invL.CustomField10 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField10", invL.CustomField10))
                                        myWhat += ",CustomField10"
                                        myValues += ",:CustomField10"
                                    End If
                                    If invL.CustomField11 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField11", invL.CustomField11))
                                        myWhat += ",CustomField11"
                                        myValues += ",:CustomField11"
                                    End If
                                    If invL.CustomField12 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField12", invL.CustomField12))
                                        myWhat += ",CustomField12"
                                        myValues += ",:CustomField12"
                                    End If
                                    If invL.CustomField13 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField13", invL.CustomField13))
                                        myWhat += ",CustomField13"
                                        myValues += ",:CustomField13"
                                    End If
                                    If invL.CustomField14 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField14", invL.CustomField14))
                                        myWhat += ",CustomField14"
                                        myValues += ",:CustomField14"
                                    End If
                                    If invL.CustomField15 <> "" Then
                                        .Parameters.Add(New OracleParameter("CustomField15", invL.CustomField15))
                                        myWhat += ",CustomField15"
                                        myValues += ",:CustomField15"
                                    End If
                                    If invL.PARENT_IDKEY <> "" Then
                                        ' The group's PARENT_IDKEY is taken from the group object
                                        ' as it stands.
                                        .Parameters.Add(New OracleParameter("PARENT_IDKEY", invL.PARENT_IDKEY))
                                        myWhat += ",PARENT_IDKEY"
                                        myValues += ",:PARENT_IDKEY"
                                    End If
                                    ' Same SeqNum rule: -1 leaves the column out.
                                    If invL.SeqNum <> -1 Then
                                        ' SeqNum is bound as its string form.
                                        .Parameters.Add(New OracleParameter("SeqNum", invL.SeqNum.ToString))
                                        myWhat += ",SeqNum"
                                        myValues += ",:SeqNum"
                                    End If
                                    ' Example: a group with TxnLineID, ItemGroupRef_ListID and
                                    ' TotalAmount set gives "INSERT INTO invoicelinegroupret (
                                    ' TxnLineID,ItemGroupRef_ListID,TotalAmount ) VALUES (
                                    ' :TxnLineID,:ItemGroupRef_ListID,:TotalAmount )".
                                    mySQLQuery += myWhat & " ) VALUES ( " & myValues & " )"
                                    ' The group insert uses the same shared connection as its
                                    ' nested lines.
                                    .Connection = oConnOracle
                                    .CommandType = CommandType.Text
                                    .CommandText = mySQLQuery
                                End With
                                ' The group's row is inserted before its lines are touched. If a
                                ' nested line then fails, the group row stays and that invoice's
                                ' remaining groups are not written.
                                commandOracle.ExecuteNonQuery()
                                ' The group's command is disposed before the nested-line delete
                                ' and before any nested command is created.
                                commandOracle.Dispose()
                                ' Nested lines are cleared by the group's TxnLineID, not by the
                                ' invoice's TxnID. This call runs once per group, after the group
                                ' row is inserted. It runs even when the group has no lines, so a
                                ' group that now has no lines loses its old ones.
                                DeleteChildRecordFromDB("invoicelineret", invL.TxnLineID)
                                ' Cancellation is not checked inside this loop. A cancel request
                                ' takes effect only at the next invoice.
                                For Each invL2 As InvoiceLineRet In invL.invoiceLineRetList
                                    ' Each nested line resets the shared builders, because the
                                    ' group statement just built left its own columns in them.
                                    myWhat = ""
                                    myValues = ""
                                    ' Nested lines go to invoicelineret, the same table the third
                                    ' pass writes, with the same set of optional columns.
                                    mySQLQuery = "INSERT INTO invoicelineret ( "
                                    commandOracle = New OracleCommand()
                                    With commandOracle
                                        ' The Clear acts on a freshly created command, so only the
                                        ' Add calls below fix the bind order.
                                        .Parameters.Clear()
                                        ' The column set matches the line insert in the third
                                        ' pass, because both write to invoicelineret.
                                        If invL2.TxnLineID <> "" Then
                                            ' A nested line's own TxnLineID opens its column list,
                                            ' just as for plain lines.
                                            .Parameters.Add(New OracleParameter("TxnLineID", invL2.TxnLineID))
                                            myWhat += "TxnLineID"
                                            myValues += ":TxnLineID"
                                        End If
                                        If invL2.ItemRef_ListID <> "" Then
                                            .Parameters.Add(New OracleParameter("ItemRef_ListID", invL2.ItemRef_ListID))
                                            myWhat += ",ItemRef_ListID"
                                            myValues += ",:ItemRef_ListID"
                                        End If
                                        If invL2.ItemRef_FullName <> "" Then
                                            .Parameters.Add(New OracleParameter("ItemRef_FullName", invL2.ItemRef_FullName))
                                            myWhat += ",ItemRef_FullName"
                                            myValues += ",:ItemRef_FullName"
                                        End If
                                        If invL2.Desc <> "" Then
                                            .Parameters.Add(New OracleParameter("Description", invL2.Desc))
                                            myWhat += ",Description"
                                            myValues += ",:Description"
                                        End If
                                        If invL2.Quantity <> "" Then
                                            ' Quantity and the other amounts of a nested line are
                                            ' parsed under the invariant culture, as for plain
                                            ' lines.
                                            .Parameters.Add(New OracleParameter("Quantity", Convert.ToDecimal(invL2.Quantity, Globalization.CultureInfo.InvariantCulture)))
                                            myWhat += ",Quantity"
                                            myValues += ",:Quantity"
                                        End If
                                        If invL2.UnitOfMeasure <> "" Then
                                            .Parameters.Add(New OracleParameter("UnitOfMeasure", invL2.UnitOfMeasure))
                                            myWhat += ",UnitOfMeasure"
                                            myValues += ",:UnitOfMeasure"
                                        End If
                                        If invL2.OverrideUOMSetRef_ListID <> "" Then
                                            .Parameters.Add(New OracleParameter("OverrideUOMSetRef_ListID", invL2.OverrideUOMSetRef_ListID))
                                            myWhat += ",OverrideUOMSetRef_ListID"
                                            myValues += ",:OverrideUOMSetRef_ListID"
                                        End If
                                        If invL2.OverrideUOMSetRef_FullName <> "" Then
                                            .Parameters.Add(New OracleParameter("OverrideUOMSetRef_FullName", invL2.OverrideUOMSetRef_FullName))
                                            myWhat += ",OverrideUOMSetRef_FullName"
                                            myValues += ",:OverrideUOMSetRef_FullName"
                                        End If
                                        If invL2.Rate <> "" Then
                                            ' Rate and RatePercent stay independent for nested
                                            ' lines as well.
                                            .Parameters.Add(New OracleParameter("Rate", Convert.ToDecimal(invL2.Rate, Globalization.CultureInfo.InvariantCulture)))
                                            myWhat += ",Rate"
                                            myValues += ",:Rate"
                                        End If
                                        If invL2.RatePercent <> "" Then
                                            .Parameters.Add(New OracleParameter("RatePercent", Convert.ToDecimal(invL2.RatePercent, Globalization.CultureInfo.InvariantCulture)))
                                            myWhat += ",RatePercent"
                                            myValues += ",:RatePercent"
                                        End If
                                        If invL2.ClassRef_ListID <> "" Then
                                            .Parameters.Add(New OracleParameter("ClassRef_ListID", invL2.ClassRef_ListID))
                                            myWhat += ",ClassRef_ListID"
                                            myValues += ",:ClassRef_ListID"
                                        End If
                                        If invL2.ClassRef_FullName <> "" Then
                                            .Parameters.Add(New OracleParameter("ClassRef_FullName", invL2.ClassRef_FullName))
                                            myWhat += ",ClassRef_FullName"
                                            myValues += ",:ClassRef_FullName"
                                        End If
                                        If invL2.Amount <> "" Then
                                            ' Amount is stored as received, with no recomputation
                                            ' from Quantity and Rate.
                                            .Parameters.Add(New OracleParameter("Amount", Convert.ToDecimal(invL2.Amount, Globalization.CultureInfo.InvariantCulture)))
                                            myWhat += ",Amount"
                                            myValues += ",:Amount"
                                        End If
                                        If invL2.TaxAmount <> "" Then
                                            .Parameters.Add(New OracleParameter("TaxAmount", Convert.ToDecimal(invL2.TaxAmount, Globalization.CultureInfo.InvariantCulture)))
                                            myWhat += ",TaxAmount"
                                            myValues += ",:TaxAmount"
                                        End If
                                        If invL2.InvSiteRef_ListID <> "" Then
                                            .Parameters.Add(New OracleParameter("InvSiteRef_ListID", invL2.InvSiteRef_ListID))
                                            myWhat += ",InvSiteRef_ListID"
                                            myValues += ",:InvSiteRef_ListID"
                                        End If
                                        If invL2.InvSiteRef_FullName <> "" Then
                                            .Parameters.Add(New OracleParameter("InvSiteRef_FullName", invL2.InvSiteRef_FullName))
                                            myWhat += ",InvSiteRef_FullName"
                                            myValues += ",:InvSiteRef_FullName"
                                        End If
                                        If invL2.InvSiteLocRef_ListID <> "" Then
                                            .Parameters.Add(New OracleParameter("InvSiteLocRef_ListID", invL2.InvSiteLocRef_ListID))
                                            myWhat += ",InvSiteLocRef_ListID"
                                            myValues += ",:InvSiteLocRef_ListID"
                                        End If
                                        If invL2.InvSiteLocRef_FullName <> "" Then
                                            .Parameters.Add(New OracleParameter("InvSiteLocRef_FullName", invL2.InvSiteLocRef_FullName))
                                            myWhat += ",InvSiteLocRef_FullName"
                                            myValues += ",:InvSiteLocRef_FullName"
                                        End If
                                        If invL2.SerialNumber <> "" Then
                                            .Parameters.Add(New OracleParameter("SerialNumber", invL2.SerialNumber))
                                            myWhat += ",SerialNumber"
                                            myValues += ",:SerialNumber"
                                        End If
                                        If invL2.LotNumber <> "" Then
                                            .Parameters.Add(New OracleParameter("LotNumber", invL2.LotNumber))
                                            myWhat += ",LotNumber"
                                            myValues += ",:LotNumber"
                                        End If
                                        If invL2.ServiceDate <> "" Then
                                            ' ServiceDate uses the current-culture parse. A bad
                                            ' value throws before this nested line's INSERT runs.
                                            .Parameters.Add(New OracleParameter("ServiceDate", Convert.ToDateTime(invL2.ServiceDate)))
                                            myWhat += ",ServiceDate"
                                            myValues += ",:ServiceDate"
                                        End If
                                        If invL2.SalesTaxCodeRef_ListID <> "" Then
                                            .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID", invL2.SalesTaxCodeRef_ListID))
                                            myWhat += ",SalesTaxCodeRef_ListID"
                                            myValues += ",:SalesTaxCodeRef_ListID"
                                        End If
                                        If invL2.SalesTaxCodeRef_FullName <> "" Then
                                            .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName", invL2.SalesTaxCodeRef_FullName))
                                            myWhat += ",SalesTaxCodeRef_FullName"
                                            myValues += ",:SalesTaxCodeRef_FullName"
                                        End If
                                        If invL2.IsTaxable <> "" Then
                                            .Parameters.Add(New OracleParameter("IsTaxable", invL2.IsTaxable))
                                            myWhat += ",IsTaxable"
                                            myValues += ",:IsTaxable"
                                        End If
                                        If invL2.Other1 <> "" Then
                                            .Parameters.Add(New OracleParameter("Other1", invL2.Other1))
                                            myWhat += ",Other1"
                                            myValues += ",:Other1"
                                        End If
                                        If invL2.Other2 <> "" Then
                                            .Parameters.Add(New OracleParameter("Other2", invL2.Other2))
                                            myWhat += ",Other2"
                                            myValues += ",:Other2"
                                        End If
                                        If invL2.LinkToTxn_TxnID <> "" Then
                                            ' The LinkToTxn pair is copied as text, as in the
                                            ' third pass.
                                            .Parameters.Add(New OracleParameter("LinkToTxn_TxnID", invL2.LinkToTxn_TxnID))
                                            myWhat += ",LinkToTxn_TxnID"
                                            myValues += ",:LinkToTxn_TxnID"
                                        End If
                                        If invL2.LinkToTxn_TxnLineID <> "" Then
                                            .Parameters.Add(New OracleParameter("LinkToTxn_TxnLineID", invL2.LinkToTxn_TxnLineID))
                                            myWhat += ",LinkToTxn_TxnLineID"
                                            myValues += ",:LinkToTxn_TxnLineID"
                                        End If
                                        If invL2.CustomField1 <> "" Then
                                            ' Nested custom fields are written only when they
                                            ' carry text.
                                            .Parameters.Add(New OracleParameter("CustomField1", invL2.CustomField1))
                                            myWhat += ",CustomField1"
                                            myValues += ",:CustomField1"
                                        End If
                                        If invL2.CustomField2 <> "" Then
                                            .Parameters.Add(New OracleParameter("CustomField2", invL2.CustomField2))
                                            myWhat += ",CustomField2"
                                            myValues += ",:CustomField2"
                                        End If
                                        If invL2.CustomField3 <> "" Then
                                            .Parameters.Add(New OracleParameter("CustomField3", invL2.CustomField3))
                                            myWhat += ",CustomField3"
                                            myValues += ",:CustomField3"
                                        End If
                                        If invL2.CustomField4 <> "" Then
                                            .Parameters.Add(New OracleParameter("CustomField4", invL2.CustomField4))
                                            myWhat += ",CustomField4"
                                            myValues += ",:CustomField4"
                                        End If
                                        If invL2.CustomField5 <> "" Then
                                            .Parameters.Add(New OracleParameter("CustomField5", invL2.CustomField5))
                                            myWhat += ",CustomField5"
                                            myValues += ",:CustomField5"
                                        End If
                                        If invL2.CustomField6 <> "" Then
                                            .Parameters.Add(New OracleParameter("CustomField6", invL2.CustomField6))
                                            myWhat += ",CustomField6"
                                            myValues += ",:CustomField6"
                                        End If
                                        If invL2.CustomField7 <> "" Then
                                            .Parameters.Add(New OracleParameter("CustomField7", invL2.CustomField7))
                                            myWhat += ",CustomField7"
                                            myValues += ",:CustomField7"
                                        End If
                                        If invL2.CustomField8 <> "" Then
                                            .Parameters.Add(New OracleParameter("CustomField8", invL2.CustomField8))
                                            myWhat += ",CustomField8"
                                            myValues += ",:CustomField8"
                                        End If
                                        If invL2.CustomField9 <> "" Then
                                            .Parameters.Add(New OracleParameter("CustomField9", invL2.CustomField9))
                                            myWhat += ",CustomField9"
                                            myValues += ",:CustomField9"
                                        End If
                                        If invL2.CustomField10 <> "" Then
                                            .Parameters.Add(New OracleParameter("CustomField10", invL2.CustomField10))
                                            myWhat += ",CustomField10"
                                            myValues += ",:CustomField10"
                                        End If
                                        If invL2.CustomField11 <> "" Then
                                            .Parameters.Add(New OracleParameter("CustomField11", invL2.CustomField11))
                                            myWhat += ",CustomField11"
                                            myValues += ",:CustomField11"
                                        End If
                                        If invL2.CustomField12 <> "" Then
                                            .Parameters.Add(New OracleParameter("CustomField12", invL2.CustomField12))
                                            myWhat += ",CustomField12"
                                            myValues += ",:CustomField12"
                                        End If
                                        If invL2.CustomField13 <> "" Then
                                            .Parameters.Add(New OracleParameter("CustomField13", invL2.CustomField13))
                                            myWhat += ",CustomField13"
                                            myValues += ",:CustomField13"
                                        End If
                                        If invL2.CustomField14 <> "" Then
                                            .Parameters.Add(New OracleParameter("CustomField14", invL2.CustomField14))
                                            myWhat += ",CustomField14"
                                            myValues += ",:CustomField14"
                                        End If
                                        If invL2.CustomField15 <> "" Then
                                            .Parameters.Add(New OracleParameter("CustomField15", invL2.CustomField15))
                                            myWhat += ",CustomField15"
                                            myValues += ",:CustomField15"
                                        End If
                                        If invL2.PARENT_IDKEY <> "" Then
                                            ' PARENT_IDKEY comes from the nested line object, not
                                            ' from the group or the invoice.
                                            .Parameters.Add(New OracleParameter("PARENT_IDKEY", invL2.PARENT_IDKEY))
                                            myWhat += ",PARENT_IDKEY"
                                            myValues += ",:PARENT_IDKEY"
                                        End If
                                        ' GroupPARENT_IDKEY is written only when the nested line
                                        ' carries a value. It is not filled from the enclosing
                                        ' group here.
                                        If invL2.GroupPARENT_IDKEY <> "" Then
                                            .Parameters.Add(New OracleParameter("GroupPARENT_IDKEY", invL2.GroupPARENT_IDKEY))
                                            myWhat += ",GroupPARENT_IDKEY"
                                            myValues += ",:GroupPARENT_IDKEY"
                                        End If
                                        If invL2.SeqNum <> -1 Then
                                            ' SeqNum is bound as text, with -1 leaving the column
                                            ' out.
                                            .Parameters.Add(New OracleParameter("SeqNum", invL2.SeqNum.ToString))
                                            myWhat += ",SeqNum"
                                            myValues += ",:SeqNum"
                                        End If
                                        ' Built per nested line, like the third pass. Example:
                                        ' TxnLineID and Amount only gives INSERT INTO
                                        ' invoicelineret ( TxnLineID,Amount ) VALUES (
                                        ' :TxnLineID,:Amount ).
                                        mySQLQuery += myWhat & " ) VALUES ( " & myValues & " )"
                                        ' The connection is attached after all parameters, as
                                        ' elsewhere.
                                        .Connection = oConnOracle
                                        .CommandType = CommandType.Text
                                        .CommandText = mySQLQuery
                                    End With
                                    ' All third-pass deletes and inserts finished before the
                                    ' fourth pass began, so no third-pass delete runs after these
                                    ' nested lines are inserted. If this insert throws, nested
                                    ' lines inserted earlier for this invoice stay.
                                    commandOracle.ExecuteNonQuery()
                                    ' The command is disposed before the next nested line, or the
                                    ' next group, creates its own.
                                    commandOracle.Dispose()
                                Next
                            Next
                        End If
                    Catch ex As Exception
                        ' One error entry per invoice in this pass, whether the group row or one
                        ' of its nested lines failed.
                        If commandOracle IsNot Nothing Then commandOracle.Dispose()
                        ' The entry names only the invoice's TxnID, not the group or nested line
                        ' that failed.
                        glog.LogEntry(gError, "Error Populating Oracle db. TxnID:" & invT4.TxnID & ". " & ex.Message, gMyName, False)
                        ' After recording the error, the loop continues with the next invoice,
                        ' whose cancel check and group delete run as usual.
                        NewError(TableNameQB, "Populating Oracle db", ex.Message, "", Nothing)
                    End Try
                Else
                    ' Only the group table is named in this branch, and invoicelineret is not
                    ' passed. The call is outside any Try, so an exception from it leaves the
                    ' method, and no cancel check runs here.
                    DeleteChildRecordFromDB("invoicelinegroupret", invT4.TxnID)
                End If
            Next
        End If
    End Sub
#End Region

End Class
