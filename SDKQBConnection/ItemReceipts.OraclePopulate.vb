Imports System.Data.OleDb
Imports Enumerations
Imports MySql.Data.MySqlClient
Imports Oracle.ManagedDataAccess.Client
Partial Public Class ItemReceipts
    ''' <summary>
    ''' Writes a batch of item receipts to Oracle in passes, and each pass walks the whole list. The
    ''' first pass writes headers into itemreceipt by update or insert. When
    ''' gSupportSubTablesPopulate is on, further passes write linked transactions, expense lines,
    ''' direct item lines, and item groups with their nested lines. A last pass writes one items
    ''' index row per receipt. Each pass finishes for every receipt before the next one starts. All
    ''' statements go through the commandOracle field on oConnOracle. A cancel seen at any check
    ''' point returns from the method at once.
    ''' </summary>
    Private Sub OraclePopulate(ByVal _itemReceipList As List(Of ItemReceipt))
        ' lsql holds only the COUNT query text for the existence check, and no other statement
        ' here reads it. It is overwritten each time the check runs and otherwise keeps the
        ' previous receipt's query text.
        Dim lsql As String = ""
        ' ssql is the one text buffer for every statement this method builds, in every pass. Each
        ' Catch logs whatever it last held. If a step throws before the next assignment, the
        ' logged text can belong to an earlier statement. For example, if the removal at the start
        ' of a child receipt throws, the log shows the previous receipt's last insert.
        Dim ssql As String = ""
        ' lfields collects the comma-separated column names of the INSERT being built. Every
        ' insert here, whether header, child line or index entry, clears it first, so no column
        ' list carries over from one statement to the next.
        Dim lfields As String = ""
        ' lvalues mirrors lfields with one colon-prefixed placeholder per column, in the same
        ' order. The two are joined into "( columns ) VALUES ( placeholders )". Their entry counts
        ' must equal the number of parameters added for the statement to bind.
        Dim lvalues As String = ""
        ' count is declared outside the loop and is shared by all iterations. It holds whatever
        ' ExecuteScalar last returned. It is typed Object because ExecuteScalar returns its result
        ' boxed.
        Dim count As Object = 0
        ' failedReceipts gathers receipts whose header step threw, whether in the COUNT query, a
        ' date or number parse, or the update or insert itself. Only the items index pass reads
        ' it, through List.Contains. The child table passes walk every receipt in the list, so a
        ' receipt whose header failed still has its child rows removed and rewritten.
        Dim failedReceipts As New List(Of ItemReceipt)
        ' This Try has no Catch and an empty Finally, so it adds no handling of its own. Each
        ' receipt's exceptions are caught by the inner Try. Only an exception raised inside that
        ' inner Catch, for example by the logging call, would leave the method through here.
        Try
            ' Each receipt has its own Try. A parse or database error on one header is logged and
            ' the loop moves on to the next receipt, instead of ending the whole run.
            For Each oitemReceip In _itemReceipList
                ' Everything from the cancel check to the execution of the update or insert sits
                ' inside this Try. A throw at any of those steps, including from an event handler,
                ' lands in the Catch below, which records the receipt and moves on.
                Try
                    ' Cancellation is polled once per receipt, before any work on it. Returning
                    ' here skips the rest of the headers, all child tables and the items index for
                    ' every receipt. Receipts already written stay written.
                    If gCancel = True Then
                        ' CancelEvent is raised exactly once, and the method returns right after.
                        ' Listeners see no further status or record events from this call.
                        RaiseEvent CancelEvent()
                        ' The Return passes through the empty Finally and leaves the method.
                        ' gRecordSent, gRowsAdded and gRowsUpdated keep the values reached so far.
                        Return
                    End If
                    ' The counter advances before the receipt is tried, so the progress figure
                    ' reports receipts attempted, not receipts stored. For example, with
                    ' gtotalRecord at 10, the fourth receipt reports 4 of 10 even if its statement
                    ' later fails.
                    gRecordSent += 1
                    ' Without this reset, a failure in the COUNT query would log the previous
                    ' receipt's UPDATE or INSERT text under this receipt's TxnID.
                    ssql = ""
                    ' Progress and status are raised once per receipt. A receiver updating a
                    ' display is called once per header.
                    RaiseEvent StatusEvent("Sending to database: ItemReceipt")
                    ' gtotalRecord is only read here and is assigned outside this method, so it
                    ' must hold the batch size before the call for the fraction to mean anything.
                    ' gRecordSent is not reset here either. Across several calls it goes on from
                    ' the value it already had.
                    RaiseEvent RecordEvent(gRecordSent, gtotalRecord)
                    ' The existence check runs only when user data fields are supported,
                    ' gAppendData is empty or a refresh is writing. When none holds, no query is issued for this
                    ' receipt, and count keeps the value it already has when the update-or-insert
                    ' choice is made below.
                    If gSupportUserDataField = True Or gAppendData = "" Or mRefreshing Then
                        ' The check is keyed on TxnID alone. One matching row or several both lead
                        ' to the update branch, and the update then touches every row with that
                        ' TxnID.
                        lsql = "SELECT COUNT(*) FROM itemreceipt" _
                                       + " WHERE TxnID = :TxnID"
                        ' The command is tied to oConnOracle, which this method neither opens nor
                        ' closes. The connection must already be open. If it is closed,
                        ' ExecuteScalar throws, the receipt goes to the Catch, and every later
                        ' header fails the same way.
                        commandOracle = New OracleCommand(lsql, oConnOracle)
                        ' The single parameter matches the single :TxnID placeholder, so
                        ' positional and named binding agree. Because the TxnID is bound rather
                        ' than concatenated, its characters never change the query text.
                        commandOracle.Parameters.Add(New OracleParameter("TxnID", oitemReceip.TxnID))
                        ' COUNT(*) always returns exactly one row, so ExecuteScalar yields a
                        ' number even when no receipt matches. In that case the number is zero.
                        count = commandOracle.ExecuteScalar()
                        ' commandOracle is a class field reused for every statement in this
                        ' method. Each use follows the same steps: create a new command, add
                        ' parameters, execute, dispose. After Dispose the field still points at
                        ' the disposed command until the next New replaces it.
                        commandOracle.Dispose()
                    End If
                    ' A positive count means a row with this TxnID already exists, so the header
                    ' is updated in place. Otherwise a new row is inserted. This comparison is
                    ' late-bound, because count is an Object.
                    If count > 0 Then
                        ' OracleCommand binds parameters by position unless BindByName is turned
                        ' on, and this command leaves it at its default. Parameters must therefore
                        ' be added in exactly the order their placeholders appear in the SQL text,
                        ' not just under matching names. Every block below appends its SET clause
                        ' and its parameter together, so the two stay in step. The TxnID parameter
                        ' is added last because its placeholder sits in the trailing WHERE clause.
                        ' Moving a block, or adding a parameter without its clause, shifts every
                        ' later value into the wrong column.
                        ssql = "UPDATE itemreceipt Set "
                        ' The update command receives its parameters first. Its connection,
                        ' command type and text are set only at the end of the With block, once
                        ' the SET list and WHERE clause are complete. Nothing runs until
                        ' ExecuteNonQuery below.
                        commandOracle = New OracleCommand()
                        ' Inside this With block, .Parameters refers to the new update command.
                        ' Each Add below lands in that command in the same order the SET text
                        ' grows, and that order is what positional binding relies on.
                        With commandOracle
                            .Parameters.Clear()
                            ' Only non-empty source fields reach the SET list. A field that
                            ' arrives empty leaves the stored column unchanged rather than
                            ' clearing it. The update therefore merges into the existing row
                            ' instead of replacing it. Each later field starts with a comma; the
                            ' comma left when this first assignment is absent is removed below.
                            If Not oitemReceip.TimeCreated = "" Then
                                ' Convert.ToDateTime parses with the current culture. Text it
                                ' cannot read throws, and the Catch below then abandons this
                                ' receipt's header. The receipt's position in the progress count
                                ' is still used up, because gRecordSent was incremented before
                                ' this point.
                                .Parameters.Add(New OracleParameter("TimeCreated",
                                    Convert.ToDateTime(oitemReceip.TimeCreated)))
                                ssql &= "TimeCreated=:TimeCreated"
                            End If
                            ' TimeModified, like TimeCreated and TxnDate, goes through
                            ' Convert.ToDateTime with the current culture. The same source text
                            ' can therefore parse differently, or fail, on machines with different
                            ' regional settings. The parsed DateTime is bound, so the provider
                            ' sends a date value rather than text.
                            If Not oitemReceip.TimeModified = "" Then
                                .Parameters.Add(New OracleParameter("TimeModified",
                                    Convert.ToDateTime(oitemReceip.TimeModified)))
                                ssql &= ",TimeModified=:TimeModified"
                            End If
                            ' EditSequence is bound as its source text with no conversion.
                            ' Whatever form the source uses is stored as is.
                            If Not oitemReceip.EditSequence = "" Then
                                .Parameters.Add(New OracleParameter("EditSequence",
                                    oitemReceip.EditSequence))
                                ssql &= ",EditSequence=:EditSequence"
                            End If
                            ' TxnNumber is also bound as text with no numeric parsing. A
                            ' non-numeric value does not throw at this point, and any conversion
                            ' to the column's type is left to Oracle when the statement runs.
                            If Not oitemReceip.TxnNumber = "" Then
                                .Parameters.Add(New OracleParameter("TxnNumber",
                                    oitemReceip.TxnNumber))
                                ssql &= ",TxnNumber=:TxnNumber"
                            End If
                            ' Each reference arrives as a ListID and FullName pair, and each half
                            ' has its own emptiness check. A receipt carrying only
                            ' VendorRef_ListID updates that column and leaves the stored
                            ' VendorRef_FullName as it was.
                            If Not oitemReceip.VendorRef_ListID = "" Then
                                .Parameters.Add(New OracleParameter("VendorRef_ListID",
                                    oitemReceip.VendorRef_ListID))
                                ssql &= ",VendorRef_ListID=:VendorRef_ListID"
                            End If
                            If Not oitemReceip.VendorRef_FullName = "" Then
                                .Parameters.Add(New OracleParameter("VendorRef_FullName",
                                    oitemReceip.VendorRef_FullName))
                                ssql &= ",VendorRef_FullName=:VendorRef_FullName"
                            End If
                            ' The payable account reference follows the same pair rule: either
                            ' half is written on its own whenever it is present.
                            If Not oitemReceip.APAccountRef_ListID = "" Then
                                .Parameters.Add(New OracleParameter("APAccountRef_ListID",
                                    oitemReceip.APAccountRef_ListID))
                                ssql &= ",APAccountRef_ListID=:APAccountRef_ListID"
                            End If
                            If Not oitemReceip.APAccountRef_FullName = "" Then
                                .Parameters.Add(New OracleParameter("APAccountRef_FullName",
                                    oitemReceip.APAccountRef_FullName))
                                ssql &= ",APAccountRef_FullName=:APAccountRef_FullName"
                            End If
                            ' TxnDate is parsed with the current culture, like the two timestamps
                            ' above. Only the numeric fields below are parsed with the invariant
                            ' culture.
                            If Not oitemReceip.TxnDate = "" Then
                                .Parameters.Add(New OracleParameter("TxnDate",
                                    Convert.ToDateTime(oitemReceip.TxnDate)))
                                ssql &= ",TxnDate=:TxnDate"
                            End If
                            ' Amounts are parsed to Decimal before binding, so the database
                            ' receives a number rather than text. TotalAmount is parsed with the
                            ' invariant culture; a value that does not parse throws, and the
                            ' whole statement for this receipt is skipped.
                            If Not oitemReceip.TotalAmount = "" Then
                                .Parameters.Add(New OracleParameter("TotalAmount",
                                    Convert.ToDecimal(oitemReceip.TotalAmount, Globalization.CultureInfo.InvariantCulture)))
                                ssql &= ",TotalAmount=:TotalAmount"
                            End If
                            ' Nothing here requires an ExchangeRate when a currency is given, or
                            ' the reverse. Each column is decided only by its own source value.
                            If Not oitemReceip.CurrencyRef_ListID = "" Then
                                .Parameters.Add(New OracleParameter("CurrencyRef_ListID",
                                    oitemReceip.CurrencyRef_ListID))
                                ssql &= ",CurrencyRef_ListID=:CurrencyRef_ListID"
                            End If
                            If Not oitemReceip.CurrencyRef_FullName = "" Then
                                .Parameters.Add(New OracleParameter("CurrencyRef_FullName",
                                    oitemReceip.CurrencyRef_FullName))
                                ssql &= ",CurrencyRef_FullName=:CurrencyRef_FullName"
                            End If
                            ' The liability account pair uses the same rule as the other
                            ' references: ListID and FullName are checked and written separately.
                            If Not oitemReceip.LiabilityAccountRef_ListID = "" Then
                                .Parameters.Add(New OracleParameter("LiabilityAccountRef_ListID",
                                    oitemReceip.LiabilityAccountRef_ListID))
                                ssql &= ",LiabilityAccountRef_ListID=:LiabilityAccountRef_ListID"
                            End If
                            If Not oitemReceip.LiabilityAccountRef_FullName = "" Then
                                .Parameters.Add(New OracleParameter("LiabilityAccountRef_FullName",
                                    oitemReceip.LiabilityAccountRef_FullName))
                                ssql &= ",LiabilityAccountRef_FullName=:LiabilityAccountRef_FullName"
                            End If
                            ' ExchangeRate is parsed with the invariant culture, where "." is the
                            ' decimal point and "," a group separator. So "1.25" gives 1.25 on any
                            ' machine, and "1,25" gives 125, because the comma is read as
                            ' grouping. Text with letters throws and abandons this receipt's
                            ' header.
                            If Not oitemReceip.ExchangeRate = "" Then
                                .Parameters.Add(New OracleParameter("ExchangeRate",
                                    Convert.ToDecimal(oitemReceip.ExchangeRate, Globalization.CultureInfo.InvariantCulture)))
                                ssql &= ",ExchangeRate=:ExchangeRate"
                            End If
                            ' TotalAmountInHomeCurrency is parsed the same way and stored as
                            ' given. It is not derived here from TotalAmount and ExchangeRate.
                            ' With TotalAmount "100.00" and ExchangeRate "1.5", no 150 is
                            ' computed; the column gets only what this source field holds.
                            If Not oitemReceip.TotalAmountInHomeCurrency = "" Then
                                .Parameters.Add(New OracleParameter("TotalAmountInHomeCurrency",
                                    Convert.ToDecimal(oitemReceip.TotalAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture)))
                                ssql &= ",TotalAmountInHomeCurrency=:TotalAmountInHomeCurrency"
                            End If
                            ' RefNumber is bound as text, without trimming or conversion.
                            If Not oitemReceip.RefNumber = "" Then
                                .Parameters.Add(New OracleParameter("RefNumber",
                                    oitemReceip.RefNumber))
                                ssql &= ",RefNumber=:RefNumber"
                            End If
                            ' Memo is bound as a parameter, so quotes, colons or line breaks in it
                            ' reach the column unchanged and do not alter the statement text.
                            If Not oitemReceip.Memo = "" Then
                                .Parameters.Add(New OracleParameter("Memo",
                                    oitemReceip.Memo))
                                ssql &= ",Memo=:Memo"
                            End If
                            ' IsTaxIncluded is bound as the source text, not converted to a
                            ' boolean or a number. The column receives whatever text the source
                            ' field holds.
                            If Not oitemReceip.IsTaxIncluded = "" Then
                                .Parameters.Add(New OracleParameter("IsTaxIncluded",
                                    oitemReceip.IsTaxIncluded))
                                ssql &= ",IsTaxIncluded=:IsTaxIncluded"
                            End If
                            ' The sales tax code pair is written half by half, like the other
                            ' references.
                            If Not oitemReceip.SalesTaxCodeRef_ListID = "" Then
                                .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID",
                                    oitemReceip.SalesTaxCodeRef_ListID))
                                ssql &= ",SalesTaxCodeRef_ListID=:SalesTaxCodeRef_ListID"
                            End If
                            If Not oitemReceip.SalesTaxCodeRef_FullName = "" Then
                                .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName",
                                    oitemReceip.SalesTaxCodeRef_FullName))
                                ssql &= ",SalesTaxCodeRef_FullName=:SalesTaxCodeRef_FullName"
                            End If
                            ' The fifteen custom fields share one pattern: each is written only
                            ' when non-empty and is bound as text. In the update they sit between
                            ' SalesTaxCodeRef_FullName and ExternalGUID. That position is also
                            ' where their parameters fall in the bound order.
                            If Not oitemReceip.CustomField1 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField1",
                                    oitemReceip.CustomField1))
                                ssql &= ",CustomField1=:CustomField1"
                            End If
                            If Not oitemReceip.CustomField2 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField2",
                                    oitemReceip.CustomField2))
                                ssql &= ",CustomField2=:CustomField2"
                            End If
                            If Not oitemReceip.CustomField3 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField3",
                                    oitemReceip.CustomField3))
                                ssql &= ",CustomField3=:CustomField3"
                            End If
                            If Not oitemReceip.CustomField4 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField4",
                                    oitemReceip.CustomField4))
                                ssql &= ",CustomField4=:CustomField4"
                            End If
                            If Not oitemReceip.CustomField5 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField5",
                                    oitemReceip.CustomField5))
                                ssql &= ",CustomField5=:CustomField5"
                            End If
                            If Not oitemReceip.CustomField6 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField6",
                                    oitemReceip.CustomField6))
                                ssql &= ",CustomField6=:CustomField6"
                            End If
                            If Not oitemReceip.CustomField7 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField7",
                                    oitemReceip.CustomField7))
                                ssql &= ",CustomField7=:CustomField7"
                            End If
                            If Not oitemReceip.CustomField8 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField8",
                                    oitemReceip.CustomField8))
                                ssql &= ",CustomField8=:CustomField8"
                            End If
                            If Not oitemReceip.CustomField9 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField9",
                                    oitemReceip.CustomField9))
                                ssql &= ",CustomField9=:CustomField9"
                            End If
                            If Not oitemReceip.CustomField10 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField10",
                                    oitemReceip.CustomField10))
                                ssql &= ",CustomField10=:CustomField10"
                            End If
                            If Not oitemReceip.CustomField11 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField11",
                                    oitemReceip.CustomField11))
                                ssql &= ",CustomField11=:CustomField11"
                            End If
                            If Not oitemReceip.CustomField12 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField12",
                                    oitemReceip.CustomField12))
                                ssql &= ",CustomField12=:CustomField12"
                            End If
                            If Not oitemReceip.CustomField13 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField13",
                                    oitemReceip.CustomField13))
                                ssql &= ",CustomField13=:CustomField13"
                            End If
                            If Not oitemReceip.CustomField14 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField14",
                                    oitemReceip.CustomField14))
                                ssql &= ",CustomField14=:CustomField14"
                            End If
                            ' CustomField15 is the last custom field. In the update, ExternalGUID
                            ' comes right after it.
                            If Not oitemReceip.CustomField15 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField15",
                                    oitemReceip.CustomField15))
                                ssql &= ",CustomField15=:CustomField15"
                            End If
                            ' ExternalGUID is updated only when the source carries one. A resend
                            ' without it leaves the stored value in place.
                            If Not oitemReceip.ExternalGUID = "" Then
                                .Parameters.Add(New OracleParameter("ExternalGUID",
                                    oitemReceip.ExternalGUID))
                                ssql &= ",ExternalGUID=:ExternalGUID"
                            End If
                            ' LSData is written on every update regardless of its source value, so
                            ' whatever the column held before is overwritten each time a receipt
                            ' is resent. It is the only column in this statement that is set
                            ' without an emptiness check.
                            .Parameters.Add(New OracleParameter("LSData", ""))
                            ' LSData is the one assignment present in every update, so the SET
                            ' list is never empty. With every other field empty, the text here is
                            ' "UPDATE itemreceipt Set ,LSData=:LSData", and the next line turns it
                            ' into "UPDATE itemreceipt Set LSData=:LSData".
                            ssql &= ",LSData=:LSData"
                            ' The Replace removes the comma only when TimeCreated was absent,
                            ' since only then does the text after "Set " start with a comma. For
                            ' example, TimeCreated empty and Memo set gives "UPDATE itemreceipt
                            ' Set ,Memo=:Memo,LSData=:LSData", which becomes "UPDATE itemreceipt
                            ' Set Memo=:Memo,LSData=:LSData". The parameter list needs no change,
                            ' because only a comma is removed.
                            ssql = ssql.Replace("UPDATE itemreceipt Set ,", "UPDATE itemreceipt Set ")
                            ' UserData is appended after the comma removal. That works because
                            ' LSData always comes before it, so ",UserData=:UserData" never
                            ' follows "Set " directly. An empty UserData leaves the stored column
                            ' unchanged, as with the other optional fields.
                            If Not oitemReceip.UserData = "" Then
                                .Parameters.Add(New OracleParameter("UserData",
                                    oitemReceip.UserData))
                                ssql &= ",UserData=:UserData"
                            End If
                            ' This block must stay last among the parameter additions. Its
                            ' placeholder is the final one in the statement, and binding is by
                            ' position. For example, with TimeCreated, TimeModified and TxnID set,
                            ' the text becomes "UPDATE itemreceipt Set
                            ' TimeCreated=:TimeCreated,TimeModified=:TimeModified,LSData=:LSData
                            ' WHERE TxnID=:TxnID". Four parameters are bound, in that same order.
                            .Parameters.Add(New OracleParameter("TxnID", If(oitemReceip.TxnID, "")))
                            ssql &= " WHERE TxnID=:TxnID"
                            ' The connection, command type and text are assigned only now, because
                            ' ssql is final only after the WHERE clause. The parameters were
                            ' collected alongside it in matching order.
                            .Connection = oConnOracle
                            .CommandType = CommandType.Text
                            .CommandText = ssql
                        End With
                        ' The statement runs outside any transaction in this method. A header
                        ' written here stays written even if a later child table for the same
                        ' receipt fails.
                        commandOracle.ExecuteNonQuery()
                        ' The row count returned by ExecuteNonQuery above is not read.
                        ' gRowsUpdated therefore counts statements run, not rows changed: an
                        ' update touching several rows with the same TxnID still adds one.
                        commandOracle.Dispose()
                        ' The counter is incremented only after ExecuteNonQuery returns. A
                        ' statement that throws is not counted as updated.
                        gRowsUpdated += 1
                    Else
                        ' lfields and lvalues are method-level and may still hold an earlier
                        ' insert's lists. Clearing them keeps stray columns out of this statement.
                        lfields = ""
                        lvalues = ""
                        ' The insert builds its column list and VALUES list side by side in
                        ' lfields and lvalues. Each block appends one name, one placeholder and
                        ' one parameter, so all three lists keep the same order. For example, a
                        ' receipt with only TxnID, TxnDate and Memo set produces "INSERT INTO
                        ' itemreceipt ( TxnID,TxnDate,Memo ) VALUES ( :TxnID,:TxnDate,:Memo )"
                        ' with three parameters in that order. Columns left out take whatever the
                        ' table supplies for them.
                        ssql = "INSERT INTO itemreceipt ( "

                        ' As with the update, this command gets its connection and text only after
                        ' both lists are complete. Until then it holds only parameters.
                        commandOracle = New OracleCommand()
                        With commandOracle
                            .Parameters.Clear()
                            ' TxnID is the only column appended without a leading comma, and every
                            ' later block prepends one. This block must therefore remain first in
                            ' the insert.
                            If Not oitemReceip.TxnID = "" Then
                                ' The insert uses the TxnID for which the existence check found no
                                ' row. Later checks for this receipt will match on this same value
                                ' and take the update branch.
                                .Parameters.Add(New OracleParameter("TxnID",
                                     oitemReceip.TxnID))
                                lfields &= "TxnID"
                                lvalues &= ":TxnID"
                            End If
                            ' The insert parses the date fields with the same current-culture
                            ' conversion as the update. A value that parses in one branch parses
                            ' in the other.
                            If Not oitemReceip.TimeCreated = "" Then
                                .Parameters.Add(New OracleParameter("TimeCreated",
                                  Convert.ToDateTime(oitemReceip.TimeCreated)))
                                lfields &= ",TimeCreated"
                                lvalues &= ",:TimeCreated"
                            End If
                            If Not oitemReceip.TimeModified = "" Then
                                .Parameters.Add(New OracleParameter("TimeModified",
                                    Convert.ToDateTime(oitemReceip.TimeModified)))
                                lfields &= ",TimeModified"
                                lvalues &= ",:TimeModified"
                            End If
                            If Not oitemReceip.EditSequence = "" Then
                                .Parameters.Add(New OracleParameter("EditSequence",
                                    oitemReceip.EditSequence))
                                lfields &= ",EditSequence"
                                lvalues &= ",:EditSequence"
                            End If
                            If Not oitemReceip.TxnNumber = "" Then
                                .Parameters.Add(New OracleParameter("TxnNumber",
                                    oitemReceip.TxnNumber))
                                lfields &= ",TxnNumber"
                                lvalues &= ",:TxnNumber"
                            End If
                            If Not oitemReceip.VendorRef_ListID = "" Then
                                .Parameters.Add(New OracleParameter("VendorRef_ListID",
                                    oitemReceip.VendorRef_ListID))
                                lfields &= ",VendorRef_ListID"
                                lvalues &= ",:VendorRef_ListID"
                            End If
                            If Not oitemReceip.VendorRef_FullName = "" Then
                                .Parameters.Add(New OracleParameter("VendorRef_FullName",
                                    oitemReceip.VendorRef_FullName))
                                lfields &= ",VendorRef_FullName"
                                lvalues &= ",:VendorRef_FullName"
                            End If
                            If Not oitemReceip.APAccountRef_ListID = "" Then
                                .Parameters.Add(New OracleParameter("APAccountRef_ListID",
                                    oitemReceip.APAccountRef_ListID))
                                lfields &= ",APAccountRef_ListID"
                                lvalues &= ",:APAccountRef_ListID"
                            End If
                            If Not oitemReceip.APAccountRef_FullName = "" Then
                                .Parameters.Add(New OracleParameter("APAccountRef_FullName",
                                    oitemReceip.APAccountRef_FullName))
                                lfields &= ",APAccountRef_FullName"
                                lvalues &= ",:APAccountRef_FullName"
                            End If
                            If Not oitemReceip.TxnDate = "" Then
                                .Parameters.Add(New OracleParameter("TxnDate",
                                    Convert.ToDateTime(oitemReceip.TxnDate)))
                                lfields &= ",TxnDate"
                                lvalues &= ",:TxnDate"
                            End If
                            ' TotalAmount gets the same invariant parse as in the update, so
                            ' "1,234.50" is stored as 1234.50 whichever branch runs.
                            If Not oitemReceip.TotalAmount = "" Then
                                .Parameters.Add(New OracleParameter("TotalAmount",
                                    Convert.ToDecimal(oitemReceip.TotalAmount, Globalization.CultureInfo.InvariantCulture)))
                                lfields &= ",TotalAmount"
                                lvalues &= ",:TotalAmount"
                            End If
                            If Not oitemReceip.CurrencyRef_ListID = "" Then
                                .Parameters.Add(New OracleParameter("CurrencyRef_ListID",
                                    oitemReceip.CurrencyRef_ListID))
                                lfields &= ",CurrencyRef_ListID"
                                lvalues &= ",:CurrencyRef_ListID"
                            End If
                            If Not oitemReceip.CurrencyRef_FullName = "" Then
                                .Parameters.Add(New OracleParameter("CurrencyRef_FullName",
                                    oitemReceip.CurrencyRef_FullName))
                                lfields &= ",CurrencyRef_FullName"
                                lvalues &= ",:CurrencyRef_FullName"
                            End If
                            If Not oitemReceip.LiabilityAccountRef_ListID = "" Then
                                .Parameters.Add(New OracleParameter("LiabilityAccountRef_ListID",
                                    oitemReceip.LiabilityAccountRef_ListID))
                                lfields &= ",LiabilityAccountRef_ListID"
                                lvalues &= ",:LiabilityAccountRef_ListID"
                            End If
                            If Not oitemReceip.LiabilityAccountRef_FullName = "" Then
                                .Parameters.Add(New OracleParameter("LiabilityAccountRef_FullName",
                                    oitemReceip.LiabilityAccountRef_FullName))
                                lfields &= ",LiabilityAccountRef_FullName"
                                lvalues &= ",:LiabilityAccountRef_FullName"
                            End If
                            ' ExchangeRate is parsed here exactly as in the update branch, so both
                            ' branches store the same number for the same text.
                            If Not oitemReceip.ExchangeRate = "" Then
                                .Parameters.Add(New OracleParameter("ExchangeRate",
                                    Convert.ToDecimal(oitemReceip.ExchangeRate, Globalization.CultureInfo.InvariantCulture)))
                                lfields &= ",ExchangeRate"
                                lvalues &= ",:ExchangeRate"
                            End If
                            If Not oitemReceip.TotalAmountInHomeCurrency = "" Then
                                .Parameters.Add(New OracleParameter("TotalAmountInHomeCurrency",
                                    Convert.ToDecimal(oitemReceip.TotalAmountInHomeCurrency, Globalization.CultureInfo.InvariantCulture)))
                                lfields &= ",TotalAmountInHomeCurrency"
                                lvalues &= ",:TotalAmountInHomeCurrency"
                            End If
                            ' RefNumber is bound as text here too, with no parsing.
                            If Not oitemReceip.RefNumber = "" Then
                                .Parameters.Add(New OracleParameter("RefNumber",
                                    oitemReceip.RefNumber))
                                lfields &= ",RefNumber"
                                lvalues &= ",:RefNumber"
                            End If
                            If Not oitemReceip.Memo = "" Then
                                .Parameters.Add(New OracleParameter("Memo",
                                    oitemReceip.Memo))
                                lfields &= ",Memo"
                                lvalues &= ",:Memo"
                            End If
                            ' IsTaxIncluded is bound as its source text in the insert as well, so
                            ' both branches store the same representation.
                            If Not oitemReceip.IsTaxIncluded = "" Then
                                .Parameters.Add(New OracleParameter("IsTaxIncluded",
                                    oitemReceip.IsTaxIncluded))
                                lfields &= ",IsTaxIncluded"
                                lvalues &= ",:IsTaxIncluded"
                            End If
                            If Not oitemReceip.SalesTaxCodeRef_ListID = "" Then
                                .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID",
                                    oitemReceip.SalesTaxCodeRef_ListID))
                                lfields &= ",SalesTaxCodeRef_ListID"
                                lvalues &= ",:SalesTaxCodeRef_ListID"
                            End If
                            If Not oitemReceip.SalesTaxCodeRef_FullName = "" Then
                                .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName",
                                    oitemReceip.SalesTaxCodeRef_FullName))
                                lfields &= ",SalesTaxCodeRef_FullName"
                                lvalues &= ",:SalesTaxCodeRef_FullName"
                            End If
                            ' In the insert, ExternalGUID comes before the custom fields, while in
                            ' the update it comes after them. Each statement is consistent only
                            ' with itself. The parameter order must follow its own statement's
                            ' text, not the other statement's.
                            If Not oitemReceip.ExternalGUID = "" Then
                                ' ExternalGUID is inserted only when present. A receipt without
                                ' one produces an insert that does not name the column.
                                .Parameters.Add(New OracleParameter("ExternalGUID",
                                    oitemReceip.ExternalGUID))
                                lfields &= ",ExternalGUID"
                                lvalues &= ",:ExternalGUID"
                            End If
                            ' The custom fields in the insert follow ExternalGUID and precede
                            ' UserData. They are bound in that order.
                            If Not oitemReceip.CustomField1 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField1",
                                    oitemReceip.CustomField1))
                                lfields &= ",CustomField1"
                                lvalues &= ",:CustomField1"
                            End If
                            If Not oitemReceip.CustomField2 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField2",
                                    oitemReceip.CustomField2))
                                lfields &= ",CustomField2"
                                lvalues &= ",:CustomField2"
                            End If
                            If Not oitemReceip.CustomField3 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField3",
                                    oitemReceip.CustomField3))
                                lfields &= ",CustomField3"
                                lvalues &= ",:CustomField3"
                            End If
                            If Not oitemReceip.CustomField4 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField4",
                                    oitemReceip.CustomField4))
                                lfields &= ",CustomField4"
                                lvalues &= ",:CustomField4"
                            End If
                            If Not oitemReceip.CustomField5 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField5",
                                    oitemReceip.CustomField5))
                                lfields &= ",CustomField5"
                                lvalues &= ",:CustomField5"
                            End If
                            If Not oitemReceip.CustomField6 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField6",
                                    oitemReceip.CustomField6))
                                lfields &= ",CustomField6"
                                lvalues &= ",:CustomField6"
                            End If
                            If Not oitemReceip.CustomField7 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField7",
                                    oitemReceip.CustomField7))
                                lfields &= ",CustomField7"
                                lvalues &= ",:CustomField7"
                            End If
                            If Not oitemReceip.CustomField8 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField8",
                                    oitemReceip.CustomField8))
                                lfields &= ",CustomField8"
                                lvalues &= ",:CustomField8"
                            End If
                            If Not oitemReceip.CustomField9 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField9",
                                    oitemReceip.CustomField9))
                                lfields &= ",CustomField9"
                                lvalues &= ",:CustomField9"
                            End If
                            If Not oitemReceip.CustomField10 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField10",
                                    oitemReceip.CustomField10))
                                lfields &= ",CustomField10"
                                lvalues &= ",:CustomField10"
                            End If
                            If Not oitemReceip.CustomField11 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField11",
                                    oitemReceip.CustomField11))
                                lfields &= ",CustomField11"
                                lvalues &= ",:CustomField11"
                            End If
                            If Not oitemReceip.CustomField12 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField12",
                                    oitemReceip.CustomField12))
                                lfields &= ",CustomField12"
                                lvalues &= ",:CustomField12"
                            End If
                            If Not oitemReceip.CustomField13 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField13",
                                    oitemReceip.CustomField13))
                                lfields &= ",CustomField13"
                                lvalues &= ",:CustomField13"
                            End If
                            If Not oitemReceip.CustomField14 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField14",
                                    oitemReceip.CustomField14))
                                lfields &= ",CustomField14"
                                lvalues &= ",:CustomField14"
                            End If
                            If Not oitemReceip.CustomField15 = "" Then
                                .Parameters.Add(New OracleParameter("CustomField15",
                                    oitemReceip.CustomField15))
                                lfields &= ",CustomField15"
                                lvalues &= ",:CustomField15"
                            End If
                            ' UserData closes the insert's column list. The insert never names
                            ' LSData, so a new row's LSData takes whatever the table supplies,
                            ' while an updated row always has LSData set by the update.
                            If Not oitemReceip.UserData = "" Then
                                .Parameters.Add(New OracleParameter("UserData",
                                    oitemReceip.UserData))
                                lfields &= ",UserData"
                                lvalues &= ",:UserData"
                            End If
                            ' The closing text joins the two lists. Placeholders with no matching
                            ' column, or columns with no matching placeholder, cannot occur as
                            ' long as each block appends to both lists.
                            ssql = ssql & lfields & " ) VALUES ( " & lvalues & " )"
                            ' The connection is assigned after the two lists are joined into the
                            ' final text, mirroring the update branch.
                            .Connection = oConnOracle
                            .CommandType = CommandType.Text
                            .CommandText = ssql
                        End With

                        ' ExecuteNonQuery runs the assembled INSERT. A throw here, such as from a
                        ' constraint the table enforces, goes to the Catch below and puts the
                        ' receipt in failedReceipts.
                        commandOracle.ExecuteNonQuery()
                        ' The command is disposed right after a successful insert. The field is
                        ' replaced by the next receipt's COUNT or statement command.
                        commandOracle.Dispose()
                        ' As with updates, the counter is incremented only after the insert itself
                        ' succeeds.
                        gRowsAdded += 1
                    End If
                Catch ex As Exception
                    ' The log line includes the SQL text built so far. If the failure happened
                    ' while the statement was still being assembled, for example during a date
                    ' parse, the text is partial. If it happened before assembly began, the text
                    ' may be empty, because ssql is reset at the top of each receipt.
                    failedReceipts.Add(oitemReceip)
                    ' commandOracle here may be this receipt's COUNT command, its half-built
                    ' update or insert command, or an earlier receipt's command, depending on
                    ' where the throw happened. It is disposed in every case where it is not
                    ' Nothing.
                    If commandOracle IsNot Nothing Then commandOracle.Dispose()
                    ' The log carries the statement text with its :name placeholders but not the
                    ' bound values, so the value that failed to parse or bind is not in the SQL
                    ' part of the line. The TxnID is the only receipt data included.
                    glog.LogEntry(gError, "Error Populating Oracle db. TxnID:" + oitemReceip.TxnID + ". " + ssql + " " + ex.Message, gMyName, False)
                    ' Besides the log entry, the error is recorded against TableNameQB. The
                    ' failing receipt is identified only in the log line above, not in this
                    ' record.
                    NewError(TableNameQB, "Populating Oracle db", ex.Message, "", Nothing)
                End Try
            Next
        Finally
        End Try

        ' Child tables are written only when this setting is on. With it off, existing child rows
        ' are left untouched, while headers and the items index are still written.
        If gSupportSubTablesPopulate = True Then
            ' This pass walks the whole list again, including receipts in failedReceipts. Linked
            ' transaction rows are therefore replaced even for a receipt whose header was not
            ' written.
            For Each itemReceip As ItemReceipt In _itemReceipList
                ' A receipt with no linked transactions gets only the removal, not the inserts.
                ' Rows already stored for it in linkedtxnret are removed.
                If itemReceip.linkedTxnList.Count > 0 Then
                    ' The Try covers the removal and all inserts for one receipt. If one line
                    ' fails, the remaining lines of that receipt are skipped, but lines already
                    ' inserted and the earlier removal remain. Processing then continues with the
                    ' next receipt.
                    Try
                        ' The cancel check runs only for receipts that have linked transactions.
                        ' Receipts with an empty list take the Else branch below without checking
                        ' gCancel.
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Return
                        End If
                        ' Rows for this receipt are removed before the new ones are inserted, so
                        ' resending a receipt does not stack duplicate lines. The removal is keyed
                        ' on the receipt's TxnID.
                        DeleteChildRecordFromDB("linkedtxnret", itemReceip.TxnID)
                        ' The status message is raised once per receipt that has lines, before its
                        ' per-line progress starts.
                        RaiseEvent StatusEvent("Sending to database: LinkedTxn")
                        ' counter and ctotal restart for each receipt. Progress here is per
                        ' receipt's line list, not across the whole batch. For example, three
                        ' linked transactions report 1 of 3, 2 of 3 and 3 of 3.
                        Dim counter As Long = 0
                        ' ctotal is read from Count once, before the loop. The loop does not
                        ' change the list, so without an exception the last event reports ctotal
                        ' of ctotal.
                        Dim ctotal As Long = itemReceip.linkedTxnList.Count
                        For Each oLinkedTxn In itemReceip.linkedTxnList
                            ' counter is incremented before the event, so the first line reports 1
                            ' rather than 0.
                            counter += 1
                            RaiseEvent RecordEvent(counter, ctotal)
                            lfields = ""
                            lvalues = ""
                            ' Each line's insert starts from this fixed prefix, with lfields and
                            ' lvalues cleared just above.
                            ssql = "INSERT INTO linkedtxnret ( "

                            ' Each line gets a new command. The previous one was disposed at the
                            ' end of the last iteration.
                            commandOracle = New OracleCommand()
                            With commandOracle
                                .Parameters.Clear()
                                ' As in the header insert, the first column is written without a
                                ' comma and every later one prepends a comma. This block must
                                ' remain first.
                                If Not oLinkedTxn.TxnID = "" Then
                                    ' The TxnID stored here comes from oLinkedTxn, the line
                                    ' itself, not from the receipt. The receipt's TxnID is used
                                    ' only for the removal above and in the log.
                                    .Parameters.Add(New OracleParameter("TxnID",
                                        oLinkedTxn.TxnID))
                                    lfields &= "TxnID"
                                    lvalues &= ":TxnID"
                                End If
                                ' TxnType, RefNumber and LinkType are bound as text with no
                                ' conversion.
                                If Not oLinkedTxn.TxnType = "" Then
                                    .Parameters.Add(New OracleParameter("TxnType",
                                        oLinkedTxn.TxnType))
                                    lfields &= ",TxnType"
                                    lvalues &= ",:TxnType"
                                End If
                                ' The linked TxnDate is parsed with the current culture, like the
                                ' header dates. A bad value throws and ends this receipt's linked
                                ' lines at this line, and the earlier lines stay inserted.
                                If Not oLinkedTxn.TxnDate = "" Then
                                    .Parameters.Add(New OracleParameter("TxnDate",
                                        Convert.ToDateTime(oLinkedTxn.TxnDate)))
                                    lfields &= ",TxnDate"
                                    lvalues &= ",:TxnDate"
                                End If
                                If Not oLinkedTxn.RefNumber = "" Then
                                    .Parameters.Add(New OracleParameter("RefNumber",
                                        oLinkedTxn.RefNumber))
                                    lfields &= ",RefNumber"
                                    lvalues &= ",:RefNumber"
                                End If
                                If Not oLinkedTxn.LinkType = "" Then
                                    .Parameters.Add(New OracleParameter("LinkType",
                                        oLinkedTxn.LinkType))
                                    lfields &= ",LinkType"
                                    lvalues &= ",:LinkType"
                                End If
                                ' The linked Amount is parsed with the invariant culture. A
                                ' leading sign is accepted, so "-25.00" gives -25.00.
                                If Not oLinkedTxn.Amount = "" Then
                                    .Parameters.Add(New OracleParameter("Amount",
                                        Convert.ToDecimal(oLinkedTxn.Amount, Globalization.CultureInfo.InvariantCulture)))
                                    lfields &= ",Amount"
                                    lvalues &= ",:Amount"
                                End If
                                ' PARENT_IDKEY is taken from the line itself, not from the receipt
                                ' being processed. The value written is whatever the line carries.
                                If Not oLinkedTxn.PARENT_IDKEY = "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY",
                                        oLinkedTxn.PARENT_IDKEY))
                                    lfields &= ",PARENT_IDKEY"
                                    lvalues &= ",:PARENT_IDKEY"
                                End If
                                ' A SeqNum of -1 marks a line with no sequence number, and the
                                ' column is then left out. Any other value, including zero, is
                                ' written. The value is bound as its decimal text rather than as a
                                ' number.
                                If oLinkedTxn.SeqNum <> -1 Then
                                    .Parameters.Add(New OracleParameter("SeqNum",
                                        oLinkedTxn.SeqNum.ToString))
                                    lfields &= ",SeqNum"
                                    lvalues &= ",:SeqNum"
                                End If
                                ' The statement is rebuilt for every line, because the set of
                                ' non-empty fields can differ from one line to the next.
                                ssql = ssql & lfields & " ) VALUES ( " & lvalues & " )"
                                ' The connection is set once the line's text is final.
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = ssql
                            End With
                            ' Each line is sent as its own statement, so a receipt with 20 lines
                            ' costs 20 round trips. The delete before them adds at least one more.
                            commandOracle.ExecuteNonQuery()
                            ' Each line's command is disposed before the next line creates its
                            ' own.
                            commandOracle.Dispose()
                        Next
                    Catch ex As Exception
                        ' This Catch logs and records the error but does not add the receipt to
                        ' failedReceipts, so its items index entry is still written later. ssql
                        ' holds the failing line's text, or an earlier statement if the removal or
                        ' an event handler threw before this receipt's first insert was built.
                        glog.LogEntry(gError, "Error Populating Oracle db. TxnID:" + itemReceip.TxnID + ". " + ssql + " " + ex.Message, gMyName, False)
                        ' NewError gets the same exception message as the log, recorded under
                        ' TableNameQB. Which table failed shows only in the logged SQL text.
                        NewError(TableNameQB, "Populating Oracle db", ex.Message, "", Nothing)
                    End Try
                Else
                    ' This removal has no Try around it and no cancel check before it. It runs
                    ' even when gCancel is set, as long as the receipt has no linked transactions.
                    ' An exception from it is not caught anywhere in this method and ends the
                    ' call.
                    DeleteChildRecordFromDB("linkedtxnret", itemReceip.TxnID)
                End If
            Next
            ' Like the linked pass, this pass walks every receipt, including those in
            ' failedReceipts.
            For Each itemReceip As ItemReceipt In _itemReceipList
                ' This phase starts only after every receipt's linked transactions have been
                ' handled. With an empty expense line list, only the removal runs, so stored
                ' expense rows for the receipt are deleted.
                If itemReceip.expenseLineRetList.Count > 0 Then
                    ' The Try is per receipt. A failure skips to the next receipt's expense lines,
                    ' not to the next pass.
                    Try
                        ' Cancellation is checked again at the start of each receipt in every
                        ' child phase. A cancel here leaves earlier phases complete and this and
                        ' later phases partly or wholly unwritten.
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Return
                        End If
                        ' Expense lines follow the same replace pattern as linked transactions:
                        ' remove by the receipt's TxnID, then insert the current lines.
                        DeleteChildRecordFromDB("expenselineret", itemReceip.TxnID)
                        ' The status text names the expense table once per receipt that has lines.
                        RaiseEvent StatusEvent("Sending to database: ExpenseLineRet")
                        ' Progress restarts for each receipt. A receipt with five expense lines
                        ' followed by one with two reports 1 of 5 through 5 of 5, then 1 of 2 and
                        ' 2 of 2.
                        Dim counter As Long = 0
                        Dim ctotal As Long = itemReceip.expenseLineRetList.Count
                        For Each oExpenseLine In itemReceip.expenseLineRetList
                            counter += 1
                            RaiseEvent RecordEvent(counter, ctotal)
                            lfields = ""
                            lvalues = ""
                            ' Every expense line insert is built from this prefix on freshly
                            ' cleared lists.
                            ssql = "INSERT INTO expenselineret ( "

                            ' A new command is made per expense line and disposed after it runs.
                            commandOracle = New OracleCommand()
                            With commandOracle
                                .Parameters.Clear()
                                ' TxnLineID opens the column list without a comma, so this block
                                ' must stay first.
                                If Not oExpenseLine.TxnLineID = "" Then
                                    ' No column in this insert takes the receipt's TxnID directly.
                                    ' The only parent value written is the line's own
                                    ' PARENT_IDKEY, when present.
                                    .Parameters.Add(New OracleParameter("TxnLineID",
                                        oExpenseLine.TxnLineID))
                                    lfields &= "TxnLineID"
                                    lvalues &= ":TxnLineID"
                                End If
                                ' The account reference pair is written half by half. Either half
                                ' may appear without the other.
                                If Not oExpenseLine.AccountRef_ListID = "" Then
                                    .Parameters.Add(New OracleParameter("AccountRef_ListID",
                                        oExpenseLine.AccountRef_ListID))
                                    lfields &= ",AccountRef_ListID"
                                    lvalues &= ",:AccountRef_ListID"
                                End If
                                If Not oExpenseLine.AccountRef_FullName = "" Then
                                    .Parameters.Add(New OracleParameter("AccountRef_FullName",
                                        oExpenseLine.AccountRef_FullName))
                                    lfields &= ",AccountRef_FullName"
                                    lvalues &= ",:AccountRef_FullName"
                                End If
                                ' The line amount is parsed to Decimal. A value that fails to
                                ' parse ends this receipt's expense lines at this line.
                                If Not oExpenseLine.Amount = "" Then
                                    .Parameters.Add(New OracleParameter("Amount",
                                        Convert.ToDecimal(oExpenseLine.Amount, Globalization.CultureInfo.InvariantCulture)))
                                    lfields &= ",Amount"
                                    lvalues &= ",:Amount"
                                End If
                                ' The expense Memo is bound as text, so its content does not
                                ' affect the statement.
                                If Not oExpenseLine.Memo = "" Then
                                    .Parameters.Add(New OracleParameter("Memo",
                                        oExpenseLine.Memo))
                                    lfields &= ",Memo"
                                    lvalues &= ",:Memo"
                                End If
                                ' The customer reference pair follows the same half-by-half rule.
                                If Not oExpenseLine.CustomerRef_ListID = "" Then
                                    .Parameters.Add(New OracleParameter("CustomerRef_ListID",
                                        oExpenseLine.CustomerRef_ListID))
                                    lfields &= ",CustomerRef_ListID"
                                    lvalues &= ",:CustomerRef_ListID"
                                End If
                                If Not oExpenseLine.CustomerRef_FullName = "" Then
                                    .Parameters.Add(New OracleParameter("CustomerRef_FullName",
                                        oExpenseLine.CustomerRef_FullName))
                                    lfields &= ",CustomerRef_FullName"
                                    lvalues &= ",:CustomerRef_FullName"
                                End If
                                ' The class reference pair is likewise written per half.
                                If Not oExpenseLine.ClassRef_ListID = "" Then
                                    .Parameters.Add(New OracleParameter("ClassRef_ListID",
                                        oExpenseLine.ClassRef_ListID))
                                    lfields &= ",ClassRef_ListID"
                                    lvalues &= ",:ClassRef_ListID"
                                End If
                                If Not oExpenseLine.ClassRef_FullName = "" Then
                                    .Parameters.Add(New OracleParameter("ClassRef_FullName",
                                        oExpenseLine.ClassRef_FullName))
                                    lfields &= ",ClassRef_FullName"
                                    lvalues &= ",:ClassRef_FullName"
                                End If
                                ' The line's sales tax code pair is separate from the header's and
                                ' is written only from the line.
                                If Not oExpenseLine.SalesTaxCodeRef_ListID = "" Then
                                    .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID",
                                        oExpenseLine.SalesTaxCodeRef_ListID))
                                    lfields &= ",SalesTaxCodeRef_ListID"
                                    lvalues &= ",:SalesTaxCodeRef_ListID"
                                End If
                                If Not oExpenseLine.SalesTaxCodeRef_FullName = "" Then
                                    .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName",
                                        oExpenseLine.SalesTaxCodeRef_FullName))
                                    lfields &= ",SalesTaxCodeRef_FullName"
                                    lvalues &= ",:SalesTaxCodeRef_FullName"
                                End If
                                ' BillableStatus is bound as its source text with no mapping.
                                If Not oExpenseLine.BillableStatus = "" Then
                                    .Parameters.Add(New OracleParameter("BillableStatus",
                                        oExpenseLine.BillableStatus))
                                    lfields &= ",BillableStatus"
                                    lvalues &= ",:BillableStatus"
                                End If
                                ' The sales rep pair is written per half, like the other
                                ' references.
                                If Not oExpenseLine.SalesRepRef_ListID = "" Then
                                    .Parameters.Add(New OracleParameter("SalesRepRef_ListID",
                                        oExpenseLine.SalesRepRef_ListID))
                                    lfields &= ",SalesRepRef_ListID"
                                    lvalues &= ",:SalesRepRef_ListID"
                                End If
                                If Not oExpenseLine.SalesRepRef_FullName = "" Then
                                    .Parameters.Add(New OracleParameter("SalesRepRef_FullName",
                                        oExpenseLine.SalesRepRef_FullName))
                                    lfields &= ",SalesRepRef_FullName"
                                    lvalues &= ",:SalesRepRef_FullName"
                                End If
                                ' Expense lines carry their own fifteen custom fields, separate
                                ' from the header's. CustomField1 here goes to expenselineret
                                ' only.
                                If Not oExpenseLine.CustomField1 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField1",
                                        oExpenseLine.CustomField1))
                                    lfields &= ",CustomField1"
                                    lvalues &= ",:CustomField1"
                                End If
                                If Not oExpenseLine.CustomField2 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField2",
                                        oExpenseLine.CustomField2))
                                    lfields &= ",CustomField2"
                                    lvalues &= ",:CustomField2"
                                End If
                                If Not oExpenseLine.CustomField3 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField3",
                                        oExpenseLine.CustomField3))
                                    lfields &= ",CustomField3"
                                    lvalues &= ",:CustomField3"
                                End If
                                If Not oExpenseLine.CustomField4 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField4",
                                        oExpenseLine.CustomField4))
                                    lfields &= ",CustomField4"
                                    lvalues &= ",:CustomField4"
                                End If
                                If Not oExpenseLine.CustomField5 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField5",
                                        oExpenseLine.CustomField5))
                                    lfields &= ",CustomField5"
                                    lvalues &= ",:CustomField5"
                                End If
                                If Not oExpenseLine.CustomField6 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField6",
                                        oExpenseLine.CustomField6))
                                    lfields &= ",CustomField6"
                                    lvalues &= ",:CustomField6"
                                End If
                                If Not oExpenseLine.CustomField7 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField7",
                                        oExpenseLine.CustomField7))
                                    lfields &= ",CustomField7"
                                    lvalues &= ",:CustomField7"
                                End If
                                If Not oExpenseLine.CustomField8 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField8",
                                        oExpenseLine.CustomField8))
                                    lfields &= ",CustomField8"
                                    lvalues &= ",:CustomField8"
                                End If
                                If Not oExpenseLine.CustomField9 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField9",
                                        oExpenseLine.CustomField9))
                                    lfields &= ",CustomField9"
                                    lvalues &= ",:CustomField9"
                                End If
                                If Not oExpenseLine.CustomField10 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField10",
                                        oExpenseLine.CustomField10))
                                    lfields &= ",CustomField10"
                                    lvalues &= ",:CustomField10"
                                End If
                                If Not oExpenseLine.CustomField11 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField11",
                                        oExpenseLine.CustomField11))
                                    lfields &= ",CustomField11"
                                    lvalues &= ",:CustomField11"
                                End If
                                If Not oExpenseLine.CustomField12 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField12",
                                        oExpenseLine.CustomField12))
                                    lfields &= ",CustomField12"
                                    lvalues &= ",:CustomField12"
                                End If
                                If Not oExpenseLine.CustomField13 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField13",
                                        oExpenseLine.CustomField13))
                                    lfields &= ",CustomField13"
                                    lvalues &= ",:CustomField13"
                                End If
                                If Not oExpenseLine.CustomField14 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField14",
                                        oExpenseLine.CustomField14))
                                    lfields &= ",CustomField14"
                                    lvalues &= ",:CustomField14"
                                End If
                                If Not oExpenseLine.CustomField15 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField15",
                                        oExpenseLine.CustomField15))
                                    lfields &= ",CustomField15"
                                    lvalues &= ",:CustomField15"
                                End If
                                ' PARENT_IDKEY is written from the line when non-empty. A line
                                ' without it is inserted without this column.
                                If Not oExpenseLine.PARENT_IDKEY = "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY",
                                        oExpenseLine.PARENT_IDKEY))
                                    lfields &= ",PARENT_IDKEY"
                                    lvalues &= ",:PARENT_IDKEY"
                                End If
                                ' The same -1 rule applies here: minus one omits SeqNum, and any
                                ' other value is written as text.
                                If oExpenseLine.SeqNum <> -1 Then
                                    .Parameters.Add(New OracleParameter("SeqNum",
                                        oExpenseLine.SeqNum.ToString))
                                    lfields &= ",SeqNum"
                                    lvalues &= ",:SeqNum"
                                End If
                                ' For example, a line with TxnLineID, Amount and SeqNum 2 gives
                                ' "INSERT INTO expenselineret ( TxnLineID,Amount,SeqNum ) VALUES (
                                ' :TxnLineID,:Amount,:SeqNum )", with SeqNum bound as "2".
                                ssql = ssql & lfields & " ) VALUES ( " & lvalues & " )"
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = ssql
                            End With
                            ' Each expense line is its own round trip, run outside any
                            ' transaction.
                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()
                        Next
                    Catch ex As Exception
                        ' The same logging rule applies here: the receipt is not added to
                        ' failedReceipts, and ssql may hold a statement from before this receipt.
                        glog.LogEntry(gError, "Error Populating Oracle db. TxnID:" + itemReceip.TxnID + ". " + ssql + " " + ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Oracle db", ex.Message, "", Nothing)
                    End Try
                Else
                    ' As in the linked pass, this removal for a receipt with no expense lines runs
                    ' outside any Try and without a cancel check.
                    DeleteChildRecordFromDB("expenselineret", itemReceip.TxnID)
                End If
            Next
            ' Both this pass and the group pass write itemlineret. This pass removes by the
            ' receipt's TxnID, and the group pass removes by each group's TxnLineID, so each
            ' removal keeps its own key.
            For Each itemReceip As ItemReceipt In _itemReceipList
                ' With an empty item line list, only the removal runs for this receipt and the
                ' inserts are skipped.
                If itemReceip.itemLineRetList.Count > 0 Then
                    ' One Try covers this receipt's removal and all its direct item lines.
                    Try
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Return
                        End If
                        ' Only direct item lines of the receipt are removed and inserted here.
                        ' Lines nested inside item groups are handled in the group phase.
                        DeleteChildRecordFromDB("itemlineret", itemReceip.TxnID)
                        ' The item line status message is raised once per receipt with lines.
                        RaiseEvent StatusEvent("Sending to database: ItemLineRet")
                        ' Progress restarts at zero for each receipt's item lines, as in the
                        ' earlier passes.
                        Dim counter As Long = 0
                        Dim ctotal As Long = itemReceip.itemLineRetList.Count
                        For Each oItemLine In itemReceip.itemLineRetList
                            counter += 1
                            RaiseEvent RecordEvent(counter, ctotal)
                            lfields = ""
                            lvalues = ""
                            ' Each direct item line starts its insert from this prefix.
                            ssql = "INSERT INTO itemlineret ( "

                            ' A new command is made per item line.
                            commandOracle = New OracleCommand()
                            With commandOracle
                                .Parameters.Clear()
                                ' TxnLineID is the line's own identifier. It opens the column
                                ' list, so it carries no comma.
                                If Not oItemLine.TxnLineID = "" Then
                                    .Parameters.Add(New OracleParameter("TxnLineID",
                                        oItemLine.TxnLineID))
                                    lfields &= "TxnLineID"
                                    lvalues &= ":TxnLineID"
                                End If
                                ' The item reference pair is written per half, each when present.
                                If Not oItemLine.ItemRef_ListID = "" Then
                                    .Parameters.Add(New OracleParameter("ItemRef_ListID",
                                        oItemLine.ItemRef_ListID))
                                    lfields &= ",ItemRef_ListID"
                                    lvalues &= ",:ItemRef_ListID"
                                End If
                                If Not oItemLine.ItemRef_FullName = "" Then
                                    .Parameters.Add(New OracleParameter("ItemRef_FullName",
                                        oItemLine.ItemRef_FullName))
                                    lfields &= ",ItemRef_FullName"
                                    lvalues &= ",:ItemRef_FullName"
                                End If
                                ' The sales rep reference on item lines follows the same pair
                                ' rule.
                                If Not oItemLine.SalesRepRef_ListID = "" Then
                                    .Parameters.Add(New OracleParameter("SalesRepRef_ListID",
                                        oItemLine.SalesRepRef_ListID))
                                    lfields &= ",SalesRepRef_ListID"
                                    lvalues &= ",:SalesRepRef_ListID"
                                End If
                                If Not oItemLine.SalesRepRef_FullName = "" Then
                                    .Parameters.Add(New OracleParameter("SalesRepRef_FullName",
                                        oItemLine.SalesRepRef_FullName))
                                    lfields &= ",SalesRepRef_FullName"
                                    lvalues &= ",:SalesRepRef_FullName"
                                End If
                                ' The inventory site pair and the site location pair below are
                                ' four independent columns. Each is written only when its own
                                ' value is non-empty.
                                If Not oItemLine.InvSiteRef_ListID = "" Then
                                    .Parameters.Add(New OracleParameter("InvSiteRef_ListID",
                                        oItemLine.InvSiteRef_ListID))
                                    lfields &= ",InvSiteRef_ListID"
                                    lvalues &= ",:InvSiteRef_ListID"
                                End If
                                If Not oItemLine.InvSiteRef_FullName = "" Then
                                    .Parameters.Add(New OracleParameter("InvSiteRef_FullName",
                                        oItemLine.InvSiteRef_FullName))
                                    lfields &= ",InvSiteRef_FullName"
                                    lvalues &= ",:InvSiteRef_FullName"
                                End If
                                ' The site location pair is checked separately from the site pair
                                ' above. A location can be written without a site.
                                If Not oItemLine.InvSiteLocRef_ListID = "" Then
                                    .Parameters.Add(New OracleParameter("InvSiteLocRef_ListID",
                                        oItemLine.InvSiteLocRef_ListID))
                                    lfields &= ",InvSiteLocRef_ListID"
                                    lvalues &= ",:InvSiteLocRef_ListID"
                                End If
                                If Not oItemLine.InvSiteLocRef_FullName = "" Then
                                    .Parameters.Add(New OracleParameter("InvSiteLocRef_FullName",
                                        oItemLine.InvSiteLocRef_FullName))
                                    lfields &= ",InvSiteLocRef_FullName"
                                    lvalues &= ",:InvSiteLocRef_FullName"
                                End If
                                ' SerialNumber is bound as text only when present.
                                If Not oItemLine.SerialNumber = "" Then
                                    .Parameters.Add(New OracleParameter("SerialNumber",
                                        oItemLine.SerialNumber))
                                    lfields &= ",SerialNumber"
                                    lvalues &= ",:SerialNumber"
                                End If
                                ' LotNumber is bound as text. A line may carry both a serial and a
                                ' lot number, and both are then written.
                                If Not oItemLine.LotNumber = "" Then
                                    .Parameters.Add(New OracleParameter("LotNumber",
                                        oItemLine.LotNumber))
                                    lfields &= ",LotNumber"
                                    lvalues &= ",:LotNumber"
                                End If
                                ' The source property is named Desc, but the column and the
                                ' parameter are named Description. That is a reserved word in SQL,
                                ' so keep the mapping if either side changes.
                                If Not oItemLine.Desc = "" Then
                                    .Parameters.Add(New OracleParameter("Description",
                                        oItemLine.Desc))
                                    lfields &= ",Description"
                                    lvalues &= ",:Description"
                                End If
                                ' Quantity and Cost are parsed to Decimal, like Amount. Any of the
                                ' three failing to parse ends this receipt's item lines at that
                                ' line.
                                If Not oItemLine.Quantity = "" Then
                                    .Parameters.Add(New OracleParameter("Quantity",
                                        Convert.ToDecimal(oItemLine.Quantity, Globalization.CultureInfo.InvariantCulture)))
                                    lfields &= ",Quantity"
                                    lvalues &= ",:Quantity"
                                End If
                                ' UnitOfMeasure is stored as text. Quantity is not rescaled by it;
                                ' the stored quantity is the source value as parsed.
                                If Not oItemLine.UnitOfMeasure = "" Then
                                    .Parameters.Add(New OracleParameter("UnitOfMeasure",
                                        oItemLine.UnitOfMeasure))
                                    lfields &= ",UnitOfMeasure"
                                    lvalues &= ",:UnitOfMeasure"
                                End If
                                ' Cost is parsed with the invariant culture, so "12.5" gives 12.5
                                ' on any machine.
                                If Not oItemLine.Cost = "" Then
                                    .Parameters.Add(New OracleParameter("Cost",
                                        Convert.ToDecimal(oItemLine.Cost, Globalization.CultureInfo.InvariantCulture)))
                                    lfields &= ",Cost"
                                    lvalues &= ",:Cost"
                                End If
                                ' Amount is taken from the source, not computed. With Quantity "3"
                                ' and Cost "2.50", no 7.50 is derived here; the column gets
                                ' whatever the Amount field holds.
                                If Not oItemLine.Amount = "" Then
                                    .Parameters.Add(New OracleParameter("Amount",
                                        Convert.ToDecimal(oItemLine.Amount, Globalization.CultureInfo.InvariantCulture)))
                                    lfields &= ",Amount"
                                    lvalues &= ",:Amount"
                                End If
                                ' The customer reference pair on item lines is written per half.
                                If Not oItemLine.CustomerRef_ListID = "" Then
                                    .Parameters.Add(New OracleParameter("CustomerRef_ListID",
                                        oItemLine.CustomerRef_ListID))
                                    lfields &= ",CustomerRef_ListID"
                                    lvalues &= ",:CustomerRef_ListID"
                                End If
                                If Not oItemLine.CustomerRef_FullName = "" Then
                                    .Parameters.Add(New OracleParameter("CustomerRef_FullName",
                                        oItemLine.CustomerRef_FullName))
                                    lfields &= ",CustomerRef_FullName"
                                    lvalues &= ",:CustomerRef_FullName"
                                End If
                                ' The class reference pair is written per half.
                                If Not oItemLine.ClassRef_ListID = "" Then
                                    .Parameters.Add(New OracleParameter("ClassRef_ListID",
                                        oItemLine.ClassRef_ListID))
                                    lfields &= ",ClassRef_ListID"
                                    lvalues &= ",:ClassRef_ListID"
                                End If
                                If Not oItemLine.ClassRef_FullName = "" Then
                                    .Parameters.Add(New OracleParameter("ClassRef_FullName",
                                        oItemLine.ClassRef_FullName))
                                    lfields &= ",ClassRef_FullName"
                                    lvalues &= ",:ClassRef_FullName"
                                End If
                                ' The line's sales tax code is written from the line only,
                                ' independent of the header's.
                                If Not oItemLine.SalesTaxCodeRef_ListID = "" Then
                                    .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID",
                                        oItemLine.SalesTaxCodeRef_ListID))
                                    lfields &= ",SalesTaxCodeRef_ListID"
                                    lvalues &= ",:SalesTaxCodeRef_ListID"
                                End If
                                If Not oItemLine.SalesTaxCodeRef_FullName = "" Then
                                    .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName",
                                        oItemLine.SalesTaxCodeRef_FullName))
                                    lfields &= ",SalesTaxCodeRef_FullName"
                                    lvalues &= ",:SalesTaxCodeRef_FullName"
                                End If
                                ' BillableStatus is bound as text with no mapping.
                                If Not oItemLine.BillableStatus = "" Then
                                    .Parameters.Add(New OracleParameter("BillableStatus",
                                        oItemLine.BillableStatus))
                                    lfields &= ",BillableStatus"
                                    lvalues &= ",:BillableStatus"
                                End If
                                ' LinkedTxnID and LinkedTxnLineID are stored only when present. A
                                ' line not linked to another transaction omits both columns.
                                If Not oItemLine.LinkedTxnID = "" Then
                                    .Parameters.Add(New OracleParameter("LinkedTxnID",
                                        oItemLine.LinkedTxnID))
                                    lfields &= ",LinkedTxnID"
                                    lvalues &= ",:LinkedTxnID"
                                End If
                                If Not oItemLine.LinkedTxnLineID = "" Then
                                    .Parameters.Add(New OracleParameter("LinkedTxnLineID",
                                        oItemLine.LinkedTxnLineID))
                                    lfields &= ",LinkedTxnLineID"
                                    lvalues &= ",:LinkedTxnLineID"
                                End If
                                ' Item lines carry their own fifteen custom fields, separate from
                                ' the header's and the expense lines'.
                                If Not oItemLine.CustomField1 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField1",
                                        oItemLine.CustomField1))
                                    lfields &= ",CustomField1"
                                    lvalues &= ",:CustomField1"
                                End If
                                If Not oItemLine.CustomField2 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField2",
                                        oItemLine.CustomField2))
                                    lfields &= ",CustomField2"
                                    lvalues &= ",:CustomField2"
                                End If
                                If Not oItemLine.CustomField3 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField3",
                                        oItemLine.CustomField3))
                                    lfields &= ",CustomField3"
                                    lvalues &= ",:CustomField3"
                                End If
                                If Not oItemLine.CustomField4 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField4",
                                        oItemLine.CustomField4))
                                    lfields &= ",CustomField4"
                                    lvalues &= ",:CustomField4"
                                End If
                                If Not oItemLine.CustomField5 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField5",
                                        oItemLine.CustomField5))
                                    lfields &= ",CustomField5"
                                    lvalues &= ",:CustomField5"
                                End If
                                If Not oItemLine.CustomField6 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField6",
                                        oItemLine.CustomField6))
                                    lfields &= ",CustomField6"
                                    lvalues &= ",:CustomField6"
                                End If
                                If Not oItemLine.CustomField7 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField7",
                                        oItemLine.CustomField7))
                                    lfields &= ",CustomField7"
                                    lvalues &= ",:CustomField7"
                                End If
                                If Not oItemLine.CustomField8 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField8",
                                        oItemLine.CustomField8))
                                    lfields &= ",CustomField8"
                                    lvalues &= ",:CustomField8"
                                End If
                                If Not oItemLine.CustomField9 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField9",
                                        oItemLine.CustomField9))
                                    lfields &= ",CustomField9"
                                    lvalues &= ",:CustomField9"
                                End If
                                If Not oItemLine.CustomField10 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField10",
                                        oItemLine.CustomField10))
                                    lfields &= ",CustomField10"
                                    lvalues &= ",:CustomField10"
                                End If
                                If Not oItemLine.CustomField11 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField11",
                                        oItemLine.CustomField11))
                                    lfields &= ",CustomField11"
                                    lvalues &= ",:CustomField11"
                                End If
                                If Not oItemLine.CustomField12 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField12",
                                        oItemLine.CustomField12))
                                    lfields &= ",CustomField12"
                                    lvalues &= ",:CustomField12"
                                End If
                                If Not oItemLine.CustomField13 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField13",
                                        oItemLine.CustomField13))
                                    lfields &= ",CustomField13"
                                    lvalues &= ",:CustomField13"
                                End If
                                If Not oItemLine.CustomField14 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField14",
                                        oItemLine.CustomField14))
                                    lfields &= ",CustomField14"
                                    lvalues &= ",:CustomField14"
                                End If
                                If Not oItemLine.CustomField15 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField15",
                                        oItemLine.CustomField15))
                                    lfields &= ",CustomField15"
                                    lvalues &= ",:CustomField15"
                                End If
                                ' PARENT_IDKEY comes from the line and is written when non-empty.
                                If Not oItemLine.PARENT_IDKEY = "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY",
                                        oItemLine.PARENT_IDKEY))
                                    lfields &= ",PARENT_IDKEY"
                                    lvalues &= ",:PARENT_IDKEY"
                                End If
                                ' GroupPARENT_IDKEY is written only when the line carries one. For
                                ' direct item lines it is normally empty, and the column is then
                                ' left out.
                                If Not oItemLine.GroupPARENT_IDKEY = "" Then
                                    .Parameters.Add(New OracleParameter("GroupPARENT_IDKEY",
                                        oItemLine.GroupPARENT_IDKEY))
                                    lfields &= ",GroupPARENT_IDKEY"
                                    lvalues &= ",:GroupPARENT_IDKEY"
                                End If
                                ' SeqNum follows the same rule as the other tables: -1 omits the
                                ' column, and any other value is bound as text.
                                If oItemLine.SeqNum <> -1 Then
                                    .Parameters.Add(New OracleParameter("SeqNum",
                                        oItemLine.SeqNum.ToString))
                                    lfields &= ",SeqNum"
                                    lvalues &= ",:SeqNum"
                                End If
                                ' For example, a line with TxnLineID, ItemRef_ListID, Quantity "2"
                                ' and SeqNum 0 gives four columns and four parameters in that
                                ' order. SeqNum 0 is written because only -1 is skipped.
                                ssql = ssql & lfields & " ) VALUES ( " & lvalues & " )"
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = ssql
                            End With
                            ' Each item line runs as its own statement outside any transaction.
                            commandOracle.ExecuteNonQuery()
                            commandOracle.Dispose()
                        Next
                    Catch ex As Exception
                        ' Direct item line failures are logged like the other child passes and do
                        ' not add the receipt to failedReceipts.
                        glog.LogEntry(gError, "Error Populating Oracle db. TxnID:" + itemReceip.TxnID + ". " + ssql + " " + ex.Message, gMyName, False)
                        NewError(TableNameQB, "Populating Oracle db", ex.Message, "", Nothing)
                    End Try
                Else
                    ' This removal for a receipt with no direct item lines runs outside any Try
                    ' and without a cancel check, as in the earlier passes.
                    DeleteChildRecordFromDB("itemlineret", itemReceip.TxnID)
                End If
            Next
            ' This last child pass writes two tables: one itemgrouplineret row per group, and the
            ' group's nested lines into itemlineret.
            For Each itemReceip As ItemReceipt In _itemReceipList
                ' With no group lines, this receipt's itemgrouplineret rows are removed and not
                ' replaced. The item lines stored under its groups are not cleared in this pass.
                If itemReceip.itemGroupLineRetList.Count > 0 Then
                    ' The Try spans every group of this receipt and all their nested lines.
                    Try
                        ' The cancel check runs once per receipt only. Once a receipt starts, all
                        ' its groups and nested lines are attempted, however many there are.
                        If gCancel = True Then
                            RaiseEvent CancelEvent()
                            Return
                        End If
                        ' Group lines are removed by the receipt's TxnID before the current group
                        ' lines are inserted.
                        DeleteChildRecordFromDB("itemgrouplineret", itemReceip.TxnID)
                        ' One status message covers both group rows and their nested lines.
                        RaiseEvent StatusEvent("Sending to database: ItemGroupLine")
                        ' The counter advances per group line only.
                        Dim counter As Long = 0
                        Dim ctotal As Long = itemReceip.itemGroupLineRetList.Count
                        For Each itemGroupLine In itemReceip.itemGroupLineRetList
                            counter += 1
                            RaiseEvent RecordEvent(counter, ctotal)
                            lfields = ""
                            lvalues = ""
                            ' Each group line insert starts from this prefix on cleared lists.
                            ssql = "INSERT INTO itemgrouplineret ( "

                            ' A new command is made for each group line.
                            commandOracle = New OracleCommand()
                            With commandOracle
                                .Parameters.Clear()
                                ' TxnLineID comes first with no leading comma. It is also the key
                                ' used below to clear this group's nested item lines.
                                If Not itemGroupLine.TxnLineID = "" Then
                                    .Parameters.Add(New OracleParameter("TxnLineID",
                                        itemGroupLine.TxnLineID))
                                    lfields &= "TxnLineID"
                                    lvalues &= ":TxnLineID"
                                End If
                                ' The group's item reference pair is written per half.
                                If Not itemGroupLine.ItemRef_ListID = "" Then
                                    .Parameters.Add(New OracleParameter("ItemRef_ListID",
                                        itemGroupLine.ItemRef_ListID))
                                    lfields &= ",ItemRef_ListID"
                                    lvalues &= ",:ItemRef_ListID"
                                End If
                                If Not itemGroupLine.ItemRef_FullName = "" Then
                                    .Parameters.Add(New OracleParameter("ItemRef_FullName",
                                        itemGroupLine.ItemRef_FullName))
                                    lfields &= ",ItemRef_FullName"
                                    lvalues &= ",:ItemRef_FullName"
                                End If
                                ' The ItemGroupRef pair is a second reference beside ItemRef. Both
                                ' pairs are checked and written independently.
                                If Not itemGroupLine.ItemGroupRef_ListID = "" Then
                                    .Parameters.Add(New OracleParameter("ItemGroupRef_ListID",
                                        itemGroupLine.ItemGroupRef_ListID))
                                    lfields &= ",ItemGroupRef_ListID"
                                    lvalues &= ",:ItemGroupRef_ListID"
                                End If
                                If Not itemGroupLine.ItemGroupRef_FullName = "" Then
                                    .Parameters.Add(New OracleParameter("ItemGroupRef_FullName",
                                        itemGroupLine.ItemGroupRef_FullName))
                                    lfields &= ",ItemGroupRef_FullName"
                                    lvalues &= ",:ItemGroupRef_FullName"
                                End If
                                ' Desc maps to the Description column and parameter here too, as
                                ' in the item line inserts.
                                If Not itemGroupLine.Desc = "" Then
                                    .Parameters.Add(New OracleParameter("Description",
                                        itemGroupLine.Desc))
                                    lfields &= ",Description"
                                    lvalues &= ",:Description"
                                End If
                                ' The group Quantity is parsed with the invariant culture. A parse
                                ' failure ends this receipt's group pass.
                                If Not itemGroupLine.Quantity = "" Then
                                    .Parameters.Add(New OracleParameter("Quantity",
                                        Convert.ToDecimal(itemGroupLine.Quantity, Globalization.CultureInfo.InvariantCulture)))
                                    lfields &= ",Quantity"
                                    lvalues &= ",:Quantity"
                                End If
                                ' The group's UnitOfMeasure is stored as text.
                                If Not itemGroupLine.UnitOfMeasure = "" Then
                                    .Parameters.Add(New OracleParameter("UnitOfMeasure",
                                        itemGroupLine.UnitOfMeasure))
                                    lfields &= ",UnitOfMeasure"
                                    lvalues &= ",:UnitOfMeasure"
                                End If
                                ' A group carries its own TotalAmount, stored as Decimal. It is
                                ' written as given and is not recomputed from the nested item
                                ' lines.
                                If Not itemGroupLine.TotalAmount = "" Then
                                    .Parameters.Add(New OracleParameter("TotalAmount",
                                        Convert.ToDecimal(itemGroupLine.TotalAmount, Globalization.CultureInfo.InvariantCulture)))
                                    lfields &= ",TotalAmount"
                                    lvalues &= ",:TotalAmount"
                                End If
                                ' Group lines carry their own fifteen custom fields, written to
                                ' itemgrouplineret only.
                                If Not itemGroupLine.CustomField1 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField1",
                                        itemGroupLine.CustomField1))
                                    lfields &= ",CustomField1"
                                    lvalues &= ",:CustomField1"
                                End If
                                If Not itemGroupLine.CustomField2 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField2",
                                        itemGroupLine.CustomField2))
                                    lfields &= ",CustomField2"
                                    lvalues &= ",:CustomField2"
                                End If
                                If Not itemGroupLine.CustomField3 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField3",
                                        itemGroupLine.CustomField3))
                                    lfields &= ",CustomField3"
                                    lvalues &= ",:CustomField3"
                                End If
                                If Not itemGroupLine.CustomField4 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField4",
                                        itemGroupLine.CustomField4))
                                    lfields &= ",CustomField4"
                                    lvalues &= ",:CustomField4"
                                End If
                                If Not itemGroupLine.CustomField5 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField5",
                                        itemGroupLine.CustomField5))
                                    lfields &= ",CustomField5"
                                    lvalues &= ",:CustomField5"
                                End If
                                If Not itemGroupLine.CustomField6 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField6",
                                        itemGroupLine.CustomField6))
                                    lfields &= ",CustomField6"
                                    lvalues &= ",:CustomField6"
                                End If
                                If Not itemGroupLine.CustomField7 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField7",
                                        itemGroupLine.CustomField7))
                                    lfields &= ",CustomField7"
                                    lvalues &= ",:CustomField7"
                                End If
                                If Not itemGroupLine.CustomField8 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField8",
                                        itemGroupLine.CustomField8))
                                    lfields &= ",CustomField8"
                                    lvalues &= ",:CustomField8"
                                End If
                                If Not itemGroupLine.CustomField9 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField9",
                                        itemGroupLine.CustomField9))
                                    lfields &= ",CustomField9"
                                    lvalues &= ",:CustomField9"
                                End If
                                If Not itemGroupLine.CustomField10 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField10",
                                        itemGroupLine.CustomField10))
                                    lfields &= ",CustomField10"
                                    lvalues &= ",:CustomField10"
                                End If
                                If Not itemGroupLine.CustomField11 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField11",
                                        itemGroupLine.CustomField11))
                                    lfields &= ",CustomField11"
                                    lvalues &= ",:CustomField11"
                                End If
                                If Not itemGroupLine.CustomField12 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField12",
                                        itemGroupLine.CustomField12))
                                    lfields &= ",CustomField12"
                                    lvalues &= ",:CustomField12"
                                End If
                                If Not itemGroupLine.CustomField13 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField13",
                                        itemGroupLine.CustomField13))
                                    lfields &= ",CustomField13"
                                    lvalues &= ",:CustomField13"
                                End If
                                If Not itemGroupLine.CustomField14 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField14",
                                        itemGroupLine.CustomField14))
                                    lfields &= ",CustomField14"
                                    lvalues &= ",:CustomField14"
                                End If
                                If Not itemGroupLine.CustomField15 = "" Then
                                    .Parameters.Add(New OracleParameter("CustomField15",
                                        itemGroupLine.CustomField15))
                                    lfields &= ",CustomField15"
                                    lvalues &= ",:CustomField15"
                                End If
                                ' The group's PARENT_IDKEY comes from the group line and is
                                ' written when present.
                                If Not itemGroupLine.PARENT_IDKEY = "" Then
                                    .Parameters.Add(New OracleParameter("PARENT_IDKEY",
                                        itemGroupLine.PARENT_IDKEY))
                                    lfields &= ",PARENT_IDKEY"
                                    lvalues &= ",:PARENT_IDKEY"
                                End If
                                ' A group line's SeqNum follows the same rule: -1 omits it, and
                                ' any other value is bound as text.
                                If itemGroupLine.SeqNum <> -1 Then
                                    .Parameters.Add(New OracleParameter("SeqNum",
                                        itemGroupLine.SeqNum.ToString))
                                    lfields &= ",SeqNum"
                                    lvalues &= ",:SeqNum"
                                End If
                                ' For example, a group with TxnLineID, ItemGroupRef_ListID and
                                ' TotalAmount gives "INSERT INTO itemgrouplineret (
                                ' TxnLineID,ItemGroupRef_ListID,TotalAmount ) VALUES (
                                ' :TxnLineID,:ItemGroupRef_ListID,:TotalAmount )".
                                ssql = ssql & lfields & " ) VALUES ( " & lvalues & " )"
                                .Connection = oConnOracle
                                .CommandType = CommandType.Text
                                .CommandText = ssql
                            End With
                            ' The group row is inserted before its nested item lines, so a failure
                            ' in a nested line leaves the group row stored without all its lines.
                            commandOracle.ExecuteNonQuery()
                            ' The group command is disposed before the nested loop assigns new
                            ' commands to the field.
                            commandOracle.Dispose()
                            ' Nested item lines are cleared by the group line's TxnLineID rather
                            ' than the receipt's TxnID. Each group's lines are replaced
                            ' independently. This removal runs even when the group has no nested
                            ' lines.
                            DeleteChildRecordFromDB("itemlineret", itemGroupLine.TxnLineID)
                            ' Nested lines raise no progress events. Only group lines advance the
                            ' counter, so a group with many nested lines still counts as one step.
                            For Each oItemLine In itemGroupLine.itemLineRetList
                                ' lfields and lvalues still hold the group's lists at this point,
                                ' so they are cleared before each nested line.
                                lfields = ""
                                lvalues = ""
                                ' Nested lines go into itemlineret, the same table as direct item
                                ' lines.
                                ssql = "INSERT INTO itemlineret ( "

                                ' Each nested line gets its own command, created and disposed
                                ' inside this inner loop.
                                commandOracle = New OracleCommand()
                                With commandOracle
                                    .Parameters.Clear()
                                    ' This insert repeats the direct item line mapping column for
                                    ' column. A change to the itemlineret columns must be made in
                                    ' both places.
                                    If Not oItemLine.TxnLineID = "" Then
                                        ' TxnLineID here is the nested line's own identifier, not
                                        ' the group's.
                                        .Parameters.Add(New OracleParameter("TxnLineID",
                                            oItemLine.TxnLineID))
                                        lfields &= "TxnLineID"
                                        lvalues &= ":TxnLineID"
                                    End If
                                    If Not oItemLine.ItemRef_ListID = "" Then
                                        .Parameters.Add(New OracleParameter("ItemRef_ListID",
                                            oItemLine.ItemRef_ListID))
                                        lfields &= ",ItemRef_ListID"
                                        lvalues &= ",:ItemRef_ListID"
                                    End If
                                    If Not oItemLine.ItemRef_FullName = "" Then
                                        .Parameters.Add(New OracleParameter("ItemRef_FullName",
                                            oItemLine.ItemRef_FullName))
                                        lfields &= ",ItemRef_FullName"
                                        lvalues &= ",:ItemRef_FullName"
                                    End If
                                    If Not oItemLine.SalesRepRef_ListID = "" Then
                                        .Parameters.Add(New OracleParameter("SalesRepRef_ListID",
                                            oItemLine.SalesRepRef_ListID))
                                        lfields &= ",SalesRepRef_ListID"
                                        lvalues &= ",:SalesRepRef_ListID"
                                    End If
                                    If Not oItemLine.SalesRepRef_FullName = "" Then
                                        .Parameters.Add(New OracleParameter("SalesRepRef_FullName",
                                            oItemLine.SalesRepRef_FullName))
                                        lfields &= ",SalesRepRef_FullName"
                                        lvalues &= ",:SalesRepRef_FullName"
                                    End If
                                    If Not oItemLine.InvSiteRef_ListID = "" Then
                                        .Parameters.Add(New OracleParameter("InvSiteRef_ListID",
                                            oItemLine.InvSiteRef_ListID))
                                        lfields &= ",InvSiteRef_ListID"
                                        lvalues &= ",:InvSiteRef_ListID"
                                    End If
                                    If Not oItemLine.InvSiteRef_FullName = "" Then
                                        .Parameters.Add(New OracleParameter("InvSiteRef_FullName",
                                            oItemLine.InvSiteRef_FullName))
                                        lfields &= ",InvSiteRef_FullName"
                                        lvalues &= ",:InvSiteRef_FullName"
                                    End If
                                    If Not oItemLine.InvSiteLocRef_ListID = "" Then
                                        .Parameters.Add(New OracleParameter("InvSiteLocRef_ListID",
                                            oItemLine.InvSiteLocRef_ListID))
                                        lfields &= ",InvSiteLocRef_ListID"
                                        lvalues &= ",:InvSiteLocRef_ListID"
                                    End If
                                    If Not oItemLine.InvSiteLocRef_FullName = "" Then
                                        .Parameters.Add(New OracleParameter("InvSiteLocRef_FullName",
                                            oItemLine.InvSiteLocRef_FullName))
                                        lfields &= ",InvSiteLocRef_FullName"
                                        lvalues &= ",:InvSiteLocRef_FullName"
                                    End If
                                    If Not oItemLine.SerialNumber = "" Then
                                        .Parameters.Add(New OracleParameter("SerialNumber",
                                            oItemLine.SerialNumber))
                                        lfields &= ",SerialNumber"
                                        lvalues &= ",:SerialNumber"
                                    End If
                                    If Not oItemLine.LotNumber = "" Then
                                        .Parameters.Add(New OracleParameter("LotNumber",
                                            oItemLine.LotNumber))
                                        lfields &= ",LotNumber"
                                        lvalues &= ",:LotNumber"
                                    End If
                                    If Not oItemLine.Desc = "" Then
                                        .Parameters.Add(New OracleParameter("Description",
                                            oItemLine.Desc))
                                        lfields &= ",Description"
                                        lvalues &= ",:Description"
                                    End If
                                    ' The nested Quantity uses the same invariant parse as direct
                                    ' item lines.
                                    If Not oItemLine.Quantity = "" Then
                                        .Parameters.Add(New OracleParameter("Quantity",
                                            Convert.ToDecimal(oItemLine.Quantity, Globalization.CultureInfo.InvariantCulture)))
                                        lfields &= ",Quantity"
                                        lvalues &= ",:Quantity"
                                    End If
                                    If Not oItemLine.UnitOfMeasure = "" Then
                                        .Parameters.Add(New OracleParameter("UnitOfMeasure",
                                            oItemLine.UnitOfMeasure))
                                        lfields &= ",UnitOfMeasure"
                                        lvalues &= ",:UnitOfMeasure"
                                    End If
                                    If Not oItemLine.Cost = "" Then
                                        .Parameters.Add(New OracleParameter("Cost",
                                            Convert.ToDecimal(oItemLine.Cost, Globalization.CultureInfo.InvariantCulture)))
                                        lfields &= ",Cost"
                                        lvalues &= ",:Cost"
                                    End If
                                    If Not oItemLine.Amount = "" Then
                                        .Parameters.Add(New OracleParameter("Amount",
                                            Convert.ToDecimal(oItemLine.Amount, Globalization.CultureInfo.InvariantCulture)))
                                        lfields &= ",Amount"
                                        lvalues &= ",:Amount"
                                    End If
                                    If Not oItemLine.CustomerRef_ListID = "" Then
                                        .Parameters.Add(New OracleParameter("CustomerRef_ListID",
                                            oItemLine.CustomerRef_ListID))
                                        lfields &= ",CustomerRef_ListID"
                                        lvalues &= ",:CustomerRef_ListID"
                                    End If
                                    If Not oItemLine.CustomerRef_FullName = "" Then
                                        .Parameters.Add(New OracleParameter("CustomerRef_FullName",
                                            oItemLine.CustomerRef_FullName))
                                        lfields &= ",CustomerRef_FullName"
                                        lvalues &= ",:CustomerRef_FullName"
                                    End If
                                    If Not oItemLine.ClassRef_ListID = "" Then
                                        .Parameters.Add(New OracleParameter("ClassRef_ListID",
                                            oItemLine.ClassRef_ListID))
                                        lfields &= ",ClassRef_ListID"
                                        lvalues &= ",:ClassRef_ListID"
                                    End If
                                    If Not oItemLine.ClassRef_FullName = "" Then
                                        .Parameters.Add(New OracleParameter("ClassRef_FullName",
                                            oItemLine.ClassRef_FullName))
                                        lfields &= ",ClassRef_FullName"
                                        lvalues &= ",:ClassRef_FullName"
                                    End If
                                    If Not oItemLine.SalesTaxCodeRef_ListID = "" Then
                                        .Parameters.Add(New OracleParameter("SalesTaxCodeRef_ListID",
                                            oItemLine.SalesTaxCodeRef_ListID))
                                        lfields &= ",SalesTaxCodeRef_ListID"
                                        lvalues &= ",:SalesTaxCodeRef_ListID"
                                    End If
                                    If Not oItemLine.SalesTaxCodeRef_FullName = "" Then
                                        .Parameters.Add(New OracleParameter("SalesTaxCodeRef_FullName",
                                            oItemLine.SalesTaxCodeRef_FullName))
                                        lfields &= ",SalesTaxCodeRef_FullName"
                                        lvalues &= ",:SalesTaxCodeRef_FullName"
                                    End If
                                    If Not oItemLine.BillableStatus = "" Then
                                        .Parameters.Add(New OracleParameter("BillableStatus",
                                            oItemLine.BillableStatus))
                                        lfields &= ",BillableStatus"
                                        lvalues &= ",:BillableStatus"
                                    End If
                                    If Not oItemLine.LinkedTxnID = "" Then
                                        .Parameters.Add(New OracleParameter("LinkedTxnID",
                                            oItemLine.LinkedTxnID))
                                        lfields &= ",LinkedTxnID"
                                        lvalues &= ",:LinkedTxnID"
                                    End If
                                    If Not oItemLine.LinkedTxnLineID = "" Then
                                        .Parameters.Add(New OracleParameter("LinkedTxnLineID",
                                            oItemLine.LinkedTxnLineID))
                                        lfields &= ",LinkedTxnLineID"
                                        lvalues &= ",:LinkedTxnLineID"
                                    End If
                                    If Not oItemLine.CustomField1 = "" Then
                                        .Parameters.Add(New OracleParameter("CustomField1",
                                            oItemLine.CustomField1))
                                        lfields &= ",CustomField1"
                                        lvalues &= ",:CustomField1"
                                    End If
                                    If Not oItemLine.CustomField2 = "" Then
                                        .Parameters.Add(New OracleParameter("CustomField2",
                                            oItemLine.CustomField2))
                                        lfields &= ",CustomField2"
                                        lvalues &= ",:CustomField2"
                                    End If
                                    If Not oItemLine.CustomField3 = "" Then
                                        .Parameters.Add(New OracleParameter("CustomField3",
                                            oItemLine.CustomField3))
                                        lfields &= ",CustomField3"
                                        lvalues &= ",:CustomField3"
                                    End If
                                    If Not oItemLine.CustomField4 = "" Then
                                        .Parameters.Add(New OracleParameter("CustomField4",
                                            oItemLine.CustomField4))
                                        lfields &= ",CustomField4"
                                        lvalues &= ",:CustomField4"
                                    End If
                                    If Not oItemLine.CustomField5 = "" Then
                                        .Parameters.Add(New OracleParameter("CustomField5",
                                            oItemLine.CustomField5))
                                        lfields &= ",CustomField5"
                                        lvalues &= ",:CustomField5"
                                    End If
                                    If Not oItemLine.CustomField6 = "" Then
                                        .Parameters.Add(New OracleParameter("CustomField6",
                                            oItemLine.CustomField6))
                                        lfields &= ",CustomField6"
                                        lvalues &= ",:CustomField6"
                                    End If
                                    If Not oItemLine.CustomField7 = "" Then
                                        .Parameters.Add(New OracleParameter("CustomField7",
                                            oItemLine.CustomField7))
                                        lfields &= ",CustomField7"
                                        lvalues &= ",:CustomField7"
                                    End If
                                    If Not oItemLine.CustomField8 = "" Then
                                        .Parameters.Add(New OracleParameter("CustomField8",
                                            oItemLine.CustomField8))
                                        lfields &= ",CustomField8"
                                        lvalues &= ",:CustomField8"
                                    End If
                                    If Not oItemLine.CustomField9 = "" Then
                                        .Parameters.Add(New OracleParameter("CustomField9",
                                            oItemLine.CustomField9))
                                        lfields &= ",CustomField9"
                                        lvalues &= ",:CustomField9"
                                    End If
                                    If Not oItemLine.CustomField10 = "" Then
                                        .Parameters.Add(New OracleParameter("CustomField10",
                                            oItemLine.CustomField10))
                                        lfields &= ",CustomField10"
                                        lvalues &= ",:CustomField10"
                                    End If
                                    If Not oItemLine.CustomField11 = "" Then
                                        .Parameters.Add(New OracleParameter("CustomField11",
                                            oItemLine.CustomField11))
                                        lfields &= ",CustomField11"
                                        lvalues &= ",:CustomField11"
                                    End If
                                    If Not oItemLine.CustomField12 = "" Then
                                        .Parameters.Add(New OracleParameter("CustomField12",
                                            oItemLine.CustomField12))
                                        lfields &= ",CustomField12"
                                        lvalues &= ",:CustomField12"
                                    End If
                                    If Not oItemLine.CustomField13 = "" Then
                                        .Parameters.Add(New OracleParameter("CustomField13",
                                            oItemLine.CustomField13))
                                        lfields &= ",CustomField13"
                                        lvalues &= ",:CustomField13"
                                    End If
                                    If Not oItemLine.CustomField14 = "" Then
                                        .Parameters.Add(New OracleParameter("CustomField14",
                                            oItemLine.CustomField14))
                                        lfields &= ",CustomField14"
                                        lvalues &= ",:CustomField14"
                                    End If
                                    If Not oItemLine.CustomField15 = "" Then
                                        .Parameters.Add(New OracleParameter("CustomField15",
                                            oItemLine.CustomField15))
                                        lfields &= ",CustomField15"
                                        lvalues &= ",:CustomField15"
                                    End If
                                    ' A nested line's PARENT_IDKEY comes from the line itself and
                                    ' is not copied from the group.
                                    If Not oItemLine.PARENT_IDKEY = "" Then
                                        .Parameters.Add(New OracleParameter("PARENT_IDKEY",
                                            oItemLine.PARENT_IDKEY))
                                        lfields &= ",PARENT_IDKEY"
                                        lvalues &= ",:PARENT_IDKEY"
                                    End If
                                    ' For nested lines, GroupPARENT_IDKEY is the field that ties a
                                    ' line to its group. Lines without it are stored with that
                                    ' column left out.
                                    If Not oItemLine.GroupPARENT_IDKEY = "" Then
                                        .Parameters.Add(New OracleParameter("GroupPARENT_IDKEY",
                                            oItemLine.GroupPARENT_IDKEY))
                                        lfields &= ",GroupPARENT_IDKEY"
                                        lvalues &= ",:GroupPARENT_IDKEY"
                                    End If
                                    ' SeqNum for nested lines follows the -1 rule of the other
                                    ' inserts.
                                    If oItemLine.SeqNum <> -1 Then
                                        .Parameters.Add(New OracleParameter("SeqNum",
                                            oItemLine.SeqNum.ToString))
                                        lfields &= ",SeqNum"
                                        lvalues &= ",:SeqNum"
                                    End If
                                    ' The nested line's text replaces the group's text in ssql, so
                                    ' a later failure logs the nested statement.
                                    ssql = ssql & lfields & " ) VALUES ( " & lvalues & " )"
                                    .Connection = oConnOracle
                                    .CommandType = CommandType.Text
                                    .CommandText = ssql
                                End With
                                ' An exception here ends the whole receipt's group phase, not just
                                ' this group. Groups after the failing one are skipped for this
                                ' receipt.
                                commandOracle.ExecuteNonQuery()
                                ' Each nested line's command is disposed after it runs. The next
                                ' group or nested line makes a new one.
                                commandOracle.Dispose()
                            Next
                        Next
                    Catch ex As Exception
                        ' ssql holds the last statement built, which may be a nested item line
                        ' rather than the group line. Read the table name in the logged text to
                        ' tell which one failed.
                        glog.LogEntry(gError, "Error Populating Oracle db. TxnID:" + itemReceip.TxnID + ". " + ssql + " " + ex.Message, gMyName, False)
                        ' The error record is the same for group and nested failures. Only the
                        ' logged SQL tells them apart.
                        NewError(TableNameQB, "Populating Oracle db", ex.Message, "", Nothing)
                    End Try
                Else
                    ' This removal for a receipt with no groups runs outside any Try and without a
                    ' cancel check.
                    DeleteChildRecordFromDB("itemgrouplineret", itemReceip.TxnID)
                End If
            Next
        End If
        ' The items index is written regardless of gSupportSubTablesPopulate. It skips receipts
        ' whose header failed earlier.
        Try
            ' The index pass walks the whole list and skips only receipts whose header failed.
            ' Child failures do not exclude a receipt.
            For Each itemReceip As ItemReceipt In _itemReceipList
                ' Continue For skips the removal as well, so any index row an excluded receipt
                ' already had stays as it was.
                If failedReceipts.Contains(itemReceip) Then Continue For
                ' Each receipt's index entry has its own Try. One failure does not stop the pass.
                Try
                    ' This status is raised before the cancel check, so a cancel here still emits
                    ' one "Item" status first. This pass raises no RecordEvent, so the last
                    ' progress figure shown is the one from an earlier pass.
                    RaiseEvent StatusEvent("Sending to database: Item")
                    ' This is the last cancel point. A cancel here leaves all headers and child
                    ' tables written, and only part of the items index.
                    If gCancel = True Then
                        RaiseEvent CancelEvent()
                        Return
                    End If
                    ' The receipt's previous entry in items is removed before inserting, so each
                    ' TxnID keeps a single index entry across repeated runs.
                    DeleteListRecordFromDB("items", itemReceip.TxnID, False)
                    ' The lists are cleared so the index insert does not inherit the last child
                    ' line's columns.
                    lfields = ""
                    lvalues = ""
                    ' The items insert has at most three columns: ListID, TableName and
                    ' ExternalGUID.
                    ssql = "INSERT INTO items ( "

                    ' A new command is made per receipt for its index entry.
                    commandOracle = New OracleCommand()
                    With commandOracle
                        .Parameters.Clear()
                        ' In the items table the receipt's TxnID is stored in the ListID column.
                        ' This block has no leading comma and must stay first.
                        If Not itemReceip.TxnID = "" Then
                            ' The column and parameter are named ListID, but the value bound is
                            ' the receipt's TxnID.
                            .Parameters.Add(New OracleParameter("ListID",
                                itemReceip.TxnID))
                            lfields &= "ListID"
                            lvalues &= ":ListID"
                        End If
                        ' TableName is always written, with TableNameDB, and so always takes a
                        ' comma. This relies on the ListID block having been added before it.
                        .Parameters.Add(New OracleParameter("TableName",
                            TableNameDB))
                        lfields &= ",TableName"
                        lvalues &= ",:TableName"
                        ' ExternalGUID is copied into the index only when the receipt has one.
                        If Not itemReceip.ExternalGUID = "" Then
                            .Parameters.Add(New OracleParameter("ExternalGUID",
                                itemReceip.ExternalGUID))
                            lfields &= ",ExternalGUID"
                            lvalues &= ",:ExternalGUID"
                        End If
                        ' For example, a receipt with an ExternalGUID produces "INSERT INTO items
                        ' ( ListID,TableName,ExternalGUID ) VALUES (
                        ' :ListID,:TableName,:ExternalGUID )" with three parameters in that order.
                        ssql = ssql & lfields & " ) VALUES ( " & lvalues & " )"
                        ' The connection is set after the text is joined, as in every other insert
                        ' here.
                        .Connection = oConnOracle
                        .CommandType = CommandType.Text
                        .CommandText = ssql
                    End With
                    ' The index insert runs on its own, after the removal above and outside any
                    ' transaction.
                    commandOracle.ExecuteNonQuery()
                    commandOracle.Dispose()
                Catch ex As Exception
                    ' One failing index entry is logged and recorded, and the loop continues with
                    ' the next receipt.
                    glog.LogEntry(gError, "Error Populating MySQL server db. TxnID:" + itemReceip.TxnID + ". " + ssql + " " + ex.Message, gMyName, False)
                    ' The index failure is recorded under TableNameQB with the exception message.
                    ' The TxnID appears only in the log line.
                    NewError(TableNameQB, "Populating MySQL server db", ex.Message, "", Nothing)
                End Try
            Next
        Finally
        End Try
    End Sub
End Class
